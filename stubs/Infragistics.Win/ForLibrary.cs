// Stands in for the control suite's shared types (Infragistics.Win) that the library part (001) and its toolbar,
// tree and editor stand-ins call: only the members they call. The grid worktree owns these types; this file adds
// what the library needs until their part lands.
using System;
using System.Collections;

namespace Infragistics.Win
{
	public enum DropDownStyle
	{
		Default,
		DropDown,
		DropDownList,
	}
}

namespace Infragistics.Win
{
	/// <summary>The element a combo editor's EditorWithCombo edits in.</summary>
	public partial class EditorWithComboUIElement : EmbeddableUIElementBase
	{
		public EditorWithComboUIElement(UIElement parent, EmbeddableEditorOwnerBase owner, EmbeddableEditorBase editor, object ownerContext) : base(parent, owner, editor, ownerContext)
		{
		}
	}

	public partial class EditorWithCombo
	{
		/// <summary>The control the editor's text is typed in.</summary>
		public System.Windows.Forms.Control TextBox { get; set; }

		/// <summary>A control that is its own text box (a combo editor) gets no text box laid over it.</summary>
		protected override void DisplayTextBox()
		{
			if (TextBox == null)
				base.DisplayTextBox();
		}

		protected override void OnBeforeExitEditMode(ref bool exitedEditorElement, bool saveChanges, bool undoChanges)
		{
			if (TextBox == null)
				base.OnBeforeExitEditMode(ref exitedEditorElement, saveChanges, undoChanges);
			else
				exitedEditorElement = true;
		}
	}

	public partial class ValueList
	{
		/// <summary>The editor the list is active for.</summary>
		public IValueListOwner Owner
		{
			get { return this.activeOwner; }
		}

		public int SelectedIndex
		{
			get { return this.SelectedItemIndex; }
			set { this.SelectedItemIndex = value; }
		}
	}

	public static partial class DropDownManager
	{
		/// <summary>Where the owner's drop-down is excluded from (the owner's screen rectangle); empty when none is down.</summary>
		public static System.Drawing.Rectangle GetExclusionScreenRect(System.Windows.Forms.Control owner)
		{
			return IsDroppedDown(owner) ? owner.RectangleToScreen(owner.ClientRectangle) : System.Drawing.Rectangle.Empty;
		}

		/// <summary>Moves and sizes the owner's drop-down.</summary>
		public static void ResetDropDownPositionAndSize(System.Windows.Forms.Control owner, System.Drawing.Rectangle screenRect, System.Drawing.Rectangle exclusionRect)
		{
			System.Windows.Forms.Control form = owner != null ? dropDowns[owner] as System.Windows.Forms.Control : null;
			if (form != null)
				form.Bounds = screenRect;
		}
	}
}

namespace Infragistics.Win
{
	public abstract partial class EmbeddableEditorOwnerBase
	{
		/// <summary>Raised for keys the owner's control receives (an owner that forwards another owner relays them).</summary>
		public event System.Windows.Forms.KeyEventHandler KeyDown;
		public event System.Windows.Forms.KeyPressEventHandler KeyPress;
		public event System.Windows.Forms.KeyEventHandler KeyUp;

		/// <summary>Resolves the appearance of an area without a custom area name.</summary>
		public bool ResolveAppearance(object ownerContext, ref AppearanceData appearance, ref AppearancePropFlags requestedProps, EmbeddableEditorArea area, bool hotTracking)
		{
			return ResolveAppearance(ownerContext, ref appearance, ref requestedProps, area, hotTracking, null);
		}

		protected void RaiseKeyDown(System.Windows.Forms.KeyEventArgs e)
		{
			if (KeyDown != null)
				KeyDown(this, e);
		}

		protected void RaiseKeyPress(System.Windows.Forms.KeyPressEventArgs e)
		{
			if (KeyPress != null)
				KeyPress(this, e);
		}

		protected void RaiseKeyUp(System.Windows.Forms.KeyEventArgs e)
		{
			if (KeyUp != null)
				KeyUp(this, e);
		}
	}
}

namespace Infragistics.Win
{
	public partial class EmbeddableUIElementBase
	{
		/// <summary>Whether the mouse is over the element and its owner tracks it.</summary>
		public bool IsHotTracking
		{
			get
			{
				ControlUIElementBase control = ControlElement;
				UIElement entered = control != null ? control.LastElementEntered : null;
				return Owner != null && Owner.IsHotTrackingEnabled(OwnerContext) && entered != null && (entered == this || entered.IsDescendantOf(this));
			}
		}
	}

