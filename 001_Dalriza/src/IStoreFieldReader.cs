/// <summary>
/// Turns a field's value into the data that is stored for it (named by a field's ItemType attribute).
/// </summary>
public interface IStoreFieldReader
{
	void SetRealObject(object value);
	StoreFieldType GetStoreFieldType();
	object GetFieldData(string name, int index, StoreFieldType fieldType);
}
