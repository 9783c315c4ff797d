using System;

/// <summary>
/// Event data of a model tree: the node it is about.
/// </summary>
public class TreeNodeEventArgs : EventArgs
{
	private ModelNode m_node;

	public TreeNodeEventArgs(ModelNode node)
	{
		m_node = node;
	}

	public ModelNode Node
	{
		get
		{
			return m_node;
		}
	}
}
