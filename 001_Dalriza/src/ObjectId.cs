/// <summary>
/// Uniquely identifies an object within the store.
/// </summary>
public struct ObjectId
{
	/// <summary>
	/// Virtual location in the file where  the object is located.
	/// </summary>
	private long id;

	/// <summary>
	/// Empty object identifier.
	/// </summary>
	public static readonly ObjectId Empty;

	/// <summary>
	/// Constructs a struct containing the virtual ID on the hard drive.
	/// </summary>
	public ObjectId(long oId)
	{
		id=oId;
	}

	/// <summary>
	/// Compares this object's id with the nominated object.
	/// </summary>
	/// <param name="obj"></param>
	/// <returns></returns>
	public override bool Equals(object obj)
	{
		if( obj is ObjectId )
		{
			ObjectId other = (ObjectId)obj;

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
		return this.Id.GetHashCode();
	}

	/// <summary>
	/// Write the OID to a storage Plateform as a fixed size
	/// structure.
	/// </summary>
	/// <param name="ioBlocks"></param>
	public void Write(IStoreStream ioBlocks)
	{
		ioBlocks.WriteID( Id );		
	}

	/// <summary>
	/// Read a value OID from the storage Plateform.
	/// </summary>
	/// <param name="iBlocks"></param>
	/// <returns></returns>
	public static ObjectId Read(IStoreStream iBlocks)
	{
		long id = iBlocks.ReadID();
		
		return new ObjectId( id );
	}

	/// <summary>
	/// Virtual location in the file where  the object is located.
	/// </summary>
	public long Id
	{
		get
		{
			return id;
		}
	}

}
