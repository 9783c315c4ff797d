// Stands in for the control suite's combo editor (Infragistics.Win.UltraWinEditors.UltraComboEditor): a Windows Forms
// combo box that lists the items of its value list, edits through an EditorWithCombo (in edit mode while it has the
// focus) and raises the editor's events through its overridable members.
using System;
using System.ComponentModel;
using System.Windows.Forms;

namespace Infragistics.Win.UltraWinEditors
{
	/// <summary>The owner through which a combo editor's EditorWithCombo reads the combo's value and list.</summary>
	public partial class EditorWithComboOwner : EmbeddableEditorOwnerBase
	{
		private readonly UltraComboEditor combo;

		public EditorWithComboOwner(UltraComboEditor combo)
		{
			this.combo = combo;
		}

		public override object GetValue(object ownerContext)
		{
			return combo.SelectedItem != null ? combo.SelectedItem.DataValue : combo.Text;
		}

		public override Control GetControl(object ownerContext)
		{
			return combo;
		}

		public override IValueList GetValueList(object ownerContext)
		{
			return combo.ValueList;
		}
	}

	public partial class UltraComboEditor : ComboBox, IValueListOwner
	{
		/// <summary>The element of a combo editor: it holds the element its editor edits in.</summary>
		private sealed class ComboEditorUIElement : ControlUIElementBase
		{
			private readonly UltraComboEditor combo;

			public ComboEditorUIElement(UltraComboEditor combo) : base(combo)
			{
				this.combo = combo;
			}

			protected override void PositionChildElements()
			{
				if (ChildElements.Count == 0)
					ChildElements.Add(new EditorWithComboUIElement(this, combo.owner, combo.editor, combo));
			}
		}

		private readonly ValueList valueList = new ValueList();
		private readonly EmbeddableEditorOwnerBase owner;
		private readonly EditorWithCombo editor;
		private ComboEditorUIElement element;
		private int listedVersion = -1;
		private bool listing;
		private ValueListItem selectedItem;

		public UltraComboEditor()
		{
			owner = CreateOwner();
			editor = new EditorWithCombo(owner);
			editor.TextBox = this;
			editor.BeforeExitEditMode += delegate(object sender, BeforeExitEditModeEventArgs e) { OnBeforeExitEditMode(this, e); };
			editor.AfterExitEditMode += delegate(object sender, EventArgs e) { OnAfterExitEditMode(this, e); };
			valueList.Activate(this);
		}

		/// <summary>Makes the owner the editor reads the combo through.</summary>
		protected virtual EmbeddableEditorOwnerBase CreateOwner()
		{
			return new EditorWithComboOwner(this);
		}

		public EditorWithCombo EditorWithCombo
		{
			get { return editor; }
		}

		public ValueList ValueList
		{
			get { return valueList; }
		}

		public new ValueListItemsCollection Items
		{
			get { return valueList.ValueListItems; }
		}

		/// <summary>The root element of the combo's elements.</summary>
		public UIElement UIElement
		{
			get
			{
				if (element == null)
				{
					element = new ComboEditorUIElement(this);
					element.DirtyChildElements(false);
				}
				return element;
			}
		}

		public bool AutoComplete { get; set; }

		public new Infragistics.Win.DropDownStyle DropDownStyle
		{
			get { return base.DropDownStyle == ComboBoxStyle.DropDownList ? Infragistics.Win.DropDownStyle.DropDownList : Infragistics.Win.DropDownStyle.DropDown; }
			set { base.DropDownStyle = value == Infragistics.Win.DropDownStyle.DropDownList ? ComboBoxStyle.DropDownList : ComboBoxStyle.DropDown; }
		}

		public bool IsInEditMode
		{
			get { return editor.IsInEditMode; }
		}

		public int TextLength
		{
			get { return base.Text.Length; }
		}

		/// <summary>The text as typed.</summary>
		protected string textValue
		{
			get { return base.Text; }
		}

		public new ValueListItem SelectedItem
		{
			get
			{
				ListItems();
				return base.SelectedIndex >= 0 && base.SelectedIndex < Items.Count ? Items[base.SelectedIndex] : selectedItem;
			}
			set
			{
				ListItems();
				selectedItem = value;
				int index = -1;
				for (int i = 0; value != null && i < Items.Count; i++)
					if (Items[i] == value)
						index = i;
				if (base.SelectedIndex != index)
					base.SelectedIndex = index;
			}
		}

		public override int SelectedIndex
		{
			get
			{
				ListItems();
				return base.SelectedIndex;
			}
			set
			{
				ListItems();
				base.SelectedIndex = value;
			}
		}

		public object Value
		{
			get { return SelectedItem != null ? SelectedItem.DataValue : (object)base.Text; }
		}

