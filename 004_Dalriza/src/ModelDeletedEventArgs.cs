using System;

/// <summary>
/// An element of the model is being deleted.
/// </summary>
public class ModelDeletedEventArgs : EventArgs
{
	private object m_element;

	public ModelDeletedEventArgs(object element)
	{
		m_element = element;
	}

	public object Element
	{
		get {return m_element;}
	}
}
