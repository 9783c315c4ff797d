namespace Dalriza.Model.Persistence.Impl
{
	/// <summary>
	/// The type of a serialized record in the store.
	/// </summary>
	public enum StoreRecordType : byte
	{

		/// <summary>
		/// A new instance of an object, that is preceeded by a descriptor of its type.
		/// </summary>
		NewInstanceWithDescriptor,

		/// <summary>
		/// A new instance of an object, with no type information including.
		/// </summary>
		NewInstance,

		/// <summary>
		/// A reference to an existing instance of an object.
		/// </summary>
		Reference,

		/// <summary>
		/// A null value reference.
		/// </summary>
		NullReference,

		/// <summary>
		/// A new array.
		/// </summary>
		NewArray,

		/// <summary>
		/// A new string.
		/// </summary>
		NewString,

	}
}
