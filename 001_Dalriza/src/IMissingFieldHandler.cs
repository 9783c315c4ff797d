/// <summary>
/// An object told about stored fields it lacks and about its fields the store lacks.
/// </summary>
public interface IMissingFieldHandler
{
	void SetExtraFieldData(string name, int index, object value);
	bool InitializeMissingField(string name, int index, bool optional);
}
