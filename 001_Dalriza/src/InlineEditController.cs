/*
 * Runs in-place editing of one item: it tracks the current edit item, asks j() whether and how to
 * edit it, and hooks the returned editor control so its keys and focus loss come back here. Enter
 * or losing focus commits through ExitEditMode, and Escape cancels. F2 or a left-button release
 * starts editing when no editor is active. Switching to a different item commits any edit in
 * progress first.
 */
using System;
using System.Windows.Forms;

using Dalriza.Controller;

public class InlineEditController : ControllerBase
{
	IControllerItem currentEditItem = null;

	bool editing = false;

	Control editor = null;

	bool editOnMouseUp = true;

	public InlineEditController(IScrollHandler client)
		: base((ControllerHost)client)
	{
	}

	/// <summary>
	/// The second argument sets editOnMouseUp, which controls whether a left-button release starts
	/// editing.
	/// </summary>
	public InlineEditController(IScrollHandler client, bool allowEditDoubleClick)
		: base((ControllerHost)client)
	{
		this.editOnMouseUp = allowEditDoubleClick;
	}

	/// <summary>
	/// Base handling runs first, and keys it already handled are ignored. Keys typed in the editor
	/// also reach here through EditorKeyDownEH.
	/// </summary>
	public override bool OnKeyDown(KeyEventArgs e)
	{
		base.OnKeyDown(e);
		if (e.Handled)
		{
			return false;
		}
		bool control = e.Control;
		bool shift = e.Shift;
		bool alt = e.Alt;
		if (this.IsEditorActive)
		{
			switch (e.KeyCode)
			{
			case Keys.Return:
				e.Handled = true;
				this.ExitEditMode();
				break;
			case Keys.Escape:
				e.Handled = true;
				this.CancelEdit();
				break;
			}
		}
		else
		{
			Keys keyCode = e.KeyCode;
			// F2 starts editing only without Control, Shift or Alt, and only when an edit item is
			// set.
			if (keyCode == Keys.F2 && !control && !shift && !alt && this.currentEditItem != null)
			{
				e.Handled = true;
				this.EnterEditMode(this.currentEditItem, EnterEditModeReason.Keyboard);
			}
		}
		return e.Handled;
	}

	/// <summary>
	/// SetEditItem runs first, so an edit on another item is committed before ShouldEditItem is
	/// asked. A null editor control leaves editing off.
	/// </summary>
	public virtual void EnterEditMode(IControllerItem editItem, EnterEditModeReason reason)
	{
		this.SetEditItem(editItem);
		if (this.j().ShouldEditItem(editItem, reason))
		{
			this.editor = this.j().EditItem(this.currentEditItem);
			if (this.editor != null)
			{
				this.editing = true;
				this.HookEditor(this.editor);
			}
			else
			{
				this.editing = false;
			}
		}
	}

	public virtual void ExitEditMode()
	{
		// Unhooks before notifying, so events the editor raises while closing do not re-enter this
		// controller. ExitEditMode on j() is called only when an edit was active.
		this.UnhookEditor(this.editor);
		if (this.editing)
		{
			this.editing = false;
			this.j().ExitEditMode(this.currentEditItem, this.editor);
		}
		this.editor = null;
	}

	public virtual void CancelEdit()
	{
		this.UnhookEditor(this.editor);
		if (this.editing)
		{
			this.editing = false;
			this.j().CancelEdit(this.currentEditItem, this.editor);
		}
		this.editor = null;
	}

	public virtual void ClearEdit()
	{
		this.UnhookEditor(this.editor);
		if (this.editing)
		{
			this.editing = false;
			this.j().ClearEdit(this.currentEditItem, this.editor);
		}
		this.editor = null;
	}

	public virtual void SetEditItem(IControllerItem editItem)
	{
		if (this.editing)
		{
			// Selecting the same item, as decided by Matches, keeps the edit open.
			if (editItem == null || !this.currentEditItem.Matches(editItem))
			{
				this.ExitEditMode();
			}
		}
		this.currentEditItem = editItem;
	}

	protected override void OnLeftMouseButtonUp(ref ControllerMouseEvent e)
	{
		if (e.Handled)
		{
			return;
		}
		if (this.EditItem2 != null && !this.IsEditorActive && this.editOnMouseUp)
		{
			this.EnterEditMode(this.EditItem2, EnterEditModeReason.Mouse);
		}
	}

	protected virtual void HookEditor(Control editor)
	{
		// Removing the handlers first means hooking the same control again does not subscribe them
		// twice.
		this.UnhookEditor(editor);
		if (editor != null)
		{
			editor.KeyDown += new KeyEventHandler(this.EditorKeyDownEH);
			editor.Leave += new EventHandler(this.EditorLeaveEH);
		}
	}

	protected virtual void UnhookEditor(Control editor)
	{
		if (editor != null)
		{
			editor.KeyDown -= new KeyEventHandler(this.EditorKeyDownEH);
			editor.Leave -= new EventHandler(this.EditorLeaveEH);
		}
	}

	protected virtual void EditorKeyDownEH(object sender, KeyEventArgs e)
	{
		this.OnKeyDown(e);
	}

	protected virtual void EditorLeaveEH(object sender, EventArgs e)
	{
		this.ExitEditMode();
	}

	public bool IsEditorActive
	{
		get
		{
			return this.editing;
		}
	}

	public IControllerItem EditItem2
	{
		get
		{
			return this.currentEditItem;
		}
	}

	public bool EditOnMouseUp
	{
		get
		{
			return this.editOnMouseUp;
		}
	}

	public void SetEditOnMouseUp(bool value)
	{
		this.editOnMouseUp = value;
	}
}
