/*
 * MDI editor window for a DiagramModel. It opens child views for model nodes, keeps the model and
 * report trees in step with the active view, and persists dock and tree layout. Child views are
 * cached per node through ModelObject.SetViewForNode and GetViewForNode. OpenNodeView therefore
 * reactivates an existing view instead of creating a second one. Diagram link events from hosted
 * views are routed to HandleDiagramLink, which opens the target node or shows its type in the
 * status bar. The tabbed MDI manager's state controls whether window groups are closed and whether
 * the cascade tool is shown.
 */
using System;
using System.Text;
using System.Windows.Forms;

using Infragistics.Win;
using Infragistics.Win.UltraWinToolbars;
using Infragistics.Win.UltraWinEditors;
using Infragistics.Win.UltraWinTabControl;
using Infragistics.Win.UltraWinTree;
using Infragistics.Win.UltraWinTabbedMdi;
using Infragistics.Win.UltraWinDock;
using Infragistics.Shared;

using Dalriza.Common;
using Dalriza.Visio;
using Dalriza.SDB;
using Dalriza.SDB.Diagram;

#pragma warning disable 1591

namespace SequenceDiagramEditor
{
	public partial class DiagramEditorForm : ModelEditorFormBase, IFindTarget
	{
		// --------------------------------------------------------------------------
		protected override long DefaultCommandContext
		{
			get
			{
				return 1;
			}
		}

		// --------------------------------------------------------------------------
		public DiagramEditorForm()
			: base()
		{
			// The parameterless constructor starts with a new, empty model.
			DiagramModel doc = new DiagramModel();

			NumberedDocument = doc;
		} // DiagramEditorForm

		// --------------------------------------------------------------------------
		public DiagramEditorForm(DiagramModel doc)
			: base()
		{
			NumberedDocument = doc;
		} // DiagramEditorForm

		// --------------------------------------------------------------------------
		public static bool TryGetCommand(ToolBase tool, out long commandID)
		{
			// The -1 value is left in place whenever the tool's key does not map to a Commands
			// member.
			commandID = -1;

			// Button, list and state-button tools, and combo box tools, are both resolved the same
			// way, from the tool key. Any other tool type returns false.
			if (tool is ButtonTool || tool is ListTool || tool is StateButtonTool)
			{
				try
				{
					Commands command = (Commands)EnumLookup.ConvertEnum(typeof(Commands), tool.Key);

					commandID = (long)command;
					return true;
				}
				catch (System.Exception )
				{
				}
			}
			else if (tool is ComboBoxTool)
			{
				try
				{
					Commands command = (Commands)EnumLookup.ConvertEnum(typeof(Commands), tool.Key);

					commandID = (long)command;
					return true;
				}
				catch
				{
				}
			}

			return false;
		} // TryGetCommand

		// --------------------------------------------------------------------------
		public ModelNode CreateNodeFromDialog(ModelNode newChildNodeParent, System.Type preferredType, bool select)
		{
			int matchingChildCount = 1;
			// The count passed to the dialog is at least 1. For example, no matching children
			// gives 1, and three give 3.
			matchingChildCount = System.Math.Max(1, ModelObject.GetMatchingChildCount(preferredType));

			ModelNode newChild = null;

			using (NewItemDialog newChildDialog = new NewItemDialog(preferredType,
																	matchingChildCount,
																	ModelObject,
																	newChildNodeParent))
			{
				if (newChildDialog.ShowDialog() == DialogResult.OK)
				{
					ElementDescriptor elementDescriptor = newChildDialog.SelectedItem;

					if (elementDescriptor != null)
					{
						// The new element is named and, if requested, initialized from a template
						// before being attached. Any listener of the structural change event
						// therefore sees it complete.
						newChild = elementDescriptor.CreateElement();
						newChild.Rename(newChildDialog.NameText);

						if (elementDescriptor.DefaultActive && (newChildDialog.CurrentValue != null))
						{
							newChild.InitializeFromTemplate(newChildDialog.CurrentValue, newChildDialog.IsFirstChoiceChecked);
						}

						// When no parent is given, the element is added directly under the model
						// root.
						if (newChildNodeParent != null)
						{
							newChildNodeParent.AddChildNode(newChild);
						}
						else
						{
							((ModelNode)ModelObject).AddChildNode(newChild);
						}

						if (select)
						{
							OpenNodeView(newChild);
						}

						// Both trees are pointed at the new node after the structural change
						// event. Null is returned when the dialog is cancelled or nothing is
						// selected.
						ModelObject.FireUpdateEvent(null, ModelUpdateEventType.StructuralChange, 0);

						ModelTreeView.SetActiveNode(newChild, true);
						ReportTreeView.SetActiveNode(newChild, true);
					}
				}
			}

			return newChild;
		} // CreateNodeFromDialog

