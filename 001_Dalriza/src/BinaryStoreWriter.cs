/// <summary>
/// Tells which objects the binary store (BinaryStoreFormatter) can save.
/// </summary>
public class BinaryStoreWriter
{
	private BinaryStoreWriter()
	{
	}

	/// <summary>
	/// True when the value's type carries a PersistentType attribute or the store holds a surrogate for it.
	/// </summary>
	public static bool CanWrite(object value)
	{
		if (value == null)
			return false;
		return ObjectStoreHelper.FindStructureAttribute(value) != null || new BinaryStoreFormatter().HasSurrogate(value.GetType());
	}
}
