/// <summary>
/// An object that takes its loaded field values itself.
/// </summary>
public interface IObjectDataBinder
{
	bool PerformAutomaticBinding(StructureDescriptorId structureId, string fieldName, int index);
	void SetObjectData(StructureDescriptorId structureId, string fieldName, int index, object value, bool inPlace);
}
