using System;
using System.Collections;
using System.IO;
using System.Text;
using System.Windows.Forms;

using Infragistics.Win.UltraWinToolbars;
using Infragistics.Win.UltraWinTabbedMdi;
using Infragistics.Win.UltraWinDock;
using Infragistics.Win.UltraWinStatusBar;

using Dalriza.SDB;

/// <summary>
/// The window of a model: an MDI container whose children are the views of the model's nodes,
/// with the model tree and the classifier tree beside them, menus and tools that run the
/// application's commands, and a status bar. It saves its layout when it closes and restores it
/// when it opens. A subclass names its model type, creates its views and adds its controls
/// (InitializeComponent). The command router runs the window's commands (RegisterCommands).
/// </summary>
public abstract class ModelEditorFormBase : Form, CommandHandler, CommandContextProvider
{
	private static int s_documentCount;

	private DiagramModel m_modelObject;
	private int m_documentNumber;
	private ModelTreeView m_modelTreeView;
	private ModelTreeView m_reportTreeView;
	private UltraStatusBar m_statusBar;
	private StatusTextManager m_statusTextManager;
	private Hashtable m_viewNodes = new Hashtable();
	private ModelNode m_selectedNode;

	/// <summary>The macro host of the window, when one is attached; disposed with the window.</summary>
	protected IDisposable m_VBAApplication;

	protected ModelEditorFormBase()
	{
		IsMdiContainer = true;

		m_modelTreeView = new ModelTreeView(false);
		m_reportTreeView = new ModelTreeView(true);
		m_statusBar = new UltraStatusBar();
		m_statusTextManager = new StatusTextManager(m_statusBar);

		InitializeComponent();

		// Docked last, laid out first: the status bar spans the window's width.
		Controls.Add(m_statusBar);
	}

	/// <summary>Creates the subclass's controls (its designer half).</summary>
	protected virtual void InitializeComponent()
	{
	}

	// --------------------------------------------------------------------------
	/// <summary>Whether the window may run in this session; a window that may not closes.</summary>
	protected virtual bool ValidateSession()
	{
		return true;
	}

	protected virtual void CreateDefaultChildLayout()
	{
	}

	/// <summary>Creates the view of a node (or of the node with a given Guid); null when it has none.</summary>
	protected virtual Form CreateViewContainerForm(object o)
	{
		return null;
	}

	/// <summary>Makes a view a child (a tab) of this window.</summary>
	protected virtual void RegisterViewContainer(Form newViewForm)
	{
		newViewForm.MdiParent = this;
	}

	/// <summary>A view became active (node is its node; null when none is).</summary>
	protected virtual void ViewActivationProcessing(ModelNode node)
	{
		EnableSelectionMenuItems(node, node, node);
	}

	protected virtual void ShowHelp()
	{
	}

	// --------------------------------------------------------------------------
	/// <summary>Shows the view of a node: the open one, or a new one.</summary>
	protected Form ActivateChild(ModelNode node)
	{
		if (node == null)
		{
			return null;
		}

		foreach (DictionaryEntry entry in m_viewNodes)
		{
			if (entry.Value == node)
			{
				((Form)entry.Key).Activate();
				return (Form)entry.Key;
			}
		}

		Form form = CreateViewContainerForm(node);

		if (form != null)
		{
			m_viewNodes[form] = node;
			form.FormClosed += new FormClosedEventHandler(OnViewClosed);
			RegisterViewContainer(form);
			form.Show();
		}

		return form;
	}

	private void OnViewClosed(object sender, FormClosedEventArgs e)
	{
		m_viewNodes.Remove(sender);
	}

	protected override void OnMdiChildActivate(EventArgs e)
	{
		base.OnMdiChildActivate(e);

		ViewActivationProcessing(ActiveViewNode);
	}

