using System;
using System.Windows.Forms;

using Infragistics.Win.UltraWinToolbars;

using Dalriza.Common;
using Dalriza.SDB;

namespace SequenceDiagramEditor
{
	public partial class DiagramEditorForm
	{
		// --------------------------------------------------------------------------
		/// <summary>
		/// Runs the window's own commands (new items and models, opening the selected node or a recent file, the
		/// classifier import, the keyboard dialog, find and replace, undo, redo, renaming the node selected in the tree
		/// that has the focus); the active diagram view runs
		/// those it knows (zoom, select all, delete, order), the base the rest.
		/// </summary>
		protected override void ExecuteCommand(long commandId)
		{
			switch ((Commands)commandId)
			{
				case Commands.FileNewItem:
					CreateNodeFromDialog(SelectedFolder, null, true);
					break;
				case Commands.FileNewFolder:
					CreateNodeFromDialog(SelectedFolder, typeof(FolderNode), true);
					break;
				case Commands.FileNewSequenceDiagram:
					CreateNodeFromDialog(SelectedFolder, typeof(ActionItem), true);
					break;
				case Commands.FileNewClassifier:
					CreateNodeFromDialog(SelectedFolder, typeof(ClassDefinition), true);
					break;
				case Commands.FileNewBlankSystem:
					ErrorReporter.Instance.CreateNewModel(ModelType, null);
					break;
				case Commands.FileOpenItem:
					if ((SelectedNode != null) && SelectedNode.CanOpen)
					{
						OpenNodeView(SelectedNode);
					}
					break;
				case Commands.FileRecentSystemsList:
					ListToolItem recentItem = ((ListTool)m_toolbarsManager.Tools["FileRecentSystemsList"]).SelectedItem;
					if (recentItem != null)
					{
						ErrorReporter.Instance.LoadModelFromFile(recentItem.Key, null, null);
					}
					break;
				case Commands.ClassifierToolsImportFromDiagrams:
					ModelObject.ImportClassifiersFromDiagrams();
					ModelObject.FireUpdateEvent(null, ModelUpdateEventType.StructuralChange, 0);
					break;
				case Commands.ToolsCustomizeKeyboard:
					CommandRouter.GetInstance().ShowCustomizeDialog();
					break;
				case Commands.EditFind:
				case Commands.EditReplace:
					SearchReplaceForm searchForm = new SearchReplaceForm();
					searchForm.Initialize(this, ModelObject, (ActiveViewNode != null) ? ActiveViewNode : ModelObject);
					searchForm.Show(this);
					break;
				case Commands.EditUndo:
					if (ModelObject.UndoManager.Undo() != null)
					{
						ModelObject.FireUpdateEvent(null, ModelUpdateEventType.ContentChange, 0);
					}
					break;
				case Commands.EditRedo:
					if (ModelObject.UndoManager.Redo() != null)
					{
						ModelObject.FireUpdateEvent(null, ModelUpdateEventType.ContentChange, 0);
					}
					break;
				case Commands.EditRename:
					ElementView2 renamed = ActiveMdiChild as ElementView2;
					if (!ModelTreeView.RenameSelectedNode() && !ReportTreeView.RenameSelectedNode() && (renamed != null) && !renamed.HandleCommand(Commands.EditRename)
						&& (renamed.DiagramView.DiagramView.Count == 0))
					{
						// nothing selected in the diagram: its node, which the Diagrams tree shows selected, is renamed there
						ModelTreeView.Focus();
						ModelTreeView.RenameSelectedNode();
					}
					break;
				default:
					if (RunFileCommand((Commands)commandId))
					{
						break;
					}

					ElementView2 view = ActiveMdiChild as ElementView2;

					if ((view == null) || !view.HandleCommand((Commands)commandId))
					{
						base.ExecuteCommand(commandId);
					}
					break;
			}
		} // ExecuteCommand

		// --------------------------------------------------------------------------
		/// <summary>
		/// The checked tools follow the diagram window that comes to the front (its documentation tips).
		/// </summary>
		protected override void OnMdiChildActivate(EventArgs e)
		{
			base.OnMdiChildActivate(e);
			ElementView2 view = ActiveMdiChild as ElementView2;

			if ((view != null) && (view.MainDiagram != null) && (m_toolbarsManager != null) && m_toolbarsManager.Tools.Exists("ViewElementDocumentationTips"))
			{
				((StateButtonTool)m_toolbarsManager.Tools["ViewElementDocumentationTips"]).Checked = view.MainDiagram.Diagram.ShowDocumentationTips;
			}
		} // OnMdiChildActivate

		// --------------------------------------------------------------------------
		/// <summary>
		/// The File menu lists the recent files (the application's list, as it is when the menu opens).
		/// </summary>
		private void m_toolbarsManager_BeforeToolDropdown(object sender, BeforeToolDropdownEventArgs e)
		{
			if (e.Tool.Key == "FileMenu")
			{
				ListTool recentList = (ListTool)m_toolbarsManager.Tools["FileRecentSystemsList"];
				MRUItemList recentFiles = ErrorReporter.Instance.FileMRUList;

				recentList.ListToolItems.Clear();
				for (int index = 0; index < recentFiles.Count; index++)
				{
					ListToolItem item = new ListToolItem(recentFiles.GetItem(index).GetValue());
					item.Text = recentFiles.GetItem(index).GetKey();
					recentList.ListToolItems.Add(item);
				}
			}
		} // m_toolbarsManager_BeforeToolDropdown

		// --------------------------------------------------------------------------
		/// <summary>
		/// The window follows its model's changes (Dispose removes the same handler).
		/// </summary>
		protected override void OnLoad(EventArgs e)
		{
			if (ModelObject != null)
			{
				ModelObject.AddUpdateClient(new ElementLinkEventHandler(ModelTreeView_NodeSelected));
			}

			base.OnLoad(e);
		} // OnLoad

		// --------------------------------------------------------------------------
		/// <summary>
		/// Where a new item goes: the folder selected in the model tree (or holding the selected
		/// item); null (the model) when none is.
		/// </summary>
		private ModelNode SelectedFolder
		{
			get
			{
				ModelNode node = SelectedNode;

				while ((node != null) && !node.IsFolder)
				{
					node = node.Parent;
				}

				return node;
			}
		} // SelectedFolder
	} // DiagramEditorForm
} // SequenceDiagramEditor
