using System.Collections;

/// <summary>
/// Base of the data tables: holds the property mappings and routes every read and write of a value through
/// OnGetValue / OnSetValue.
/// </summary>
public class Schema
{
	private PropertyMappingCollection mappings = new PropertyMappingCollection();

	public Schema()
	{
	}

	/// <summary>
	/// The property mappings of the table.
	/// </summary>
	public PropertyMappingCollection Mappings
	{
		get { return mappings; }
	}

	/// <summary>
	/// Reads the value of the named property.
	/// </summary>
	public object GetValue(string name)
	{
		ValueAccess access = new ValueAccess(GetMapping(name), null);
		OnGetValue(access);
		return access.Value;
	}

	/// <summary>
	/// Sets the value of the named property.
	/// </summary>
	public void SetValue(string name, object value)
	{
		OnSetValue(new ValueAccess(GetMapping(name), value));
	}

	/// <summary>
	/// Called whenever a value is read.
	/// </summary>
	protected virtual void OnGetValue(ValueAccess access)
	{
	}

	/// <summary>
	/// Called whenever a value is set.
	/// </summary>
	protected virtual void OnSetValue(ValueAccess access)
	{
	}

	private PropertyMapping GetMapping(string name)
	{
		PropertyMapping mapping = mappings.Find(name);
		return mapping != null ? mapping : new PropertyMapping(name);
	}
}

/// <summary>
/// The property mappings of a table, found by name.
/// </summary>
public class PropertyMappingCollection : IEnumerable
{
	private ArrayList list = new ArrayList();

	public void Add(PropertyMapping mapping)
	{
		list.Add(mapping);
	}

	public void Clear()
	{
		list.Clear();
	}

	/// <summary>
	/// Gets the mapping of the given name, or null.
	/// </summary>
	public PropertyMapping Find(string name)
	{
		foreach (PropertyMapping mapping in list)
			if (mapping.Name == name)
				return mapping;
		return null;
	}

	public IEnumerator GetEnumerator()
	{
		return list.GetEnumerator();
	}
}
