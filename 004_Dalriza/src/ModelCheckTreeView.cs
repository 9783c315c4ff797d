using System.Collections;
using System.Windows.Forms;

/// <summary>
/// The model tree with a check box at each node: the diagrams to pick for an export.
/// </summary>
public class ModelCheckTreeView : ModelTreeView
{
	private ModelNode m_root;

	public ModelCheckTreeView() : base(false)
	{
		CheckBoxes = true;
	}

	public new void LoadModel(ModelNode root)
	{
		m_root = root;
		base.LoadModel(root);
		ExpandAll();
	}

	/// <summary>Shows the model again, unchecked.</summary>
	public void RefreshTree()
	{
		base.LoadModel(m_root);
		ExpandAll();
	}

	public void CheckAll()
	{
		SetChecked(Nodes, true);
	}

	public void UncheckAll()
	{
		SetChecked(Nodes, false);
	}

	/// <summary>The diagrams (ActionItem nodes) whose check box is in the given state, in tree order.</summary>
	public ArrayList GetCheckedElements(CheckState state)
	{
		ArrayList elements = new ArrayList();
		CollectChecked(Nodes, state == CheckState.Checked, elements);
		return elements;
	}

	private static void SetChecked(TreeNodeCollection nodes, bool value)
	{
		foreach (TreeNode node in nodes)
		{
			node.Checked = value;
			SetChecked(node.Nodes, value);
		}
	}

	private static void CollectChecked(TreeNodeCollection nodes, bool value, ArrayList elements)
	{
		foreach (TreeNode node in nodes)
		{
			if (node.Checked == value && node.Tag is ActionItem)
				elements.Add(node.Tag);
			CollectChecked(node.Nodes, value, elements);
		}
	}
}