		// --------------------------------------------------------------------------
		public void SelectFindObject(ModelNode obj, object findObject)
		{
			// The editor is activated before the node's view is opened, so that view comes up in
			// front.
			Activate();

			Form formToActivate = OpenNodeView(obj);

			// Only views that implement IFindTarget receive the find object. Other views are just
			// opened.
			if (formToActivate is IFindTarget)
			{
				((IFindTarget)formToActivate).SelectFindObject(obj, findObject);
			}
		} // SelectFindObject

		// --------------------------------------------------------------------------
		protected override bool ValidateSession()
		{
			// On failure the form closes itself before reporting false to the base class.
			if (!ErrorReporter.Instance.AllowModelManagement)
			{
				Close();
				return false;
			}

			if (ErrorReporter.Instance.ApplicationType != 1417089588)
			{
				Close();
				return false;
			}

			return true;
		} // ValidateSession

		// --------------------------------------------------------------------------
		protected override void ViewActivationProcessing(ModelNode newActiveForm)
		{
			base.ViewActivationProcessing(newActiveForm);

			// Skipped once the tree is disposed, which can happen while the form is closing.
			if ((ModelTreeView != null) && !ModelTreeView.IsDisposed)
			{
				if (newActiveForm != null)
				{
					// The tree highlights the folder itself, or the parent of any other node. A
					// null result falls back to the model root.
					ModelNode node = ResolveActiveNode(newActiveForm);

					if (node != null)
					{
						ModelTreeView.SetActiveNode(node, true);
					}
					else
					{
						ModelTreeView.SetActiveNode(ModelObject, true);
					}
				}
				else
				{
					ModelTreeView.SetActiveNode(ModelObject, true);
				}
			}
		} // ViewActivationProcessing

		// --------------------------------------------------------------------------
		protected override void CreateDefaultChildLayout()
		{
			if (ModelObject.HasChildren && (ModelObject.ChildNodes.Count > 0))
			{
				ModelNode firstChild = ModelObject.ChildNodes[0];

				OpenNodeView(firstChild);
			}
		} // CreateDefaultChildLayout

		// --------------------------------------------------------------------------
		protected override Form CreateViewContainerForm(object o)
		{
			Form newChildForm = null;

			ModelNode node = o as ModelNode;

			// A Guid is accepted as well as a node and is resolved against the model. An unknown
			// Guid leaves node null and yields no form.
			if (o is System.Guid)
			{
				node = ModelObject.FindNodeByGuid((System.Guid)o);
			}

			if (node != null)
			{
				if (node is ContainerElement)
				{
					newChildForm = new ElementFormView((ContainerElement)node);
				}
				else if (node is ClassDefinition)
				{
					newChildForm = new ModelElementForm((ClassDefinition)node);
				}

				// Only a form created here is recorded as the node's view. Other node types return
				// null and record nothing.
				if (newChildForm != null)
				{
					ModelObject.SetViewForNode(node, newChildForm);
				}
			}

			return newChildForm;
		} // CreateViewContainerForm

		// --------------------------------------------------------------------------
		protected override void RegisterViewContainer(Form newViewForm)
		{
			base.RegisterViewContainer(newViewForm);

			// Views that host diagrams get their link clicks and hovers routed to
			// HandleDiagramLink.
			if (newViewForm is IViewContainerHost)
			{
				((IViewContainerHost)newViewForm).RegisterDiagramLinkActionClientHandler(new ElementEventHandler(HandleDiagramLink));
			}

			// Every diagram change re-evaluates which selection menu items are enabled.
			if (newViewForm is ElementView2)
			{
				((ElementView2)newViewForm).DiagramView.DiagramView.Changed += delegate { EnableSelectionMenuItems(SelectedNode, SelectedNode, SelectedNode); };
			}
		} // RegisterViewContainer

		// --------------------------------------------------------------------------
		protected override void SetVisibleCore(bool value)
		{
			base.SetVisibleCore(value);

			if (value)
			{
				// The side window is not forced here, so it appears only on a first run, and only
				// once.
				ApplicationController.Instance.ShowSideWindow(ActiveMdiChild, false);
			}
		} // SetVisibleCore

		// --------------------------------------------------------------------------
		protected ModelNode ResolveActiveNode(ModelNode node)
		{
			if (node == null)
			{
				return null;
			}

			if (node is FolderNode)
			{
				return node;
			}

			return node.Parent;
		} // ResolveActiveNode

