using System;
using System.ComponentModel;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using Infragistics.Win.UltraWinTabbedMdi;
using Xunit;

namespace Dalriza.Tests.TabbedMdi
{
	// The manager on a plain MDI form: its children show as tabs in tab groups.
	public class UltraTabbedMdiManagerTests : IDisposable
	{
		private readonly Form parent;
		private readonly UltraTabbedMdiManager manager;

		public UltraTabbedMdiManagerTests()
		{
			// As a form's designer half sets it up: the form becomes an MDI container after the manager is given it.
			parent = new Form { Size = new Size(800, 600), StartPosition = FormStartPosition.Manual, Location = new Point(0, 0) };
			manager = new UltraTabbedMdiManager();
			((ISupportInitialize)manager).BeginInit();
			manager.MdiParent = parent;
			parent.IsMdiContainer = true;
			((ISupportInitialize)manager).EndInit();
			parent.Show();
		}

		public void Dispose()
		{
			manager.Dispose();
			parent.Dispose();
		}

		private Form AddChild(string name)
		{
			Form child = new Form { Name = name, Text = name, MdiParent = parent };
			child.Show();
			Application.DoEvents();
			return child;
		}

		private MdiTab TabOf(Form form)
		{
			return manager.TabGroups.GetNestedTabGroups(true).SelectMany(g => g.Tabs.Cast<MdiTab>()).Single(t => t.Form == form);
		}

		private static Form[] FormsOf(MdiTabGroup tabGroup)
		{
			return tabGroup.Tabs.Cast<MdiTab>().Select(tab => tab.Form).ToArray();
		}

		// Right-clicks the tab of a form that is the first tab of its group: the mouse goes over the tab, and the
		// tab strip's context menu pops up (as Windows Forms does before it shows the menu).
		private MenuItem[] RightClickTab(Form form)
		{
			Point point = form.Parent.PointToScreen(new Point(form.Left + 5, form.Top - 5));
			Cursor.Position = point;
			Control strip = parent.Controls.Cast<Control>().First(c => !(c is MdiClient) && c.RectangleToScreen(c.ClientRectangle).Contains(point));

			MdiTab menuTab = null;
			MdiTabContextMenuEventHandler handler = (s, e) => menuTab = e.Tab;
			manager.InitializeContextMenu += handler;
			typeof(ContextMenu).GetMethod("OnPopup", BindingFlags.Instance | BindingFlags.NonPublic).Invoke(strip.ContextMenu, new object[] { EventArgs.Empty });
			manager.InitializeContextMenu -= handler;

			Assert.Same(TabOf(form), menuTab);
			return strip.ContextMenu.MenuItems.Cast<MenuItem>().ToArray();
		}

		private static MenuItem Item(MenuItem[] items, MdiTabMenuItems kind)
		{
			// An item's caption is its kind's name in words.
			return items.SingleOrDefault(item => string.Equals(item.Text.Replace(" ", ""), kind.ToString(), StringComparison.OrdinalIgnoreCase));
		}

		[Fact]
		public void ChildrenShowAsTabsAndActivatingATabActivatesItsForm()
		{
			int initialized = 0;
			manager.InitializeTab += (s, e) => initialized++;

			Form a = AddChild("a");
			Form b = AddChild("b");

			Assert.Equal(2, initialized);
			Assert.Equal(1, manager.TabGroups.Count);
			MdiTabGroup tabGroup = manager.TabGroups[0];
			Assert.Equal(new[] { a, b }, FormsOf(tabGroup));
			Assert.Same(b, manager.ActiveTab.Form);

			// Both forms fill the group's area below its tab strip, without a border of their own.
			Assert.Equal(FormBorderStyle.None, a.FormBorderStyle);
			Assert.Equal(a.Bounds, b.Bounds);
			Assert.True(a.Top > 0);
			Assert.Equal(a.Parent.ClientSize.Width, a.Width);

			int changed = 0;
			manager.ActiveTabChanged += (s, e) => { changed++; Assert.Same(manager.ActiveTab, ((MdiTabEventArgs)e).Tab); };

			MdiTab tabA = tabGroup.Tabs[0];
			tabA.Activate();

			Assert.Same(a, parent.ActiveMdiChild);
			Assert.Same(tabA, manager.ActiveTab);
			Assert.Same(tabA, tabGroup.SelectedTab);
			Assert.Equal(1, changed);
		}

