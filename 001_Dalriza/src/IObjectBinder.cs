/// <summary>
/// Creates the object that a stored structure id names, or null.
/// </summary>
public interface IObjectBinder
{
	object CreateObject(StructureDescriptorId storeStructureId);
}
