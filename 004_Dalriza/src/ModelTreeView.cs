using System;
using System.Collections;
using System.Windows.Forms;

/// <summary>
/// A tree of a model's nodes: the model tree (folders and diagrams) or the classifier tree. It
/// tells when a node is selected or opened (double click).
/// </summary>
public class ModelTreeView : TreeView
{
	private bool m_showClassifiers;
	private ModelNode m_root;
	private DiagramModel m_model;
	private Hashtable m_treeNodes = new Hashtable();
	private bool m_restoring;

	public event EventHandler<TreeNodeEventArgs> NodeSelected;
	public event ElementLinkEventHandler NodeDoubleClick;

	/// <param name="showClassifiers">The classifier tree: folders and classifiers only.</param>
	public ModelTreeView(bool showClassifiers)
	{
		m_showClassifiers = showClassifiers;
		HideSelection = false;
	}

	/// <summary>Shows the nodes of the model under its root, and follows the model's changes.</summary>
	public void LoadModel(ModelNode root)
	{
		SetModel(root as DiagramModel);
		m_root = root;
		FillTree();
	}

	private void SetModel(DiagramModel model)
	{
		if (m_model != null)
		{
			m_model.RemoveUpdateClient(new ElementLinkEventHandler(OnModelUpdate));
		}

		m_model = model;

		if (m_model != null)
		{
			m_model.AddUpdateClient(new ElementLinkEventHandler(OnModelUpdate));
		}
	}

	private void FillTree()
	{
		BeginUpdate();
		try
		{
			Nodes.Clear();
			m_treeNodes.Clear();
			if (m_root != null)
			{
				Nodes.Add(CreateTreeNode(m_root));
				Nodes[0].Expand();
			}
		}
		finally
		{
			EndUpdate();
		}
	}

	/// <summary>The model changed: the tree shows it again, as expanded and selected as it was (a selection put back,
	/// not a node the user selected: the window keeps its selected node).</summary>
	private void OnModelUpdate(object sender, ElementEventArgs e)
	{
		object expansion = SaveNodeExpansionState();
		ModelNode selected = (SelectedNode != null) ? (ModelNode)SelectedNode.Tag : null;

		FillTree();
		RestoreNodeExpansionState(expansion);
		m_restoring = true;
		SetActiveNode(selected, false);
		m_restoring = false;
	}

	protected override void Dispose(bool disposing)
	{
		if (disposing)
		{
			SetModel(null);
		}

		base.Dispose(disposing);
	}

	private TreeNode CreateTreeNode(ModelNode node)
	{
		TreeNode treeNode = new TreeNode(node.Name);
		treeNode.Tag = node;
		m_treeNodes[node] = treeNode;

		foreach (ModelNode child in node.ChildNodes)
		{
			if (child.IsFolder || ((child is IClassifier) == m_showClassifiers))
			{
				treeNode.Nodes.Add(CreateTreeNode(child));
			}
		}

		return treeNode;
	}

	/// <summary>Selects the node's item, showing it (expanding its parents when expand).</summary>
	public void SetActiveNode(ModelNode node, bool expand)
	{
		TreeNode treeNode = (node != null) ? (TreeNode)m_treeNodes[node] : null;

		if (treeNode != null)
		{
			if (expand)
			{
				treeNode.EnsureVisible();
			}
			SelectedNode = treeNode;
		}
	}

	/// <summary>The ids of the expanded nodes.</summary>
	public object SaveNodeExpansionState()
	{
		ArrayList expanded = new ArrayList();

		foreach (DictionaryEntry entry in m_treeNodes)
		{
			if (((TreeNode)entry.Value).IsExpanded)
			{
				expanded.Add(((ModelNode)entry.Key).Id.ToString());
			}
		}

		return expanded;
	}

	/// <summary>Expands the nodes that SaveNodeExpansionState found expanded.</summary>
	public void RestoreNodeExpansionState(object state)
	{
		ArrayList expanded = state as ArrayList;

		if (expanded == null)
		{
			return;
		}

		foreach (DictionaryEntry entry in m_treeNodes)
		{
			if (expanded.Contains(((ModelNode)entry.Key).Id.ToString()))
			{
				((TreeNode)entry.Value).Expand();
			}
		}
	}

	protected override void OnAfterSelect(TreeViewEventArgs e)
	{
		base.OnAfterSelect(e);

		if ((NodeSelected != null) && (e.Node != null) && !m_restoring)
		{
			NodeSelected(this, new TreeNodeEventArgs((ModelNode)e.Node.Tag));
		}
	}

	/// <summary>Edits the name of the selected node (not the root) in place while the tree has the focus.</summary>
	public bool RenameSelectedNode()
	{
		if (!ContainsFocus || (SelectedNode == null) || (SelectedNode.Parent == null))
		{
			return false;
		}

		LabelEdit = true;
		SelectedNode.BeginEdit();
		return true;
	}

	/// <summary>The name typed in place renames the node, and its window's caption follows.</summary>
	protected override void OnAfterLabelEdit(NodeLabelEditEventArgs e)
	{
		base.OnAfterLabelEdit(e);
		LabelEdit = false;

		if ((e.Label != null) && (e.Label.Trim().Length > 0))
		{
			ModelNode node = (ModelNode)e.Node.Tag;
			node.Rename(e.Label.Trim());
			Form view = m_model.GetViewForNode(node);
			if (view is ElementView2)
			{
				view.Text = node.Name;
			}
			m_model.FireUpdateEvent(node, Dalriza.SDB.ModelUpdateEventType.ContentChange, 0);
		}
		else
		{
			e.CancelEdit = true;
		}
	}

	protected override void OnNodeMouseDoubleClick(TreeNodeMouseClickEventArgs e)
	{
		base.OnNodeMouseDoubleClick(e);

		if (NodeDoubleClick != null)
		{
			NodeDoubleClick(this, new ElementEventArgs((ModelNode)e.Node.Tag));
		}
	}
}