		[Fact]
		public void TheContextMenuMovesATabToANewGroupAndBackAndTheEmptyGroupGoes()
		{
			Form a = AddChild("a");
			Form b = AddChild("b");

			// One group: the menu offers to split it, not to move to a neighbour.
			MenuItem[] items = RightClickTab(a);
			Assert.NotNull(Item(items, MdiTabMenuItems.Close));
			Assert.NotNull(Item(items, MdiTabMenuItems.NewHorizontalGroup));
			Assert.Null(Item(items, MdiTabMenuItems.MoveToNextGroup));
			Item(items, MdiTabMenuItems.NewVerticalGroup).PerformClick();

			Assert.Equal(2, manager.TabGroups.Count);
			Assert.Equal(new[] { b }, FormsOf(manager.TabGroups[0]));
			Assert.Equal(new[] { a }, FormsOf(manager.TabGroups[1]));
			Assert.Same(a, manager.ActiveTab.Form);
			Assert.True(a.Left >= b.Right, "the new group is beside the first");

			// Alone in the second group: the tab may only go back.
			items = RightClickTab(a);
			Assert.Null(Item(items, MdiTabMenuItems.NewVerticalGroup));
			Assert.Null(Item(items, MdiTabMenuItems.MoveToNextGroup));
			Item(items, MdiTabMenuItems.MoveToPreviousGroup).PerformClick();

			Assert.Equal(1, manager.TabGroups.Count);
			Assert.Equal(new[] { b, a }, FormsOf(manager.TabGroups[0]));
			Assert.Equal(a.Bounds, b.Bounds);
			Assert.Equal(0, parent.Controls.Cast<Control>().Count(c => c.GetType().Name == "SplitterBarControl"));
		}

		[Fact]
		public void ACancelledMoveLeavesTheTabWhereItWasAndMakesNoGroup()
		{
			Form a = AddChild("a");
			Form b = AddChild("b");
			manager.TabMoving += (s, e) => e.Cancel = true;

			Assert.False(manager.MoveToGroup(TabOf(a), manager.TabGroups[0], 1));
			Assert.Equal(new[] { a, b }, FormsOf(manager.TabGroups[0]));

			manager.MoveToNewGroup(TabOf(a));
			Assert.Equal(1, manager.TabGroups.Count);
			Assert.Equal(new[] { a, b }, FormsOf(manager.TabGroups[0]));
		}

		[Fact]
		public void ASavedLayoutLoadsBackWithItsGroupsAndTabOrder()
		{
			Form a = AddChild("a");
			Form b = AddChild("b");
			Form c = AddChild("c");
			manager.MoveToNewGroup(TabOf(c));

			manager.StoreTab += (s, e) => e.Tab.PersistedInfo = e.Tab.Form.Name;
			MemoryStream stream = new MemoryStream();
			manager.SaveAsXml(stream);

			// Another layout: one group, in another order, and a form the saved layout does not know.
			manager.MoveToGroup(TabOf(c), manager.TabGroups[0], 0);
			Assert.Equal(new[] { c, a, b }, FormsOf(manager.TabGroups[0]));
			Form d = AddChild("d");

			int restored = 0;
			manager.RestoreTab += (s, e) => { restored++; Assert.Equal(e.Tab.PersistedInfo, e.Form.Name); };
			stream.Position = 0;
			manager.LoadFromXml(stream);

			Assert.Equal(3, restored);
			Assert.Equal(2, manager.TabGroups.Count);
			Assert.Equal(new[] { a, b }, FormsOf(manager.TabGroups[0]).Take(2));
			Assert.Equal(new[] { c }, FormsOf(manager.TabGroups[1]).Take(1));
			Assert.False(manager.HasHiddenTabs);
			Assert.NotNull(TabOf(d));
			Assert.True(c.Left >= b.Right);
		}

		[Fact]
		public void ClosingAFormRemovesItsTabAndHidingItHidesTheTab()
		{
			Form a = AddChild("a");
			Form b = AddChild("b");
			Form c = AddChild("c");
			manager.MoveToNewGroup(TabOf(c));

			b.Hide();
			Assert.Equal(new[] { a }, FormsOf(manager.TabGroups[0]));
			Assert.Same(b, manager.HiddenTabs[0].Form);
			// Shown again, it joins the group of the active tab.
			b.Show();
			Assert.Equal(new[] { c, b }, FormsOf(manager.TabGroups[1]));
			Assert.False(manager.HasHiddenTabs);

			b.Close();
			Assert.Equal(new[] { c }, FormsOf(manager.TabGroups[1]));
			Assert.False(manager.HasHiddenTabs);

			// The last form of a group closes: the group goes, and the other takes the whole area.
			c.Close();
			Assert.Equal(1, manager.TabGroups.Count);
			Assert.Equal(a.Parent.ClientSize.Width, a.Width);
			Assert.False(manager.HasHiddenTabs);
		}

		[Fact]
		public void ResizingTheMdiFormKeepsTheGroupsInProportion()
		{
			Form a = AddChild("a");
			Form b = AddChild("b");
			manager.MoveToNewGroup(TabOf(b));
			manager.TabGroups[0].Tabs[0].Activate();
			Assert.InRange(a.Width - b.Width, -4, 4);

			parent.Width += 200;
			Application.DoEvents();

			Assert.InRange(a.Width - b.Width, -4, 4);
			Assert.Equal(a.Parent.ClientSize.Width, b.Right);
			Assert.Equal(manager.TabGroups[0].Extent + manager.TabGroups[1].Extent, a.Parent.ClientSize.Width);
		}
	}
}
