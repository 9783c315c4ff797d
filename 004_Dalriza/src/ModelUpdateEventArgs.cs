using System;
using Dalriza.SDB;

/// <summary>
/// The kind of change a diagram's Updated event reports.
/// </summary>
public class ModelUpdateEventArgs : EventArgs
{
	private ModelUpdateEventType m_type;

	public ModelUpdateEventArgs(ModelUpdateEventType type)
	{
		m_type = type;
	}

	public ModelUpdateEventType UpdateType
	{
		get {return m_type;}
	}
}