		// --------------------------------------------------------------------------
		protected Form OpenNodeView(ModelNode obj)
		{
			// Action items get their own ElementView2, cached per node. A disposed cached view is
			// replaced by a new one, which is registered and stored.
			if (obj is ActionItem)
			{
				ElementView2 newChildForm = (ElementView2)ModelObject.GetViewForNode((ActionItem)obj);

				if ((newChildForm != null) && !newChildForm.IsDisposed)
				{
					newChildForm.Activate();
				}
				else
				{
					newChildForm = new ElementView2((ActionItem)obj);

					RegisterViewContainer(newChildForm);
					newChildForm.Show();
					ModelObject.SetViewForNode((ActionItem)obj, newChildForm);
				}

				return newChildForm;
			}

			// Class definitions open in their own view. Any other node opens the view of its
			// parent.
			if (obj is ClassDefinition)
			{
				return base.ActivateChild(obj);
			}

			return base.ActivateChild(obj.Parent);
		} // OpenNodeView

		// --------------------------------------------------------------------------
		protected void HandleDiagramLink(object sender, DiagramLinkEventArgs e)
		{
			// A click clears the status text, then opens the target node. If the node is missing
			// or cannot be opened, a message box shows the target id instead.
			if (e.Action == DiagramLinkAction.Click)
			{
				if (StatusTextManager != null)
				{
					StatusTextManager.Clear();
				}

				ModelNode node = ((ModelNode)ModelObject).FindNodeById(e.TargetId);

				if (node != null)
				{
					if (node.CanOpen)
					{
						OpenNodeView(node);
					}
					else
					{
						DrawingHelpers.Show("Action " + e.TargetId, "AlsaTec", MessageBoxButtons.OK, MessageBoxIcon.Hand);
					}
				}
				else
				{
					DrawingHelpers.Show("Action " + e.TargetId, "AlsaTec", MessageBoxButtons.OK, MessageBoxIcon.Hand);
				}
			}
			else if (e.Action == DiagramLinkAction.Enter)
			{
				ModelNode node = ((ModelNode)ModelObject).FindNodeById(e.TargetId);
				if ((node != null) && node.CanOpen)
				{
					if (StatusTextManager != null)
					{
						StatusTextManager.SetText(StringDecoder.DecodeString("\u0016341z.5`z") + node.ObjectType);
					}
				}
			}
			else
			{
				// Any other link action clears the status text.
				if (StatusTextManager != null)
				{
					StatusTextManager.Clear();
				}
			}
		} // HandleDiagramLink

		// --------------------------------------------------------------------------
		protected override FormLayout GetFormLayoutData()
		{
			// Starts from the base layout, or an empty one, and adds the dock layout and both
			// trees' expansion state under separate keys.
			FormLayout data = base.GetFormLayoutData();

			if (data == null)
			{
				data = new FormLayout();
			}

			data.SetProperty(StringDecoder.DecodeString("\u001E591\u0016;#5/.\u001E;.;"), GetDockLayoutData(m_dockManager));
			data.SetProperty(StringDecoder.DecodeString("\u001E3;=(;7\u001F\"*65(?(\u001F\"*;4)354\t.;.?"), ModelTreeView.SaveNodeExpansionState());
			data.SetProperty(StringDecoder.DecodeString("\u00196;))3<3?(\u001F\"*65(?(\u001F\"*;4)354\t.;.?"), ReportTreeView.SaveNodeExpansionState());

			return data;
		} // GetFormLayoutData

		// --------------------------------------------------------------------------
		protected override void RestoreFormLayoutFromData(FormLayout data)
		{
			base.RestoreFormLayoutFromData(data);

			if (data != null)
			{
				if (data.HasProperty(StringDecoder.DecodeString("\u001E591\u0016;#5/.\u001E;.;")))
				{
					// A dock layout that fails to restore is removed from the data so it is not
					// applied again.
					if (!RestoreDockLayout(m_dockManager, data.GetString(StringDecoder.DecodeString("\u001E591\u0016;#5/.\u001E;.;"))))
					{
						data.RemoveProperty(StringDecoder.DecodeString("\u001E591\u0016;#5/.\u001E;.;"), false);
					}
				}

				// Each tree's expansion state is restored only if it was saved.
				if (data.HasProperty(StringDecoder.DecodeString("\u001E3;=(;7\u001F\"*65(?(\u001F\"*;4)354\t.;.?")))
				{
					ModelTreeView.RestoreNodeExpansionState(data.GetProperty(StringDecoder.DecodeString("\u001E3;=(;7\u001F\"*65(?(\u001F\"*;4)354\t.;.?")));
				}
				if (data.HasProperty(StringDecoder.DecodeString("\u00196;))3<3?(\u001F\"*65(?(\u001F\"*;4)354\t.;.?")))
				{
					ReportTreeView.RestoreNodeExpansionState(data.GetProperty(StringDecoder.DecodeString("\u00196;))3<3?(\u001F\"*65(?(\u001F\"*;4)354\t.;.?")));
				}
			}
		} // RestoreFormLayoutFromData

