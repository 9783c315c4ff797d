/// <summary>
/// A stored field together with its value.
/// </summary>
public class FieldData
{
	private StoreField storeField;
	private object value;

	/// <summary>
	/// A value for a described field (fixedField: the field belongs to a fixed layout).
	/// </summary>
	public FieldData(StoreField storeField, object value, bool fixedField)
	{
		this.storeField = storeField;
		this.value = value;
	}

	/// <summary>
	/// A value for a field known only by name and index: its store type comes from the value.
	/// </summary>
	public FieldData(string name, int index, object value)
	{
		storeField = new StoreField(name);
		storeField.SetType(value == null ? typeof(object) : value.GetType(), index);
		this.value = value;
	}

	/// <summary>
	/// Writes the field (unless the layout is fixed, where the descriptor holds it), its type code and the value.
	/// </summary>
	public void SaveFieldData(IStoreObjectStream output, bool fixedLayout)
	{
		if (!fixedLayout)
			storeField.Save(output);
		StoreFieldType type = storeField.FieldType;
		output.Write(type.Code);
		if (type.IsFixedSize)
			type.WriteObject(value, output);
		else if (type.IsUnknown)
			type.WriteBinary(value, output);
		else
			output.SaveObject(value);
	}

	public StoreField Field
	{
		get { return storeField; }
	}

	public string Name
	{
		get { return storeField.Name; }
	}

	public int DataType
	{
		get { return storeField.DataType; }
	}

	public StoreFieldType FieldType
	{
		get { return storeField.FieldType; }
	}

	public object Value
	{
		get { return value; }
		set { this.value = value; }
	}
}
