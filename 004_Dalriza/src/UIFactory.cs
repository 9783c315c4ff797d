using System;
using System.Collections;

/// <summary>
/// Makes the view for a model element: maps element types (classes or interfaces they
/// implement) and view keys (names of views that stand for no element) to view types.
/// </summary>
public class UIFactory
{
	private Hashtable m_typeMappings = new Hashtable();
	private Hashtable m_keyMappings = new Hashtable();

	public UIFactory()
	{
	}

	public void RegisterMapping(Type elementType, Type viewType)
	{
		m_typeMappings[elementType] = viewType;
	}

	public void RegisterMapping(string key, Type viewType)
	{
		m_keyMappings[key == null ? string.Empty : key] = viewType;
	}

	/// <summary>
	/// The view type for an element type: the mapping of the type itself, else of its nearest
	/// base class, else of an interface it implements; null when none is mapped.
	/// </summary>
	public Type GetViewType(Type elementType)
	{
		for (Type type = elementType; type != null; type = type.BaseType)
		{
			Type viewType = m_typeMappings[type] as Type;
			if (viewType != null)
				return viewType;
		}
		foreach (Type contract in elementType.GetInterfaces())
		{
			Type viewType = m_typeMappings[contract] as Type;
			if (viewType != null)
				return viewType;
		}
		return null;
	}

	/// <summary>
	/// A new view showing the element, or null when no view is mapped to its type.
	/// </summary>
	public LayoutElement CreateElementUI(Element2 element)
	{
		if (element == null)
			return null;
		Type viewType = GetViewType(element.GetType());
		if (viewType == null)
			return null;
		LayoutElement view = (LayoutElement)Activator.CreateInstance(viewType);
		view.Element = element;
		return view;
	}

	/// <summary>
	/// A new view of the kind the key names, or null.
	/// </summary>
	public LayoutElement CreateElementUI(string key)
	{
		Type viewType = m_keyMappings[key == null ? string.Empty : key] as Type;
		if (viewType == null)
			return null;
		return (LayoutElement)Activator.CreateInstance(viewType);
	}
}
