// Stand-in for the control suite's Windows Forms base library (Infragistics.Win): the shared
// enumerations the grid names.
using System;

namespace Infragistics.Win
{
	public enum DefaultableBoolean { Default = 0, True = 1, False = 2 }

	public enum UIElementBorderStyle { Default = 0, None, Solid, Inset, Raised, InsetSoft, RaisedSoft, Dotted, Dashed, Etched, Rounded1, Rounded4, TwoColor, WindowsVista }

	public enum HAlign { Default = 0, Left, Center, Right }

	public enum VAlign { Default = 0, Top, Middle, Bottom }

	public enum UIElementButtonStyle { Default = 0, Borderless, Button, Button3D, Flat, PopupBorderless, Popup3DBorderless, ButtonSoft, WindowsXPCommandButton }

	public enum ShowInkButton { Default = 0, Always, Never, WhenInkAvailable }

	public enum EmbeddableElementDisplayStyle { Default = 0, Standard, Office2000, OfficeXP, Office2003, VisualStudio2005 }

	[Flags]
	public enum EmbeddableEditorArea { Default = 0, Text = 1, Display = 2, Button = 4, MaskLiteral = 8, Custom = 16, All = Text | Display | Button | MaskLiteral | Custom, Value = 32 }

	public enum UIElementInputType { MouseDown, MouseUp, MouseMove, MouseHover, MouseEnter, MouseLeave, MouseWheel, MouseDoubleClick }

	public enum ScaleImage { Default = 0, Never, Always, OnlyWhenNeeded }

	public enum PresetType { Appearance, Behavior, Layout }

	public enum TextTrimming { Default = 0, None, Character, Word, EllipsisCharacter, EllipsisWord, EllipsisPath }

	public enum GradientStyle { Default = 0, None, Vertical, Horizontal, BackwardDiagonal, ForwardDiagonal, Elliptical, Rectangular, Circular, VerticalBump, HorizontalBump, GlassTop37, GlassTop50 }

	public enum ValueListDisplayStyle { Default = 0, DisplayText, DataValue, DisplayTextAndPicture, DataValueAndPicture, Picture }

	public enum ValueListSortStyle { None = 0, Ascending, Descending }

	[Flags]
	public enum SpecialKeys { None = 0, Shift = 1, Ctrl = 2, Alt = 4, ShiftCtrl = Shift | Ctrl, ShiftAlt = Shift | Alt, CtrlAlt = Ctrl | Alt, All = Shift | Ctrl | Alt, AltCtrl = CtrlAlt }

	/// <summary>The properties of an appearance, as bits, used both for what was set and for what is asked.</summary>
	[Flags]
	public enum AppearancePropFlags : long
	{
		None = 0,
		BackColor = 0x1,
		BackColor2 = 0x2,
		BackColorDisabled = 0x4,
		BackColorDisabled2 = 0x8,
		BackGradientStyle = 0x10,
		BorderColor = 0x20,
		BorderColor3DBase = 0x40,
		Cursor = 0x80,
		FontData = 0x100,
		ForeColor = 0x200,
		ForeColorDisabled = 0x400,
		Image = 0x800,
		ImageHAlign = 0x1000,
		ImageVAlign = 0x2000,
		ImageBackground = 0x4000,
		TextHAlign = 0x8000,
		TextVAlign = 0x10000,
		TextTrimming = 0x20000,
		AlphaLevel = 0x40000,
		ThemedElementAlpha = 0x80000,
		AllRenderAndCursor = 0xFFFFF,
		AllRender = AllRenderAndCursor & ~Cursor,
		All = AllRenderAndCursor,
	}

	/// <summary>The ids an appearance reports its changes under.</summary>
	public enum AppearancePropIds
	{
		BackColor = 1, BackColor2, BackColorDisabled, BackColorDisabled2, BackGradientStyle, BorderColor, BorderColor3DBase,
		Cursor, FontData, ForeColor, ForeColorDisabled, Image, ImageHAlign, ImageVAlign, ImageBackground,
		TextHAlign, TextVAlign, TextTrimming, AlphaLevel, Key, Appearance, Appearances,
	}

}

namespace Infragistics.Win
{
	/// <summary>Something that tells the type of the values it edits.</summary>
	public partial interface IEditType
	{
		System.Type EditType { get; }
	}
}
