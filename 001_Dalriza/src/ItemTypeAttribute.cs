using System;

/// <summary>
/// Names the type (an IStoreFieldReader / IFieldDataLoader) that turns a stored field's value into data and back.
/// </summary>
[AttributeUsage(AttributeTargets.Field | AttributeTargets.Property, AllowMultiple = false)]
public class ItemTypeAttribute : Attribute
{
	private Type itemType;

	public ItemTypeAttribute(Type itemType)
	{
		this.itemType = itemType;
	}

	public Type ItemType
	{
		get { return itemType; }
	}
}