		// --------------------------------------------------------------------------
		protected override void Dispose(bool disposing)
		{
			if (disposing)
			{
				if (ModelObject != null)
				{
					// The subscriptions are removed before the references are cleared, so the
					// model and the tab manager keep no callbacks into this disposed form.
					ModelObject.RemoveUpdateClient(new ElementLinkEventHandler(ModelTreeView_NodeSelected));
				}
				ModelObject = null;

				if (m_manager != null)
				{
					// A newly built delegate still removes the handler, because delegates compare
					// equal by target and method.
					m_manager.ActiveTabChanged -= new EventHandler(OnActiveTabChanged);
				}
				m_manager = null;

				if (m_VBAApplication != null)
				{
					m_VBAApplication.Dispose();
				}
			}

			base.Dispose(disposing);
		} // Dispose

		// --------------------------------------------------------------------------
		protected override void ShowHelp()
		{
			ErrorReporter.Instance.GetHelp(StringDecoder.DecodeString("\u001E3;=(;7\u000C3?-"));
		} // ShowHelp

		// --------------------------------------------------------------------------
		protected void ProcessPendingClose()
		{
			// Only when MDI tabs are in use is the window group closed.
			if (m_manager.HasMdiTabs)
			{
				CloseWindowGroup();
			}
		} // ProcessPendingClose
		#region DiagramEditorForm properties ***

		public override UltraTabbedMdiManager TabbedMdiManager
		{
			get
			{
				return m_tabManager;
			}
		} // TabbedMdiManager

		protected override int FormId
		{
			get
			{
				return 0;
			}
		} // FormId

		protected override System.Type ModelType
		{
			get
			{
				return typeof(DiagramModel);
			}
		} // ModelType

		protected override UltraToolbarsManager ToolbarsManager
		{
			get
			{
				return m_toolbarsManager;
			}
		} // ToolbarsManager

		protected override UltraDockManager DockManager
		{
			get
			{
				return m_dockManager;
			}
		} // DockManager
		#endregion
		#region DiagramEditorForm event handlers ***

		private void ReportTreeView_NodeSelected(object sender, TreeNodeEventArgs e)
		{
			EnableSelectionMenuItems(e.Node, e.Node, e.Node);
		} // ReportTreeView_NodeSelected

		private void ReportTreeView_NodeDoubleClick(object sender, ElementEventArgs e)
		{
			OpenNodeView(e.Element);
		} // ReportTreeView_NodeDoubleClick

		private void ReportTreeView_KeyDown(object sender, KeyEventArgs e)
		{
			if (e.KeyCode == Keys.Escape)
			{
				CloseWindow();
			}
		} // ReportTreeView_KeyDown

		private void ModelTreeView_KeyDown(object sender, KeyEventArgs e)
		{
			if (e.KeyCode == Keys.Escape)
			{
				CloseWindow();
			}
		} // ModelTreeView_KeyDown

		private void ModelTreeView_NodeSelected(object sender, TreeNodeEventArgs e)
		{
			ModelNode node = (e.Node != null) ? e.Node : SelectedNode;
			EnableSelectionMenuItems(node, node, node);
		} // ModelTreeView_NodeSelected

		private void ModelTreeView_NodeDoubleClick(object sender, ElementEventArgs e)
		{
			OpenNodeView(e.Element);
		} // ModelTreeView_NodeDoubleClick

		private void OnActiveTabChanged(object sender, EventArgs e)
		{
			// In tabbed mode, a tab change closes the current window group and runs the
			// close-window handler. The cascade tool's visibility is refreshed in either case.
			if (m_manager.HasMdiTabs)
			{
				CloseWindowGroup();
				OnCloseWindow(null, EventArgs.Empty);
			}

			UpdateMdiState();
		} // OnActiveTabChanged

		#endregion
			
		#region DiagramEditorForm Methods ***

		private void UpdateMdiState()
		{
			// The cascade tool is hidden while MDI tabs are active and shown otherwise. If the
			// toolbar has no such tool, nothing changes.
			if ((m_toolbarsManager != null) && m_toolbarsManager.Tools.Exists("CascadeWindows"))
			{
				m_toolbarsManager.Tools["CascadeWindows"].SharedProps.Visible = !m_manager.HasMdiTabs;
			}
		} // UpdateMdiState

		#endregion
	} // DiagramEditorForm
} // SequenceDiagramEditor
