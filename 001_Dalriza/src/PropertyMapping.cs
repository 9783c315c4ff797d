using System.Reflection;

/// <summary>
/// Maps a table value to a name and, where it comes from an object, to the object's property.
/// </summary>
public class PropertyMapping
{
	private string name;
	private PropertyInfo propertyInfo;

	public PropertyMapping(string name)
	{
		this.name = name;
	}

	public PropertyMapping(PropertyInfo propertyInfo)
	{
		this.name = propertyInfo.Name;
		this.propertyInfo = propertyInfo;
	}

	public string Name
	{
		get { return name; }
	}

	public PropertyInfo PropertyInfo
	{
		get { return propertyInfo; }
	}
}
