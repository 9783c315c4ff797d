using System.Reflection;

using Dalriza.Common;

public class PropertyReplaceItem : IReplaceable
{
	private object m_object;
	private PropertyInfo m_pi;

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
}
