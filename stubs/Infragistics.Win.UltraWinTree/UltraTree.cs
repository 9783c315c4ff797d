// Stands in for the control suite's tree control (Infragistics.Win.UltraWinTree): a Windows Forms tree view with
// keyed nodes, the active node, its override settings and activation event, and elements for its visible nodes (so a
// point can be hit-tested to a node's element).
using System;
using System.Collections;
using System.Windows.Forms;

namespace Infragistics.Win.UltraWinTree
{
	public enum SortType
	{
		Default,
		None,
		Ascending,
		Descending,
	}

	public enum SelectType
	{
		Default,
		None,
		Single,
		SingleAutoDrag,
		Extended,
		ExtendedAutoDrag,
	}

	public partial class NodeEventArgs : EventArgs
	{
		public NodeEventArgs(UltraTreeNode treeNode)
		{
			TreeNode = treeNode;
		}

		public UltraTreeNode TreeNode { get; private set; }
	}

	public delegate void AfterNodeChangedEventHandler(object sender, NodeEventArgs e);

	/// <summary>The settings that apply to all the nodes of a tree.</summary>
	public partial class TreeOverride
	{
		private Infragistics.Win.Appearance activeNodeAppearance = new Infragistics.Win.Appearance();

		public Infragistics.Win.Appearance ActiveNodeAppearance
		{
			get { return activeNodeAppearance; }
		}

		public SortType Sort { get; set; }

		public SelectType SelectionType { get; set; }
	}

	/// <summary>The nodes under a tree or a node, found by key.</summary>
	public partial class UltraTreeNodesCollection : IEnumerable
	{
		private readonly TreeNodeCollection nodes;

		internal UltraTreeNodesCollection(TreeNodeCollection nodes)
		{
			this.nodes = nodes;
		}

		public int Count
		{
			get { return nodes.Count; }
		}

		public UltraTreeNode this[int index]
		{
			get { return (UltraTreeNode)nodes[index]; }
		}

		public UltraTreeNode Add(string key, string text)
		{
			return Add(new UltraTreeNode(key, text));
		}

		public UltraTreeNode Add(UltraTreeNode node)
		{
			nodes.Add(node);
			return node;
		}

		public UltraTreeNode Insert(int index, string key, string text)
		{
			UltraTreeNode node = new UltraTreeNode(key, text);
			nodes.Insert(index, node);
			return node;
		}

		public void Remove(UltraTreeNode node)
		{
			nodes.Remove(node);
		}

		public void Clear()
		{
			nodes.Clear();
		}

		public IEnumerator GetEnumerator()
		{
			return nodes.GetEnumerator();
		}
	}

	public partial class UltraTreeNode : TreeNode
	{
		public UltraTreeNode()
		{
		}

		public UltraTreeNode(string key, string text) : base(text)
		{
			Name = key;
		}

		public string Key
		{
			get { return Name; }
			set { Name = value; }
		}

		public new UltraTreeNodesCollection Nodes
		{
			get { return new UltraTreeNodesCollection(base.Nodes); }
		}

		public bool Expanded
		{
			get { return IsExpanded; }
			set
			{
				if (value)
					Expand();
				else
					Collapse();
			}
		}

		public bool Selected
		{
			get { return TreeView != null && TreeView.SelectedNode == this; }
			set
			{
				if (TreeView != null)
					TreeView.SelectedNode = value ? this : null;
			}
		}

		public void BringIntoView()
		{
			EnsureVisible();
		}
	}

	/// <summary>The element of a node.</summary>
	public partial class TreeNodeUIElement : UIElement
	{
		public TreeNodeUIElement(UIElement parent, UltraTreeNode node) : base(parent)
		{
			Node = node;
		}

		public UltraTreeNode Node { get; private set; }
	}

	/// <summary>The element of a node's text.</summary>
	public partial class NodeTextUIElement : UIElement
	{
		public NodeTextUIElement(UIElement parent) : base(parent)
		{
		}
	}

