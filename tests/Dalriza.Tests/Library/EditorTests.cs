using System;
using System.Collections;
using System.Data;
using System.Reflection;
using System.Windows.Forms;
using Infragistics.Win;
using Infragistics.Win.UltraWinTree;
using Xunit;

namespace Dalriza.Tests.Library
{
	public class EditorTests
	{
		private class TypingCombo : TypeAheadComboEditor
		{
			public void Type(char c)
			{
				OnKeyPress(new KeyPressEventArgs(c));
			}
		}

		[Fact]
		public void TheTypeAheadComboSelectsTheItemTheTypedLettersStart()
		{
			using (Form form = new Form())
			using (TypingCombo combo = new TypingCombo())
			{
				form.Controls.Add(combo);
				combo.DropDownStyle = DropDownStyle.DropDownList;
				combo.Items.Add(1, "Apple");
				combo.Items.Add(2, "Banana");
				combo.Items.Add(3, "Blueberry");
				int changes = 0;
				combo.SelectionChanged += delegate { changes++; };
				form.Show();
				combo.DroppedDown = true;
				Application.DoEvents();
				Assert.True(combo.DroppedDown);
				combo.DroppedDown = false;

				combo.Type('b');
				Assert.Equal(2, combo.SelectedDataValue);
				int afterFirst = changes;
				Assert.True(afterFirst > 0);
				combo.Type('l');
				Assert.Equal(3, combo.SelectedDataValue);
				Assert.True(changes > afterFirst);
				int afterSecond = changes;
				combo.Type('x');
				Assert.Equal(3, combo.SelectedDataValue);
				Assert.Equal(afterSecond, changes);

				Assert.True(combo.SelectMatchingItem(1, 0));
				Assert.Equal("Apple", combo.SelectedItem.DisplayText);
				// the code's own selection is not reported
				Assert.Equal(afterSecond, changes);
				combo.RemoveMatchingItems(1);
				Assert.Equal(2, combo.Items.Count);
			}
		}

		private class Host : SelectionHost
		{
			public ArrayList Selected = new ArrayList();
			public void SetSelectedMasterId(MasterSelection selection) { Selected.Add(selection.RecordId); }
			public void SetSelectedMasterId(MasterSelection selection, bool notify) { Selected.Add(selection.RecordId); }
			public void RestoreClientFocus() { }
		}

		private class Database : IDatabase
		{
			private DatabaseStrategy strategy = new DatabaseStrategy();
			public DatabaseStrategy Strategy { get { return strategy; } }
			public void SetDirty() { }
		}

		private static ArrayList Texts(UltraTree tree)
		{
			ArrayList texts = new ArrayList();
			foreach (UltraTreeNode node in tree.Nodes)
				texts.Add(node.Text);
			return texts;
		}

		[Fact]
		public void TheMasterTreeBinderKeepsTheTreeAndComboInStepWithTheRecords()
		{
			DataTable table = new DataTable("Masters");
			table.Columns.Add("Id", typeof(int));
			table.Columns.Add("Name", typeof(string));
			table.PrimaryKey = new DataColumn[] { table.Columns["Id"] };
			table.Rows.Add(1, "First");
			table.Rows.Add(2, "Second");
			RecordTable records = new RecordTable(new Database(), table, Guid.NewGuid(), null, "Id", typeof(RecordTableTests.TaskRecord));
			RecordCollection collection = new RecordCollection(records, null);

			using (Form form = new Form())
			using (UltraTree tree = new UltraTree())
			using (TypeAheadComboEditor combo = new TypeAheadComboEditor())
			{
				form.Controls.Add(tree);
				form.Controls.Add(combo);
				form.CreateControl();
				Host host = new Host();
				MasterTreeBinder binder = new MasterTreeBinder("Masters", host, collection, 5, null, tree, combo, "Name");
				binder.AddSpecialEntry("All", 0, false);
				binder.Refresh();
				Assert.Equal(new object[] { "All" }, Texts(tree).ToArray());
				Assert.Equal(2, tree.Nodes[0].Nodes.Count);
				Assert.Equal(3, combo.Items.Count);

				table.Rows.Add(3, "Third");
				Assert.Equal(3, tree.Nodes[0].Nodes.Count);
				Assert.Equal(4, combo.Items.Count);
				table.Rows.Find(1).Delete();
				Assert.Equal(2, tree.Nodes[0].Nodes.Count);
				Assert.Equal(3, combo.Items.Count);
				Assert.True(binder.HasRecordId(3));
				Assert.False(binder.HasRecordId(1));
				binder.Detach();
			}
		}

