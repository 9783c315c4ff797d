using System;
using System.Reflection;

/// <summary>
/// Ties a stored field to the field or property of a type that holds its value.
/// </summary>
public class FieldDescriptor
{
	private StoreField storeField;
	private MemberInfo member;
	private Type routedType;
	private bool optional;

	public FieldDescriptor(StoreField storeField, MemberInfo member, Type routedType, bool optional, int index)
	{
		this.storeField = storeField;
		this.member = member;
		this.routedType = routedType;
		this.optional = optional;
	}

	/// <summary>
	/// Gets the value to store for the member (through the ItemType reader, if any).
	/// </summary>
	public object GetObjectData(object owner)
	{
		object value = member is FieldInfo ? ((FieldInfo)member).GetValue(owner) : ((PropertyInfo)member).GetValue(owner, null);
		if (routedType != null && typeof(IStoreFieldReader).IsAssignableFrom(routedType))
		{
			IStoreFieldReader reader = (IStoreFieldReader)Activator.CreateInstance(routedType, true);
			reader.SetRealObject(value);
			return reader.GetFieldData(storeField.Name, storeField.DataType, storeField.FieldType);
		}
		return value;
	}

	/// <summary>
	/// Loads the stored field's value from the stream and sets the member to it (through the ItemType loader, if any).
	/// </summary>
	public void SetObjectData(object owner, StoreField stored, IStoreObjectStream input)
	{
		Type memberType = member is FieldInfo ? ((FieldInfo)member).FieldType : ((PropertyInfo)member).PropertyType;
		object value = ObjectStoreHelper.LoadFieldValue(stored, input, null);
		if (routedType != null && typeof(IFieldDataLoader).IsAssignableFrom(routedType))
		{
			object existing = member is FieldInfo ? ((FieldInfo)member).GetValue(owner) : ((PropertyInfo)member).GetValue(owner, null);
			IFieldDataLoader loader = (IFieldDataLoader)Activator.CreateInstance(routedType, true);
			value = loader.LoadFieldData(value, stored.Name, stored.DataType, stored.FieldType, existing, memberType, false);
		}
		if (value != null && memberType.IsEnum && !memberType.IsInstanceOfType(value))
			value = Enum.ToObject(memberType, value);
		if (member is FieldInfo)
			((FieldInfo)member).SetValue(owner, value);
		else
			((PropertyInfo)member).SetValue(owner, value, null);
	}

	/// <summary>
	/// The stored field.
	/// </summary>
	public StoreField Field
	{
		get { return storeField; }
	}

	/// <summary>
	/// Whether a store may lack the field.
	/// </summary>
	public bool IsOptional
	{
		get { return optional; }
	}
}
