using System;

/// <summary>
/// Identifies a structure descriptor by the guid and version of the surrogate type.
/// </summary>
public struct StructureDescriptorId
{
	/// <summary>
	/// Unique identifier of the surrogate type's guid.
	/// </summary>
	private System.Guid guid;

	/// <summary>
	/// Revision number of the surrogate type.  The guid plus the version number uniquely identifies the data layout that was used by the type when the file was serialized.
	/// </summary>
	private int version;

	/// <summary>
	/// Creates a new version descriptor
	/// </summary>
	/// <param name="oId"></param>
	/// <param name="oVersion"></param>
	public StructureDescriptorId(System.Guid oId, int oVersion)
	{
		guid = oId;
		version = oVersion;
	}

	/// <summary>
	/// Compares the given object with this one.
	/// </summary>
	/// <param name="obj"></param>
	/// <returns></returns>
	public override bool Equals(object obj)
	{
		if (obj is StructureDescriptorId)
		{
			StructureDescriptorId id = (StructureDescriptorId)obj;

			return this.Id.Equals(id.Id) && this.Version == id.Version;
		}

		return false;
	}

	/// <summary>
	/// Get the object's hash code.
	/// </summary>
	/// <returns></returns>
	public override int GetHashCode()
	{
		return this.Id.GetHashCode();
	}

	/// <summary>
	/// Write the instance to the stream
	/// Assume: enough space available
	/// </summary>
	/// <param name="ioBlocks"></param>
	public void Write(IStoreStream ioBlocks)
	{
		ioBlocks.Write(this.Id);
		ioBlocks.WriteCount(this.Version);
	}

	/// <summary>
	/// Reconstitute an instance from the stream
	/// </summary>
	/// <param name="iBlocks"></param>
	/// <returns></returns>
	public static StructureDescriptorId Read(IStoreStream iBlocks)
	{
		System.Guid oId = iBlocks.Guid();
		int nVersion = iBlocks.ReadCount();

		return new StructureDescriptorId(oId, nVersion);
	}

	/// <summary>
	/// Unique identifier of the surrogate type
	/// </summary>
	public System.Guid Id
	{
		get
		{
			return guid;
		}
	}

	/// <summary>
	/// Revision number of the surrogate type.
	/// </summary>
	public int Version
	{
		get
		{
			return version;
		}
	}
}