		// Shows the combo, with three fruits for items, beside a text box on the form, and gives it the focus.
		private static void ShowBesideATextBox(Form form, AutoCompleteComboEditor combo)
		{
			form.Controls.Add(new TextBox());
			form.Controls.Add(combo);
			combo.Items.Add(1, "Banana");
			combo.Items.Add(2, "Ananas");
			combo.Items.Add(3, "Cherry");
			form.Show();
			combo.Focus();
			Application.DoEvents();
		}

		[Fact]
		public void TheAutoCompleteComboBesideATextBoxSuggestsTheItemsHoldingTheTypedText()
		{
			using (Form form = new Form())
			using (AutoCompleteComboEditor combo = new AutoCompleteComboEditor())
			{
				ShowBesideATextBox(form, combo);
				Assert.True(combo.ContainsFocus);

				combo.Text = "nan";
				Assert.True(DropDownManager.IsDroppedDown(combo));
				combo.Text = "zz";
				Assert.False(DropDownManager.IsDroppedDown(combo));
				form.Close();
			}
		}

		[Fact]
		public void DownDownEnterInTheAutoCompleteComboTakesTheHighlightedSuggestion()
		{
			using (Form form = new Form())
			using (AutoCompleteComboEditor combo = new AutoCompleteComboEditor())
			{
				ShowBesideATextBox(form, combo);
				combo.Text = "nan";

				MethodInfo onKeyDown = typeof(Control).GetMethod("OnKeyDown", BindingFlags.Instance | BindingFlags.NonPublic);
				foreach (Keys key in new Keys[] { Keys.Down, Keys.Down, Keys.Enter })
					onKeyDown.Invoke(combo, new object[] { new KeyEventArgs(key) });
				Assert.False(DropDownManager.IsDroppedDown(combo));
				Assert.Equal("Ananas", combo.Text);
				form.Close();
			}
		}

		[Fact]
		public void EnterInTheAutoCompleteComboKeepsTheHighlightedSuggestionSelectedWithItsValue()
		{
			using (Form form = new Form())
			using (AutoCompleteComboEditor combo = new AutoCompleteComboEditor())
			{
				ShowBesideATextBox(form, combo);
				combo.Text = "nan";

				// Through the combo's window procedure, as from the keyboard: Down, Down, Enter, then Enter's character.
				MethodInfo wndProc = typeof(Control).GetMethod("WndProc", BindingFlags.Instance | BindingFlags.NonPublic);
				foreach (Keys key in new Keys[] { Keys.Down, Keys.Down, Keys.Enter })
					wndProc.Invoke(combo, new object[] { Message.Create(combo.Handle, 0x100, new IntPtr((int)key), IntPtr.Zero) });
				wndProc.Invoke(combo, new object[] { Message.Create(combo.Handle, 0x102, new IntPtr('\r'), IntPtr.Zero) });
				Assert.Equal("Ananas", combo.Text);
				Assert.Equal(1, combo.SelectedIndex);
				Assert.Equal(2, combo.Value);
				form.Close();
			}
		}

		[Fact]
		public void AfterAMousePickTheAutoCompleteComboSuggestsAgain()
		{
			using (Form form = new Form())
			using (AutoCompleteComboEditor combo = new AutoCompleteComboEditor())
			{
				ShowBesideATextBox(form, combo);
				combo.Text = "nan";

				// The mouse over the second suggestion, a click on it, then the move Mono sends the closed list.
				ListBox list = (ListBox)typeof(AutoCompleteComboEditor).GetField("autoList", BindingFlags.Instance | BindingFlags.NonPublic).GetValue(combo);
				MethodInfo onMouseMove = typeof(Control).GetMethod("OnMouseMove", BindingFlags.Instance | BindingFlags.NonPublic);
				MouseEventArgs over = new MouseEventArgs(MouseButtons.None, 0, 2, list.GetItemRectangle(1).Y + 2, 0);
				onMouseMove.Invoke(list, new object[] { over });
				typeof(Control).GetMethod("OnClick", BindingFlags.Instance | BindingFlags.NonPublic).Invoke(list, new object[] { EventArgs.Empty });
				Assert.Equal("Ananas", combo.Text);
				onMouseMove.Invoke(list, new object[] { over });

				// "an" typed over the picked text, through the combo's window procedure, as from the keyboard
				combo.SelectAll();
				MethodInfo wndProc = typeof(Control).GetMethod("WndProc", BindingFlags.Instance | BindingFlags.NonPublic);
				foreach (char typed in "an")
					wndProc.Invoke(combo, new object[] { Message.Create(combo.Handle, 0x102, new IntPtr(typed), IntPtr.Zero) });
				Assert.True(DropDownManager.IsDroppedDown(combo));
				form.Close();
			}
		}
	}
}
