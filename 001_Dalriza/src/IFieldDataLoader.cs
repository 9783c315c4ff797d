using System;

/// <summary>
/// Turns loaded field data back into the field's value (named by a field's ItemType attribute).
/// </summary>
public interface IFieldDataLoader
{
	object LoadFieldData(object data, string name, int index, StoreFieldType fieldType, object existing, Type type, bool inPlace);
}