	/// <summary>The node whose view is active; null when no view is.</summary>
	protected ModelNode ActiveViewNode
	{
		get
		{
			Form view = ActiveMdiChild;

			if (view == null)
			{
				return null;
			}

			ModelNode node = m_viewNodes[view] as ModelNode;
			return (node != null) ? node : FindViewNode(m_modelObject, view);
		}
	}

	/// <summary>The node the model keeps the view for (a view the subclass opened itself).</summary>
	private ModelNode FindViewNode(ModelNode node, Form view)
	{
		if (node == null)
		{
			return null;
		}

		if (m_modelObject.GetViewForNode(node) == view)
		{
			return node;
		}

		foreach (ModelNode child in node.ChildNodes)
		{
			ModelNode found = FindViewNode(child, view);
			if (found != null)
			{
				return found;
			}
		}

		return null;
	}

	/// <summary>
	/// The selection changed: the commands that work on the selection are enabled when an element in the active
	/// diagram view is selected; Rename, which also renames a node, when a node other than the model itself is.
	/// </summary>
	protected void EnableSelectionMenuItems(ModelNode selectedNode, ModelNode activeNode, ModelNode contextNode)
	{
		m_selectedNode = selectedNode;
		ElementView2 view = ActiveMdiChild as ElementView2;
		bool enable = (view != null) && (view.DiagramView.DiagramView.Count > 0);

		if (ToolbarsManager != null)
		{
			foreach (string key in new string[] { "EditRename", "EditDelete", "EditCut", "EditCopy" })
			{
				if (ToolbarsManager.Tools.Exists(key))
				{
					ToolbarsManager.Tools[key].SharedProps.Enabled = enable || ((key == "EditRename") && (selectedNode != null) && (selectedNode != m_modelObject));
				}
			}
		}
	}

	/// <summary>Closes the window that has the focus: a tree pane (View shows it again), else the active view.</summary>
	protected void CloseWindow()
	{
		if (DockManager != null)
		{
			foreach (DockableControlPane pane in DockManager.ControlPanes)
			{
				if (pane.Control.ContainsFocus)
				{
					pane.Closed = true;
					return;
				}
			}
		}

		if (ActiveMdiChild != null)
		{
			ActiveMdiChild.Close();
		}
	}

	/// <summary>Closes the views whose nodes are no longer in the model.</summary>
	protected void CloseWindowGroup()
	{
		foreach (DictionaryEntry entry in new Hashtable(m_viewNodes))
		{
			if ((m_modelObject == null) || (m_modelObject.FindNode(((ModelNode)entry.Value).Id) == null))
			{
				((Form)entry.Key).Close();
			}
		}
	}

	/// <summary>A view closed: the selection commands follow the active view.</summary>
	protected void OnCloseWindow(object sender, EventArgs e)
	{
		ModelNode node = ActiveViewNode;
		EnableSelectionMenuItems(node, node, node);
	}

	// --------------------------------------------------------------------------
	/// <summary>Runs one of the window's commands (the tools' keys name them).</summary>
	protected virtual void ExecuteCommand(long commandId)
	{
		switch ((Commands)commandId)
		{
			case Commands.FileOpen:
				ErrorReporter.Instance.LoadModelFromMenu();
				break;
			case Commands.FileSave:
				ErrorReporter.Instance.SaveModelFromMenu();
				break;
			case Commands.FileClose:
				CloseWindow();
				break;
			case Commands.FileExit:
				foreach (Form form in ErrorReporter.Instance.ModelForms)
				{
					form.Close();
				}
				break;
			case Commands.WindowNewApplicationWindow:
				ErrorReporter.Instance.CreateNewModel(ModelType, null);
				break;
			case Commands.ViewDiagramExplorer:
				ShowPane(m_modelTreeView);
				break;
			case Commands.ViewClassifierExplorer:
				ShowPane(m_reportTreeView);
				break;
			case Commands.HelpSendFeedback:
				using (FeedbackForm form = new FeedbackForm())
				{
					form.ShowDialog(this);
				}
				break;
			case Commands.HelpAbout:
				SequenceDiagramEditor.ApplicationController.Instance.ShowAbout();
				break;
			case Commands.HelpGettingStarted:
				SequenceDiagramEditor.ApplicationController.Instance.ShowSideWindow(this, true);
				break;
			case Commands.HelpHelp:
				ShowHelp();
				break;
			case Commands.HelpContents:
				if (ErrorReporter.Instance.PrimaryHelpHandler != null)
				{
					ErrorReporter.Instance.PrimaryHelpHandler();
				}
				break;
			case Commands.HelpIndex:
				if (ErrorReporter.Instance.SecondaryHelpHandler != null)
				{
					ErrorReporter.Instance.SecondaryHelpHandler();
				}
				break;
		}
	}

