/// <summary>
/// One read or write of a table value: the mapping and the value.
/// </summary>
public class ValueAccess
{
	private PropertyMapping mapping;
	private object value;

	public ValueAccess(PropertyMapping mapping, object value)
	{
		this.mapping = mapping;
		this.value = value;
	}

	public PropertyMapping Mapping
	{
		get { return mapping; }
	}

	public object Value
	{
		get { return value; }
		set { this.value = value; }
	}
}
