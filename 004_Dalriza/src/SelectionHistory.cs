using System;
using System.Collections;

/// <summary>
/// The element views selected in a diagram view, in the order they were selected.
/// </summary>
public class SelectionHistory
{
	private ArrayList m_items = new ArrayList();

	public event EventHandler Changed;

	public ArrayList Items
	{
		get {return m_items;}
	}

	public int Count
	{
		get {return m_items.Count;}
	}

	/// <summary>
	/// The element view selected last, or null.
	/// </summary>
	public LayoutElement Primary
	{
		get {return m_items.Count == 0 ? null : (LayoutElement)m_items[m_items.Count - 1];}
	}

	public bool Contains(LayoutElement item)
	{
		return m_items.Contains(item);
	}

	public void Add(LayoutElement item)
	{
		if (item == null || m_items.Contains(item))
			return;
		m_items.Add(item);
		item.IsSelected = true;
		OnChanged();
	}

	public void Remove(LayoutElement item)
	{
		if (m_items.Contains(item))
		{
			m_items.Remove(item);
			item.IsSelected = false;
			OnChanged();
		}
	}

	/// <summary>
	/// Makes the item the only selected one (none for null).
	/// </summary>
	public void Select(LayoutElement item)
	{
		foreach (LayoutElement selected in m_items)
			selected.IsSelected = false;
		m_items.Clear();
		if (item != null)
		{
			m_items.Add(item);
			item.IsSelected = true;
		}
		OnChanged();
	}

	public void Clear()
	{
		Select(null);
	}

	/// <summary>
	/// The model elements of the selected views.
	/// </summary>
	public ArrayList GetElements()
	{
		ArrayList elements = new ArrayList();
		foreach (LayoutElement item in m_items)
		{
			if (item.Element != null && !elements.Contains(item.Element))
				elements.Add(item.Element);
		}
		return elements;
	}

	protected virtual void OnChanged()
	{
		if (Changed != null)
			Changed(this, EventArgs.Empty);
	}
}