	/// <summary>
	/// Makes the window's commands known to the command router: each tool that runs a command (getCommand tells
	/// which) names it by its caption and works in the window's command context, where its tool's shortcut is its key;
	/// the router then runs the tools' clicks and the keys through this window (RouteCommand).
	/// </summary>
	protected void RegisterCommands(CommandRouter.ToolVisitor getCommand)
	{
		CommandRouter router = CommandRouter.GetInstance();

		if (router.GetContext(DefaultCommandContext) == null)
		{
			router.AddContext(DefaultCommandContext, ModelType.Name);
		}

		router.RegisterToolbarsManagerWithHandler(ToolbarsManager, this);
		router.VisitTools(ToolbarsManager, delegate(ToolBase tool, out long commandId)
		{
			if (!getCommand(tool, out commandId))
			{
				return false;
			}

			if (router.GetCommand(commandId) == null)
			{
				router.AddCommand(tool.Key, commandId, tool.CaptionResolved.Replace("&", string.Empty));
				router.BindCommandContext(commandId, DefaultCommandContext);
				if (tool.SharedProps.Shortcut != Shortcut.None)
				{
					router.BindKeyContext(commandId, (Keys)tool.SharedProps.Shortcut, DefaultCommandContext);
				}
			}
			return true;
		});
		router.ReloadSchemes(false);
	}

	/// <summary>Runs a command the router routes here; a tool's state is its tool's (the window sets it).</summary>
	public bool RouteCommand(CommandDefinition command, CommandHandleCode code, object param)
	{
		switch (code)
		{
			case CommandHandleCode.Execute:
				ExecuteCommand(command.CommandId);
				return true;
			case CommandHandleCode.UpdateUI:
				if ((param is ToolState) && ToolbarsManager.Tools.Exists(command.ModuleName))
				{
					((ToolState)param).Enabled = ToolbarsManager.Tools[command.ModuleName].SharedProps.Enabled;
				}
				return true;
		}

		return false;
	}

	/// <summary>The window's keys work while it is the active window (not in a dialog it owns, active or not), but a text box's own.</summary>
	public long GetCommandContextId()
	{
		MessageState key = CommandRouter.CurrentMessage;
		Control target = FromHandle(key.HWND);
		return ((ActiveForm == this) && ((target == null) || (target.TopLevelControl == this)) && !IsTextBoxKey(target, (Keys)(int)key.WParam | ModifierKeys)) ? DefaultCommandContext : 0;
	}

	/// <summary>
	/// Whether a key is a text box's own (Delete, Ctrl+X, Ctrl+C, Ctrl+V, Ctrl+Z, Ctrl+Y, Ctrl+A in a name edited in place), or
	/// a tree's (Delete, Ctrl+X: no command removes a tree's node), not a command's on the diagram's elements.
	/// </summary>
	private static bool IsTextBoxKey(Control target, Keys keyData)
	{
		return ((target is TextBoxBase) && (Array.IndexOf(new Keys[] { Keys.Delete, Keys.Control | Keys.X, Keys.Control | Keys.C, Keys.Control | Keys.V, Keys.Control | Keys.Z, Keys.Control | Keys.Y, Keys.Control | Keys.A }, keyData) >= 0))
			|| ((target is TreeView) && ((keyData == Keys.Delete) || (keyData == (Keys.Control | Keys.X))));
	}

