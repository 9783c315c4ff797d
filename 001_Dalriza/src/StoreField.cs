using System;

/// <summary>
/// Describes one stored field: its name, the index stored with it and its store type.
/// </summary>
public class StoreField : IComparable
{
	private string name;
	private int dataType;
	private StoreFieldType fieldType = StoreFieldType.Null;

	public StoreField()
	{
	}

	public StoreField(string name)
	{
		this.name = name;
	}

	/// <summary>
	/// Takes the store type from the member's type, and the index.
	/// </summary>
	public void SetType(Type type, int index)
	{
		fieldType = StoreFieldType.FromType(type);
		dataType = index;
	}

	/// <summary>
	/// Replaces the store type (a field reader decides it).
	/// </summary>
	public void ChangeType(StoreFieldType type)
	{
		fieldType = type;
	}

	/// <summary>
	/// Writes the name, the index and the store type.
	/// </summary>
	public void Save(IStoreObjectStream output)
	{
		output.Write(name);
		output.WriteCount(dataType);
		fieldType.WriteTo(output);
	}

	/// <summary>
	/// Reads what Save wrote.
	/// </summary>
	public void Load(IStoreObjectStream input)
	{
		name = input.String();
		dataType = input.ReadCount();
		fieldType = StoreFieldType.ReadFrom(input);
	}

	/// <summary>
	/// Fields sort by name.
	/// </summary>
	public int CompareTo(object obj)
	{
		return string.CompareOrdinal(name, ((StoreField)obj).name);
	}

	public string Name
	{
		get { return name; }
	}

	public int DataType
	{
		get { return dataType; }
	}

	public StoreFieldType FieldType
	{
		get { return fieldType; }
	}
}
