using System;
using Dalriza.SDB.Diagram;

/// <summary>
/// A link from a diagram element to another model node that was followed (opened, shown).
/// </summary>
public class DiagramLinkEventArgs : EventArgs
{
	private DiagramLinkAction m_action;
	private Guid m_targetId;

	public DiagramLinkEventArgs(DiagramLinkAction action, Guid targetId)
	{
		m_action = action;
		m_targetId = targetId;
	}

	public DiagramLinkAction Action
	{
		get {return m_action;}
	}

	public Guid TargetId
	{
		get {return m_targetId;}
	}
}