	private void ShowPane(Control control)
	{
		if (DockManager == null)
		{
			return;
		}

		foreach (DockableControlPane pane in DockManager.ControlPanes)
		{
			if (pane.Control == control)
			{
				pane.Closed = false;
			}
		}
	}

	// --------------------------------------------------------------------------
	/// <summary>The layout to save: the window's bounds; a subclass adds its own pieces.</summary>
	protected virtual FormLayout GetFormLayoutData()
	{
		return new FormLayout(this);
	}

	protected virtual void RestoreFormLayoutFromData(FormLayout data)
	{
		if (data != null)
		{
			data.RestoreLayout(this);
		}
	}

	protected string GetDockLayoutData(UltraDockManager dockManager)
	{
		using (MemoryStream stream = new MemoryStream())
		{
			dockManager.SaveAsXML(stream);
			return Encoding.UTF8.GetString(stream.ToArray());
		}
	}

	/// <summary>Restores a dock layout; false when the data is not one.</summary>
	protected bool RestoreDockLayout(UltraDockManager dockManager, string data)
	{
		try
		{
			using (MemoryStream stream = new MemoryStream(Encoding.UTF8.GetBytes(data)))
			{
				dockManager.LoadFromXML(stream);
			}
			return true;
		}
		catch (FormatException)
		{
			return false;
		}
	}

	private string FormLayoutKey
	{
		get
		{
			return "FormLayout" + FormId;
		}
	}

	protected override void OnLoad(EventArgs e)
	{
		base.OnLoad(e);

		if (!ValidateSession())
		{
			return;
		}

		RestoreFormLayoutFromData((FormLayout)ErrorReporter.Instance.TheRegistryDataManager.GetObjectValue(FormLayoutKey));
		CreateDefaultChildLayout();
	}

	protected override void OnFormClosed(FormClosedEventArgs e)
	{
		if (ErrorReporter.Instance.AllowModelManagement)
		{
			ErrorReporter.Instance.TheRegistryDataManager.SetValue(FormLayoutKey, GetFormLayoutData());
		}
		CommandRouter.GetInstance().UnregisterToolbarsManager(ToolbarsManager);

		base.OnFormClosed(e);
	}

	#region ModelEditorFormBase properties ***

	/// <summary>The model the window shows.</summary>
	public DiagramModel ModelObject
	{
		get
		{
			return m_modelObject;
		}
		set
		{
			m_modelObject = value;
		}
	}

	/// <summary>Gives the window its model, numbered among the models opened in this run.</summary>
	protected DiagramModel NumberedDocument
	{
		set
		{
			m_modelObject = value;
			m_documentNumber = ++s_documentCount;
			Text = string.Format("{0} {1}", PathValidator.StringIsBlank(value.Name) ? ModelType.Name : value.Name, m_documentNumber);
			m_modelTreeView.LoadModel(value);
			m_reportTreeView.LoadModel(value);
		}
	}

	public int DocumentNumber
	{
		get
		{
			return m_documentNumber;
		}
	}

	public ModelTreeView ModelTreeView
	{
		get
		{
			return m_modelTreeView;
		}
	}

	public ModelTreeView ReportTreeView
	{
		get
		{
			return m_reportTreeView;
		}
	}

	protected StatusTextManager StatusTextManager
	{
		get
		{
			return m_statusTextManager;
		}
	}

	public ModelNode SelectedNode
	{
		get
		{
			return m_selectedNode;
		}
	}

	protected virtual long DefaultCommandContext
	{
		get
		{
			return 0;
		}
	}

	public abstract UltraTabbedMdiManager TabbedMdiManager { get; }
	protected abstract UltraToolbarsManager ToolbarsManager { get; }
	protected abstract UltraDockManager DockManager { get; }
	protected abstract Type ModelType { get; }
	protected abstract int FormId { get; }
	#endregion
}
