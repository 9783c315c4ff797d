// Stands in for the control suite's toolbar tools (Infragistics.Win.UltraWinToolbars): the tools, their shared
// properties and the collections that hold them. Written from the calls the program makes.
using System;
using System.Collections;
using System.Drawing;
using System.Windows.Forms;

namespace Infragistics.Win.UltraWinToolbars
{
	public enum ToolbarStyle
	{
		Default,
		Office2000,
		OfficeXP,
		Office2003,
		VisualStudio2005,
		Office2007,
	}

	public enum StateButtonMenuDisplayStyle
	{
		DisplayToolImage,
		DisplayCheckmark,
	}

	public enum ToolDisplayStyle
	{
		DefaultForToolType,
		ImageOnlyOnToolbars,
		ImageAndText,
		TextOnlyAlways,
		TextOnlyInMenus,
	}

	/// <summary>The appearances a tool shows at one size.</summary>
	public partial class ToolAppearances
	{
		private Infragistics.Win.Appearance appearance = new Infragistics.Win.Appearance();

		public Infragistics.Win.Appearance Appearance
		{
			get { return appearance; }
			set { appearance = value; }
		}
	}

	/// <summary>The properties every instance of a tool shares.</summary>
	public partial class SharedProps
	{
		private readonly ToolBase owner;
		private string caption;
		private bool enabled = true;
		private bool visible = true;
		private Shortcut shortcut = Shortcut.None;
		private ToolAppearances appearancesSmall = new ToolAppearances();
		private ToolAppearances appearancesLarge = new ToolAppearances();

		internal SharedProps(ToolBase owner)
		{
			this.owner = owner;
		}

		public string Caption
		{
			get { return caption; }
			set { caption = value; owner.OnChanged(); }
		}

		public bool Enabled
		{
			get { return enabled; }
			set { enabled = value; owner.OnChanged(); }
		}

		public bool Visible
		{
			get { return visible; }
			set { visible = value; owner.OnChanged(); }
		}

		public Shortcut Shortcut
		{
			get { return shortcut; }
			set { shortcut = value; owner.OnChanged(); }
		}

		public string CustomizerDescription { get; set; }
		public string ToolTipText { get; set; }
		public string Category { get; set; }
		public bool ShowInCustomizer { get; set; } = true;
		public ToolDisplayStyle DisplayStyle { get; set; }

		public ToolAppearances AppearancesSmall
		{
			get { return appearancesSmall; }
		}

		public ToolAppearances AppearancesLarge
		{
			get { return appearancesLarge; }
		}
	}

	/// <summary>
	/// A tool: a button, a menu, a box. Each tool is one object; a toolbar or menu that shows it holds the same object.
	/// </summary>
	public abstract partial class ToolBase
	{
		private readonly string key;
		private readonly SharedProps sharedProps;
		internal UltraToolbarsManager manager;
		internal UltraToolbar owningToolbar;
		internal event EventHandler Changed;

		protected ToolBase(string key)
		{
			this.key = key;
			sharedProps = new SharedProps(this);
		}

		public string Key
		{
			get { return key; }
		}

		public SharedProps SharedProps
		{
			get { return sharedProps; }
		}

		public object Tag { get; set; }

		public UltraToolbarsManager ToolbarsManager
		{
			get { return manager; }
		}

		public UltraToolbar OwningToolbar
		{
			get { return owningToolbar; }
		}

		/// <summary>The tool this one is attached under (here: none, each tool is one object).</summary>
		public ToolBase AttachedParentTool
		{
			get { return null; }
		}

		/// <summary>The tool in the manager's Tools that this one shows (here: the same tool).</summary>
		public ToolBase UnderlyingTool
		{
			get { return this; }
		}

		public string CaptionResolved
		{
			get { return sharedProps.Caption != null ? sharedProps.Caption : key; }
		}

		public bool EnabledResolved
		{
			get { return sharedProps.Enabled; }
		}

		public bool VisibleResolved
		{
			get { return sharedProps.Visible; }
		}

		/// <summary>Whether the tool has the focus (a box being typed in); the manager sets it.</summary>
		public bool IsActiveTool { get; internal set; }

		internal void OnChanged()
		{
			if (Changed != null)
				Changed(this, EventArgs.Empty);
		}

		public override string ToString()
		{
			return key;
		}
	}

	public partial class ButtonTool : ToolBase
	{
		public ButtonTool(string key) : base(key)
		{
		}
	}

	public partial class StateButtonTool : ToolBase
	{
		private bool isChecked;

		public StateButtonTool(string key) : base(key)
		{
		}

		public bool Checked
		{
			get { return isChecked; }
			set { isChecked = value; OnChanged(); }
		}

		public StateButtonMenuDisplayStyle MenuDisplayStyle { get; set; }
	}

	public partial class LabelTool : ToolBase
	{
		public LabelTool(string key) : base(key)
		{
		}
	}

	public partial class TextBoxTool : ToolBase
	{
		private string text = string.Empty;

		public TextBoxTool(string key) : base(key)
		{
		}

