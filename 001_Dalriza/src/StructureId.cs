/// <summary>
/// Provides information as to where the information about a surrogate type is to be found.
/// </summary>
public struct StructureId
{
	/// <summary>
	/// identifier of the StoreStructureDescriptor
	/// </summary>
	private long id;

	/// <summary>
	/// Constructs a small struct containing a long integer
	/// </summary>
	public StructureId(long oId)
	{
		id=oId;
	}

	/// <summary>
	/// Compares the given object with this one.
	/// </summary>
	/// <param name="obj"></param>
	/// <returns></returns>
	public override bool Equals(object obj)
	{
		if( obj is StructureId )
		{
			StructureId other = (StructureId)obj;

			return this.Id == other.Id;
		}

		return false;
	}

	/// <summary>
	/// Gets the object's hash code.
	/// </summary>
	/// <returns></returns>
	public override int GetHashCode()
	{
		return id.GetHashCode();
	}


	/// <summary>
	/// Write the instance to the stream
	/// Assume: enough space available
	/// </summary>
	/// <param name="ioBlocks"></param>
	public void Write(IStoreStream ioBlocks)
	{
		ioBlocks.WriteID( Id );
	}

	/// <summary>
	/// Reconstitute an instance from the stream
	/// </summary>
	/// <param name="iBlocks"></param>
	/// <returns></returns>
	public static StructureId Read(IStoreStream iBlocks)
	{
		long id = iBlocks.ReadID();
		return new StructureId(id);
	}

	/// <summary>
	/// Gets and sets the file identifier.
	/// </summary>
	public long Id
	{
		get
		{
			return (id);	
		}
		set
		{
			id = value;
		}
	}

}
