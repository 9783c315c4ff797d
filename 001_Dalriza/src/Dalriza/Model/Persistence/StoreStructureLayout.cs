namespace Dalriza.Model.Persistence
{
	/// <summary>
	/// Describes how a structure's layout is stored.
	/// </summary>
	public enum StoreStructureLayout : byte
	{

		/// <summary>
		/// The layout of the structure is stored as a fixed length blob.  Other than for numeric values or references, string or binary values are not supported.  Additionally, the .NET <see cref="System.Runtime.InteropServices.StructLayoutAttribute" /> must be set to <see cref="System.Runtime.InteropServices.LayoutKind.Sequential" />.
		/// </summary>
		Fixed,

		/// <summary>
		/// The layout of the structure is stored as dynamic data; the structure can include references, strings, and binary data.  The <see cref="System.Runtime.InteropServices.StructLayoutAttribute" /> does not need to be applied to the structure and, in fact, is ignored if it is.
		/// </summary>
		Variable,

		/// <summary>
		/// The layout of the structure is stored as dynamic data with non-described fields set.
		/// </summary>
		VariableNonDescribed,

	}
}