	public partial class NodeClientAreaUIElement : UIElement
	{
		public NodeClientAreaUIElement(UIElement parent) : base(parent)
		{
		}
	}

	public partial class NodeConnectorUIElement : UIElement
	{
		public NodeConnectorUIElement(UIElement parent) : base(parent)
		{
		}
	}

	public partial class PreNodeAreaUIElement : UIElement
	{
		public PreNodeAreaUIElement(UIElement parent) : base(parent)
		{
		}
	}

	public partial class NodeSelectableAreaUIElement : UIElement
	{
		public NodeSelectableAreaUIElement(UIElement parent) : base(parent)
		{
		}
	}

	public partial class NodeCheckBoxUIElement : UIElement
	{
		public NodeCheckBoxUIElement(UIElement parent) : base(parent)
		{
		}
	}

	public partial class NodeOptionButtonUIElement : UIElement
	{
		public NodeOptionButtonUIElement(UIElement parent) : base(parent)
		{
		}
	}

	public partial class UltraTree : TreeView
	{
		/// <summary>The root element: one element per visible node, with the node's text element inside.</summary>
		private sealed class TreeUIElement : ControlUIElementBase
		{
			private readonly UltraTree tree;

			public TreeUIElement(UltraTree tree) : base(tree)
			{
				this.tree = tree;
			}

			protected override void PositionChildElements()
			{
				ChildElements.Clear();
				for (TreeNode node = tree.TopNode; node != null && node.Bounds.Top < tree.ClientSize.Height; node = node.NextVisibleNode)
				{
					UltraTreeNode treeNode = node as UltraTreeNode;
					if (treeNode == null)
						continue;
					TreeNodeUIElement nodeElement = new TreeNodeUIElement(this, treeNode);
					nodeElement.Rect = new System.Drawing.Rectangle(0, node.Bounds.Top, tree.ClientSize.Width, node.Bounds.Height);
					NodeTextUIElement text = new NodeTextUIElement(nodeElement);
					text.Rect = node.Bounds;
					nodeElement.ChildElements.Add(text);
					ChildElements.Add(nodeElement);
				}
			}
		}

		private readonly TreeOverride treeOverride = new TreeOverride();
		private TreeUIElement element;

		public UltraTree()
		{
		}

		public TreeOverride Override
		{
			get { return treeOverride; }
		}

		public new UltraTreeNodesCollection Nodes
		{
			get { return new UltraTreeNodesCollection(base.Nodes); }
		}

		/// <summary>The node that is active (selected).</summary>
		public UltraTreeNode ActiveNode
		{
			get { return SelectedNode as UltraTreeNode; }
			set { SelectedNode = value; }
		}

		/// <summary>The root element, its node elements placed where the nodes show now.</summary>
		public UIElement UIElement
		{
			get
			{
				if (element == null)
					element = new TreeUIElement(this);
				element.Rect = ClientRectangle;
				element.DirtyChildElements(false);
				element.VerifyChildElements(true);
				return element;
			}
		}

		public event AfterNodeChangedEventHandler AfterActivate;

		/// <summary>Gets the node of the key (anywhere in the tree), or null.</summary>
		public UltraTreeNode GetNodeByKey(string key)
		{
			TreeNode[] found = base.Nodes.Find(key, true);
			return found.Length > 0 ? found[0] as UltraTreeNode : null;
		}

		/// <summary>Sorts the nodes again when the tree sorts.</summary>
		public void RefreshSort()
		{
			if (treeOverride.Sort == SortType.Ascending)
				Sort();
		}

		protected override void OnAfterSelect(TreeViewEventArgs e)
		{
			base.OnAfterSelect(e);
			if (AfterActivate != null)
				AfterActivate(this, new NodeEventArgs(e.Node as UltraTreeNode));
		}
	}
}
