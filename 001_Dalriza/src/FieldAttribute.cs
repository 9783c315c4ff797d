using System;

/// <summary>
/// Marks a field or property that is stored, under the given name and index.
/// </summary>
[AttributeUsage(AttributeTargets.Field | AttributeTargets.Property, AllowMultiple = false)]
public class FieldAttribute : Attribute
{
	private string name;
	private int index;

	public FieldAttribute(string name, int index)
	{
		this.name = name;
		this.index = index;
	}

	/// <summary>
	/// Name under which the value is stored.
	/// </summary>
	public string Name
	{
		get { return name; }
	}

	/// <summary>
	/// Index stored with the name.
	/// </summary>
	public int Index
	{
		get { return index; }
	}
}
