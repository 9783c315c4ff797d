/// <summary>
/// Stands in a store for an object whose type can't describe itself (a framework collection, for instance).
/// </summary>
public interface ISerializationSurrogate
{
	void SetRealObject(object realObject);
	StoreFieldType GetSaveObjectFieldType();
	object GetSaveObjectInstance();
}
