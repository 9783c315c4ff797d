using System.Collections;

/// <summary>
/// Numbers the structure descriptors written to a store: the same structure gets the same number.
/// </summary>
public class DescriptorIdGenerator
{
	private Hashtable ids = new Hashtable();
	private long nextId = 1;

	/// <summary>
	/// Gets the number of the structure; alreadyExist tells whether it was numbered before.
	/// </summary>
	public StructureId GetId(StructureDescriptorId structure, out bool alreadyExist)
	{
		object id = ids[structure];
		alreadyExist = id != null;
		if (!alreadyExist)
		{
			id = new StructureId(nextId++);
			ids[structure] = id;
		}
		return (StructureId)id;
	}
}
