using System;

/// <summary>
/// A model tree node that was selected or renamed.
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
		get {return m_node;}
	}
}
