using System.Collections;
using System.Reflection;

using Dalriza.Common;

public class PropertyReplaceItem : IReplaceable
{
	private object m_object;
	private PropertyInfo m_pi;
	private Stack m_undoValues = new Stack();

	public PropertyReplaceItem(object o, PropertyInfo pi)
	{
		m_object = o;
		m_pi = pi;
	}

	/// <summary>
	/// Gets a value indicating whether this instance can replace.
	/// </summary>
	/// <value>
	/// <c>true</c> if this instance can replace; otherwise, <c>false</c>.
	/// </value>
	public virtual bool CanReplace
	{
		get { return (m_object != null && m_pi != null); }
	}

	/// <summary>
	/// Sets the property to the replaced text, keeping the value it had for undo.
	/// </summary>
	public virtual void Replace(string text)
	{
		m_undoValues.Push(m_pi.GetValue(m_object, null));
		m_pi.SetValue(m_object, text, null);
	}

	public virtual bool CanUndo()
	{
		return m_undoValues.Count > 0;
	}

	/// <summary>
	/// Gives the property back the value it had before the last replace.
	/// </summary>
	public virtual void Undo()
	{
		m_pi.SetValue(m_object, m_undoValues.Pop(), null);
	}
}