	/// <summary>The element a text editor shows its value in: it holds the element of the displayed text.</summary>
	public partial class EditorWithTextUIElement : EmbeddableUIElementBase
	{
		public EditorWithTextUIElement(UIElement parent, EmbeddableEditorOwnerBase owner, EmbeddableEditorBase editor, object ownerContext, bool includeEditElements, bool reserveSpaceForEditElements, bool drawOuterBorders, bool isToolTip)
			: base(parent, owner, editor, ownerContext, includeEditElements, reserveSpaceForEditElements, drawOuterBorders, isToolTip)
		{
		}

		protected override void PositionChildElements()
		{
			EditorWithTextDisplayTextUIElement text = ExtractExistingElement(ChildElements, typeof(EditorWithTextDisplayTextUIElement), true) as EditorWithTextDisplayTextUIElement;
			ChildElements.Clear();
			if (text == null)
				text = new EditorWithTextDisplayTextUIElement(this);
			text.Rect = RectInsideBorders;
			ChildElements.Add(text);
		}
	}

	/// <summary>The element of a text editor's displayed text: the text its editor (or owner) shows.</summary>
	public partial class EditorWithTextDisplayTextUIElement : TextUIElementBase
	{
		public EditorWithTextDisplayTextUIElement(UIElement parent) : base(parent)
		{
		}

		public string Text
		{
			get
			{
				EmbeddableUIElementBase embeddable = Parent as EmbeddableUIElementBase;
				if (embeddable == null)
					return string.Empty;
				if (embeddable.IsInEditMode && embeddable.Editor != null)
					return embeddable.Editor.CurrentEditText ?? string.Empty;
				object value = embeddable.Owner != null ? embeddable.Owner.GetValue(embeddable.OwnerContext) : null;
				return value != null ? value.ToString() : string.Empty;
			}
		}

		/// <summary>Room left around the text.</summary>
		public System.Drawing.Size Padding { get; set; }
	}

	public partial class ImageUIElement
	{
		/// <summary>Whether a scaled image keeps its width to height ratio.</summary>
		public bool MaintainAspectRatio { get; set; }

		/// <summary>Where the image is drawn: its own size at the top left, or scaled into the element (keeping its ratio when asked).</summary>
		public System.Drawing.Rectangle ImageRect
		{
			get
			{
				System.Drawing.Rectangle rect = Rect;
				System.Drawing.Image image = Image;
				if (image == null)
					return System.Drawing.Rectangle.Empty;
				if (!Scaled)
					return new System.Drawing.Rectangle(rect.Location, image.Size);
				if (!MaintainAspectRatio || image.Width == 0 || image.Height == 0)
					return rect;
				double scale = Math.Min((double)rect.Width / image.Width, (double)rect.Height / image.Height);
				System.Drawing.Size size = new System.Drawing.Size((int)(image.Width * scale), (int)(image.Height * scale));
				return new System.Drawing.Rectangle(rect.X + (rect.Width - size.Width) / 2, rect.Y + (rect.Height - size.Height) / 2, size.Width, size.Height);
			}
		}
	}

	/// <summary>Draws edit areas in the current visual style.</summary>
	public partial class ThemedEdit
	{
		public enum EditState
		{
			Normal,
			Hot,
			Focused,
			ReadOnly,
			Disabled,
		}

		/// <summary>Draws the edit area in the visual style; false when no style is active (the caller draws it).</summary>
		public bool DrawEditArea(EditState state, ref UIElementDrawParams drawParams, System.Drawing.Rectangle rect, System.Drawing.Rectangle invalidRect)
		{
			if (!XPThemes.IsThemeActive || drawParams.Graphics == null)
				return false;
			System.Windows.Forms.VisualStyles.VisualStyleElement element =
				state == EditState.Disabled ? System.Windows.Forms.VisualStyles.VisualStyleElement.TextBox.TextEdit.Disabled
				: state == EditState.ReadOnly ? System.Windows.Forms.VisualStyles.VisualStyleElement.TextBox.TextEdit.ReadOnly
				: System.Windows.Forms.VisualStyles.VisualStyleElement.TextBox.TextEdit.Normal;
			if (!System.Windows.Forms.VisualStyles.VisualStyleRenderer.IsElementDefined(element))
				return false;
			new System.Windows.Forms.VisualStyles.VisualStyleRenderer(element).DrawBackground(drawParams.Graphics, rect, invalidRect);
			return true;
		}
	}

	public static partial class XPThemes
	{
		private static readonly ThemedEdit edit = new ThemedEdit();

		/// <summary>Draws edit areas.</summary>
		public static ThemedEdit Edit
		{
			get { return edit; }
		}
	}

	public partial class EditorWithText
	{
		/// <summary>Takes the value another text editor holds.</summary>
		public void InitializeFrom(EditorWithText source)
		{
			if (source != null)
				EditorValue = source.EditorValue;
		}
	}
}
