// Stands in for the control suite's toolbars manager (Infragistics.Win.UltraWinToolbars.UltraToolbarsManager): it
// builds a Windows Forms menu strip and tool strips from its toolbars and tools on the form it docks within, keeps
// them in step with the tools, and raises its tool events when a person uses them.
using System;
using System.Collections;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace Infragistics.Win.UltraWinToolbars
{
	public partial class UltraToolbar
	{
		private readonly string key;
		private readonly ToolsCollection tools;
		internal UltraToolbarsManager manager;

		public UltraToolbar(string key)
		{
			this.key = key;
			tools = new ToolsCollection(this);
		}

		public string Key
		{
			get { return key; }
		}

		public ToolsCollection Tools
		{
			get { return tools; }
		}

		public string Text { get; set; }
		public bool IsMainMenuBar { get; set; }
		public bool Visible { get; set; } = true;

		public bool VisibleResolved
		{
			get { return Visible; }
		}

		public UltraToolbarsManager ToolbarsManager
		{
			get { return manager; }
		}
	}

	public partial class UltraToolbarsCollection : IEnumerable
	{
		private readonly ArrayList list = new ArrayList();
		private readonly UltraToolbarsManager manager;

		internal UltraToolbarsCollection(UltraToolbarsManager manager)
		{
			this.manager = manager;
		}

		public int Count
		{
			get { return list.Count; }
		}

		public UltraToolbar this[int index]
		{
			get { return (UltraToolbar)list[index]; }
		}

		public UltraToolbar this[string key]
		{
			get
			{
				foreach (UltraToolbar toolbar in list)
					if (toolbar.Key == key)
						return toolbar;
				throw new ArgumentException(key);
			}
		}

		public bool Exists(string key)
		{
			foreach (UltraToolbar toolbar in list)
				if (toolbar.Key == key)
					return true;
			return false;
		}

		public UltraToolbar Add(UltraToolbar toolbar)
		{
			toolbar.manager = manager;
			foreach (ToolBase tool in toolbar.Tools)
				tool.owningToolbar = toolbar;
			list.Add(toolbar);
			manager.OnToolsChanged();
			return toolbar;
		}

		public UltraToolbar AddToolbar(string key)
		{
			return Add(new UltraToolbar(key));
		}

		public void AddRange(UltraToolbar[] toolbars)
		{
			foreach (UltraToolbar toolbar in toolbars)
				Add(toolbar);
		}

		public IEnumerator GetEnumerator()
		{
			return list.GetEnumerator();
		}
	}

	public partial class UltraToolbarsManager : Component, ISupportInitialize
	{
		private RootToolsCollection tools;
		private UltraToolbarsCollection toolbars;
		private Control dockWithinContainer;
		private readonly ArrayList strips = new ArrayList();
		private readonly Hashtable itemsByTool = new Hashtable();
		private int initializing;

		public UltraToolbarsManager()
		{
			tools = new RootToolsCollection(this);
			toolbars = new UltraToolbarsCollection(this);
		}

		public UltraToolbarsManager(IContainer container) : this()
		{
			if (container != null)
				container.Add(this);
		}

		private static readonly ArrayList managers = new ArrayList();

		/// <summary>Gets the manager that docks within the given form, or null.</summary>
		public static UltraToolbarsManager FromForm(Form form)
		{
			lock (managers)
			{
				foreach (WeakReference reference in managers)
				{
					UltraToolbarsManager manager = reference.Target as UltraToolbarsManager;
					if (manager != null && manager.dockWithinContainer == form)
						return manager;
				}
			}
			return null;
		}

		public RootToolsCollection Tools
		{
			get { return tools; }
		}

		public UltraToolbarsCollection Toolbars
		{
			get { return toolbars; }
		}

		public ToolbarStyle Style { get; set; }
		public Color ImageTransparentColor { get; set; }
		public object ImageListSmall { get; set; }
		public object ImageListLarge { get; set; }
		public bool ShowFullMenusDelay { get; set; }
		public bool ShowQuickCustomizeButton { get; set; }
		public bool ShowToolTips { get; set; } = true;
		public UltraToolbarsManager ActiveMdiChildManager { get; set; }
		public UltraToolbarsManager MdiParentManager { get; set; }

		/// <summary>The form (or other container) whose menu and tool strips this manager builds.</summary>
		public Control DockWithinContainer
		{
			get { return dockWithinContainer; }
			set
			{
				RemoveStrips();
				dockWithinContainer = value;
				lock (managers)
					managers.Add(new WeakReference(this));
				OnToolsChanged();
			}
		}

		public event ToolEventHandler AfterToolActivate;
		public event ToolDropdownEventHandler AfterToolCloseup;
		public event ToolEventHandler AfterToolDeactivate;
		public event ToolDropdownEventHandler AfterToolDropdown;
		public event CancelableToolEventHandler BeforeToolActivate;
		public event BeforeToolDropdownEventHandler BeforeToolDropdown;
		public event BeforeDisplayCustomizeDialogEventHandler BeforeDisplayCustomizeDialog;
		public event ToolClickEventHandler ToolClick;
		public event ToolEventHandler ToolDoubleClick;
		public event ToolKeyEventHandler ToolKeyDown;
		public event ToolKeyPressEventHandler ToolKeyPress;
		public event ToolKeyEventHandler ToolKeyUp;
		public event ToolEventHandler ToolValueChanged;

		public void BeginInit()
		{
			initializing++;
		}

		public void EndInit()
		{
			initializing--;
			OnToolsChanged();
		}

		/// <summary>Raises ToolClick for the tool (as a click on its button or menu item does).</summary>
		protected virtual void OnToolClick(ToolClickEventArgs e)
		{
			if (ToolClick != null)
				ToolClick(this, e);
		}

		protected virtual void OnToolValueChanged(ToolEventArgs e)
		{
			if (ToolValueChanged != null)
				ToolValueChanged(this, e);
		}

		protected virtual bool OnBeforeToolDropdown(BeforeToolDropdownEventArgs e)
		{
			if (BeforeToolDropdown != null)
				BeforeToolDropdown(this, e);
			return !e.Cancel;
		}

		protected virtual void OnAfterToolDropdown(ToolDropdownEventArgs e)
		{
			if (AfterToolDropdown != null)
				AfterToolDropdown(this, e);
		}

		protected virtual void OnAfterToolCloseup(ToolDropdownEventArgs e)
		{
			if (AfterToolCloseup != null)
				AfterToolCloseup(this, e);
		}

		protected virtual void OnAfterToolActivate(ToolEventArgs e)
		{
			if (AfterToolActivate != null)
				AfterToolActivate(this, e);
		}

		protected virtual void OnAfterToolDeactivate(ToolEventArgs e)
		{
			if (AfterToolDeactivate != null)
				AfterToolDeactivate(this, e);
		}

		/// <summary>Shows a popup menu tool as a context menu at the given screen point.</summary>
		public void ShowPopup(string key, Point screenPoint)
		{
			PopupMenuTool menu = tools[key] as PopupMenuTool;
			if (menu == null)
				return;
			ContextMenuStrip strip = new ContextMenuStrip();
			if (!OnBeforeToolDropdown(new BeforeToolDropdownEventArgs(menu)))
				return;
			foreach (ToolBase tool in menu.Tools)
				strip.Items.Add(CreateItem(tool, true));
			strip.Show(screenPoint);
		}

		public void ShowPopup(string key)
		{
			ShowPopup(key, Control.MousePosition);
		}

		/// <summary>Builds the strips again after the toolbars or tools changed.</summary>
		internal void OnToolsChanged()
		{
			if (initializing > 0 || dockWithinContainer == null)
				return;
			RemoveStrips();
			foreach (UltraToolbar toolbar in toolbars)
			{
				ToolStrip strip = toolbar.IsMainMenuBar ? new MenuBar() : new ToolStrip();
				strip.Name = toolbar.Key;
				strip.Text = toolbar.Text;
				strip.Visible = toolbar.Visible;
				foreach (ToolBase tool in toolbar.Tools)
					strip.Items.Add(CreateItem(tool, toolbar.IsMainMenuBar));
				strips.Add(strip);
			}
			for (int i = strips.Count - 1; i >= 0; i--)
				dockWithinContainer.Controls.Add((Control)strips[i]);
			Form form = dockWithinContainer as Form;
			foreach (ToolStrip strip in strips)
				if (form != null && strip is MenuStrip)
					form.MainMenuStrip = (MenuStrip)strip;
		}

		private void RemoveStrips()
		{
			foreach (ToolStrip strip in strips)
			{
				if (dockWithinContainer != null)
					dockWithinContainer.Controls.Remove(strip);
				strip.Dispose();
			}
			strips.Clear();
			foreach (ToolBase tool in itemsByTool.Keys)
				tool.Changed -= new EventHandler(ToolChanged);
			itemsByTool.Clear();
		}

		private ToolStripItem CreateItem(ToolBase tool, bool inMenu)
		{
			ToolStripItem item;
			if (tool is PopupMenuTool)
			{
				ToolStripMenuItem menuItem = new ToolStripMenuItem();
				PopupMenuTool popup = (PopupMenuTool)tool;
				foreach (ToolBase child in popup.Tools)
					menuItem.DropDownItems.Add(CreateItem(child, true));
				menuItem.DropDownOpening += delegate
				{
					OnBeforeToolDropdown(new BeforeToolDropdownEventArgs(tool));
					foreach (ToolStripItem child in menuItem.DropDownItems)
						if (child.Tag is ListTool)
							AddListItems((ToolStripMenuItem)child, (ListTool)child.Tag);
					OnAfterToolDropdown(new ToolDropdownEventArgs(tool));
				};
				menuItem.DropDownClosed += delegate { OnAfterToolCloseup(new ToolDropdownEventArgs(tool)); };
				item = menuItem;
			}
			else if (tool is ComboBoxTool)
			{
				ComboBoxTool combo = (ComboBoxTool)tool;
				ToolStripComboBox box = new ToolStripComboBox();
				foreach (Infragistics.Win.ValueListItem listItem in combo.ValueList.ValueListItems)
					box.Items.Add(listItem.DisplayText);
				box.SelectedIndexChanged += delegate
				{
					if (box.SelectedIndex != combo.SelectedIndex)
					{
						combo.SelectedIndex = box.SelectedIndex;
						OnToolValueChanged(new ToolEventArgs(tool));
						OnToolClick(new ToolClickEventArgs(tool, null));
					}
				};
				item = box;
			}
			else if (tool is TextBoxTool)
			{
				TextBoxTool textTool = (TextBoxTool)tool;
				ToolStripTextBox box = new ToolStripTextBox();
				box.Text = textTool.Text;
				box.Enter += delegate { tool.IsActiveTool = true; };
				box.Leave += delegate { tool.IsActiveTool = false; };
				box.TextChanged += delegate
				{
					if (box.Text != textTool.Text)
					{
						textTool.Text = box.Text;
						OnToolValueChanged(new ToolEventArgs(tool));
					}
				};
				item = box;
			}
			else if (tool is ListTool && inMenu)
			{
				ToolStripMenuItem menuItem = new ToolStripMenuItem();
				AddListItems(menuItem, (ListTool)tool);
				item = menuItem;
			}
			else if (inMenu)
			{
				ToolStripMenuItem menuItem = new ToolStripMenuItem();
				menuItem.Click += delegate { Click(tool); };
				item = menuItem;
			}
			else
			{
				ToolStripButton button = new ToolStripButton();
				button.Click += delegate { Click(tool); };
				item = button;
			}
			item.Name = tool.Key;
			item.Tag = tool;
			ArrayList items = (ArrayList)itemsByTool[tool];
			if (items == null)
			{
				items = new ArrayList();
				itemsByTool[tool] = items;
				tool.Changed += new EventHandler(ToolChanged);
			}
			items.Add(item);
			UpdateItem(tool, item);
			return item;
		}

		/// <summary>
		/// A list tool in a menu is a submenu of its items (built again each time its menu opens); a click on one
		/// selects it and clicks the tool.
		/// </summary>
		private void AddListItems(ToolStripMenuItem menuItem, ListTool list)
		{
			menuItem.DropDownItems.Clear();
			foreach (ListToolItem listItem in list.ListToolItems)
			{
				ListToolItem clicked = listItem;
				ToolStripMenuItem entry = new ToolStripMenuItem(listItem.Text);
				entry.Name = listItem.Key;
				entry.Click += delegate
				{
					if (!list.SharedProps.Enabled)
						return;
					list.SelectedItem = clicked;
					OnToolClick(new ToolClickEventArgs(list, clicked));
				};
				menuItem.DropDownItems.Add(entry);
			}
		}

		private void Click(ToolBase tool)
		{
			if (!tool.SharedProps.Enabled)
				return;
			if (tool is StateButtonTool)
				((StateButtonTool)tool).Checked = !((StateButtonTool)tool).Checked;
			OnToolClick(new ToolClickEventArgs(tool, null));
		}

		private void ToolChanged(object sender, EventArgs e)
		{
			ToolBase tool = (ToolBase)sender;
			ArrayList items = (ArrayList)itemsByTool[tool];
			if (items != null)
				foreach (ToolStripItem item in items)
					UpdateItem(tool, item);
		}

		private static void UpdateItem(ToolBase tool, ToolStripItem item)
		{
			if (!(item is ToolStripControlHost))
				item.Text = tool.CaptionResolved;
			item.Enabled = tool.SharedProps.Enabled;
			item.Visible = tool.SharedProps.Visible;
			item.ToolTipText = tool.SharedProps.ToolTipText;
			if (tool.SharedProps.AppearancesSmall.Appearance.Image is Image)
				item.Image = (Image)tool.SharedProps.AppearancesSmall.Appearance.Image;
			if (item is ToolStripMenuItem)
			{
				// the tool's shortcut is the item's; one a command router took over (cleared) stays shown, and only the router runs it
				if (tool.SharedProps.Shortcut != Shortcut.None)
					((ToolStripMenuItem)item).ShortcutKeyDisplayString = new KeysConverter().ConvertToString((Keys)tool.SharedProps.Shortcut);
				((ToolStripMenuItem)item).ShortcutKeys = (Keys)tool.SharedProps.Shortcut;
			}
			if (item is ToolStripMenuItem && tool is StateButtonTool)
				((ToolStripMenuItem)item).Checked = ((StateButtonTool)tool).Checked;
			else if (item is ToolStripButton && tool is StateButtonTool)
				((ToolStripButton)item).Checked = ((StateButtonTool)tool).Checked;
			else if (item is ToolStripTextBox && tool is TextBoxTool && item.Text != ((TextBoxTool)tool).Text)
				item.Text = ((TextBoxTool)tool).Text;
			else if (item is ToolStripComboBox && tool is ComboBoxTool && ((ToolStripComboBox)item).SelectedIndex != ((ComboBoxTool)tool).SelectedIndex && ((ComboBoxTool)tool).SelectedIndex < ((ToolStripComboBox)item).Items.Count)
				((ToolStripComboBox)item).SelectedIndex = ((ComboBoxTool)tool).SelectedIndex;
		}

		protected override void Dispose(bool disposing)
		{
			if (disposing)
				RemoveStrips();
			base.Dispose(disposing);
		}

		/// <summary>The main menu bar: a letter opens a menu only with Alt (an open menu takes its own letters).</summary>
		private class MenuBar : MenuStrip
		{
			protected override bool ProcessMnemonic(char charCode)
			{
				return ((ModifierKeys & Keys.Alt) == Keys.Alt) && base.ProcessMnemonic(charCode);
			}
		}
	}
}