		public virtual string Text
		{
			get { return text; }
			set { text = value; OnChanged(); }
		}
	}

	public partial class ComboBoxTool : TextBoxTool
	{
		private Infragistics.Win.ValueList valueList = new Infragistics.Win.ValueList();
		private int selectedIndex = -1;
		private object value;

		public ComboBoxTool(string key) : base(key)
		{
		}

		public Infragistics.Win.ValueList ValueList
		{
			get { return valueList; }
			set { valueList = value; }
		}

		public Infragistics.Win.DropDownStyle DropDownStyle { get; set; }

		public int SelectedIndex
		{
			get { return selectedIndex; }
			set
			{
				selectedIndex = value;
				object item = SelectedItem;
				if (item is Infragistics.Win.ValueListItem)
				{
					this.value = ((Infragistics.Win.ValueListItem)item).DataValue;
					Text = ((Infragistics.Win.ValueListItem)item).DisplayText;
				}
				OnChanged();
			}
		}

		public object SelectedItem
		{
			get { return selectedIndex >= 0 && selectedIndex < valueList.ValueListItems.Count ? valueList.ValueListItems[selectedIndex] : null; }
		}

		public object Value
		{
			get { return value; }
			set { this.value = value; OnChanged(); }
		}
	}

	public partial class ListToolItem
	{
		public ListToolItem(string key)
		{
			Key = key;
		}

		public string Key { get; private set; }
		public string Text { get; set; }
		public object Tag { get; set; }
	}

	public partial class ListTool : ToolBase
	{
		private ArrayList items = new ArrayList();

		public ListTool(string key) : base(key)
		{
		}

		public ArrayList ListToolItems
		{
			get { return items; }
		}

		public ListToolItem SelectedItem { get; set; }
	}

	public partial class PopupColorPickerTool : ToolBase
	{
		private Color selectedColor = Color.Empty;

		public PopupColorPickerTool(string key) : base(key)
		{
		}

		public Color SelectedColor
		{
			get { return selectedColor; }
			set { selectedColor = value; OnChanged(); }
		}

		public Color ReplaceableColor { get; set; }
	}

	public partial class PopupMenuTool : ToolBase
	{
		private ToolsCollection tools;

		public PopupMenuTool(string key) : base(key)
		{
			tools = new ToolsCollection(this);
		}

		public ToolsCollection Tools
		{
			get { return tools; }
		}
	}

	/// <summary>The tools a toolbar or menu shows, or (RootToolsCollection) all the tools of a manager.</summary>
	public partial class ToolsCollection : IEnumerable
	{
		private readonly ArrayList list = new ArrayList();
		private readonly object owner;

		internal ToolsCollection(object owner)
		{
			this.owner = owner;
		}

		public int Count
		{
			get { return list.Count; }
		}

		public ToolBase this[int index]
		{
			get { return (ToolBase)list[index]; }
		}

		public ToolBase this[string key]
		{
			get
			{
				foreach (ToolBase tool in list)
					if (tool.Key == key)
						return tool;
				throw new ArgumentException(key);
			}
		}

		public bool Exists(string key)
		{
			foreach (ToolBase tool in list)
				if (tool.Key == key)
					return true;
			return false;
		}

		/// <summary>Adds a tool (a toolbar or menu shows the manager's tool of that key).</summary>
		public virtual ToolBase Add(ToolBase tool)
		{
			list.Add(tool);
			Attach(tool);
			Changed();
			return tool;
		}

		public void AddRange(ToolBase[] tools)
		{
			foreach (ToolBase tool in tools)
				Add(tool);
		}

		/// <summary>Shows the manager's tool of the given key here.</summary>
		public ToolBase AddTool(string key)
		{
			return Add(Manager().Tools[key]);
		}

		public void AddToolRange(string[] keys)
		{
			foreach (string key in keys)
				AddTool(key);
		}

		public void Remove(ToolBase tool)
		{
			list.Remove(tool);
			Changed();
		}

		public void Clear()
		{
			list.Clear();
			Changed();
		}

		public IEnumerator GetEnumerator()
		{
			return list.GetEnumerator();
		}

		protected virtual void Attach(ToolBase tool)
		{
			if (owner is UltraToolbar)
				tool.owningToolbar = (UltraToolbar)owner;
		}

		private UltraToolbarsManager Manager()
		{
			if (owner is UltraToolbarsManager)
				return (UltraToolbarsManager)owner;
			if (owner is UltraToolbar)
				return ((UltraToolbar)owner).manager;
			if (owner is ToolBase)
				return ((ToolBase)owner).manager;
			return null;
		}

		private void Changed()
		{
			UltraToolbarsManager manager = Manager();
			if (manager != null)
				manager.OnToolsChanged();
		}
	}

	public partial class RootToolsCollection : ToolsCollection
	{
		private readonly UltraToolbarsManager manager;

		internal RootToolsCollection(UltraToolbarsManager manager) : base(manager)
		{
			this.manager = manager;
		}

		protected override void Attach(ToolBase tool)
		{
			tool.manager = manager;
		}
	}
}
