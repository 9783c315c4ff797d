/// <summary>
/// An object that hands over its field values itself when saved.
/// </summary>
public interface IObjectDataPersister
{
	bool PreSaveObjectData(StoredObject data);
	void PostSaveObjectData(StoredObject data);
}
