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