		public event EventHandler SelectionChanged;
		public event EventHandler ValueChanged;

		/// <summary>The typed text (in edit mode the text being edited).</summary>
		public string GetText()
		{
			return base.Text;
		}

		public void SetText(string text)
		{
			base.Text = text;
		}

		public void CloseUp()
		{
			DroppedDown = false;
			editor.CloseUp();
		}

		protected virtual void FireSelectionChanged(EventArgs e)
		{
			if (SelectionChanged != null)
				SelectionChanged(this, e);
		}

		protected virtual void FireValueChanged(EventArgs e)
		{
			if (ValueChanged != null)
				ValueChanged(this, e);
		}

		protected virtual void OnBeforeDropDown(object sender, CancelEventArgs e)
		{
		}

		protected virtual void OnAfterDropDown(object sender, EventArgs e)
		{
		}

		protected virtual void OnBeforeExitEditMode(object sender, BeforeExitEditModeEventArgs e)
		{
		}

		protected virtual void OnAfterExitEditMode(object sender, EventArgs e)
		{
		}

		/// <summary>A key an override has handled (a move in a suggestion list of its own) does not move the combo box's selection.</summary>
		protected override void OnKeyDown(KeyEventArgs e)
		{
			if (e.Handled)
				return;
			base.OnKeyDown(e);
		}

		/// <summary>A key an override has handled (a type-ahead search of its own) is not searched again by the combo box.</summary>
		protected override void OnKeyPress(KeyPressEventArgs e)
		{
			if (e.Handled)
				return;
			base.OnKeyPress(e);
			// Enter types nothing; the combo box's text box would drop the selected item on it.
			if (e.KeyChar == '\r')
				e.Handled = true;
		}

		protected override void OnSelectedIndexChanged(EventArgs e)
		{
			base.OnSelectedIndexChanged(e);
			FireSelectionChanged(e);
			FireValueChanged(e);
		}

		protected override void OnTextChanged(EventArgs e)
		{
			base.OnTextChanged(e);
			if (base.SelectedIndex < 0)
				FireValueChanged(e);
		}

		protected override void OnDropDown(EventArgs e)
		{
			ListItems();
			CancelEventArgs args = new CancelEventArgs();
			OnBeforeDropDown(this, args);
			if (args.Cancel)
			{
				BeginInvokeCloseUp();
				return;
			}
			base.OnDropDown(e);
			OnAfterDropDown(this, e);
		}

		protected override void OnGotFocus(EventArgs e)
		{
			base.OnGotFocus(e);
			if (!editor.IsInEditMode)
			{
				UIElement.VerifyChildElements(true);
				EmbeddableUIElementBase edit = UIElement.GetDescendant(typeof(EditorWithComboUIElement)) as EmbeddableUIElementBase;
				if (edit != null)
					editor.EnterEditMode(edit);
			}
		}

		protected override void OnLostFocus(EventArgs e)
		{
			base.OnLostFocus(e);
			if (editor.IsInEditMode && !ContainsFocus)
				editor.ExitEditMode(false, true);
		}

		/// <summary>
		/// Fills the combo box's list from the value list when the value list changed since; not again while it fills
		/// (the combo box repaints as its list changes, and its paint reads the selected index).
		/// </summary>
		private void ListItems()
		{
			if (listing || (listedVersion == valueList.ContentsVersion && base.Items.Count == Items.Count))
				return;
			listing = true;
			try
			{
				listedVersion = valueList.ContentsVersion;
				string text = base.Text;
				int selected = base.SelectedIndex;
				base.Items.Clear();
				foreach (ValueListItem item in Items)
					base.Items.Add(item.DisplayText ?? Convert.ToString(item.DataValue));
				if (selected >= 0 && selected < base.Items.Count)
					base.SelectedIndex = selected;
				else if (DropDownStyle != Infragistics.Win.DropDownStyle.DropDownList)
					base.Text = text;
			}
			finally
			{
				listing = false;
			}
		}

		private void BeginInvokeCloseUp()
		{
			if (IsHandleCreated)
				BeginInvoke(new MethodInvoker(CloseUp));
		}

		Control IValueListOwner.Control
		{
			get { return this; }
		}

		Control IValueListOwner.EditControl
		{
			get { return this; }
		}

		void IValueListOwner.OnSelectedItemChanged()
		{
			FireSelectionChanged(EventArgs.Empty);
		}

		void IValueListOwner.OnCloseUp()
		{
		}

		void IValueListOwner.OnSelectionChangeCommitted()
		{
		}

		protected override void Dispose(bool disposing)
		{
			if (disposing)
				editor.Dispose();
			base.Dispose(disposing);
		}
	}
}
