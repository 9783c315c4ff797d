namespace Dalriza.Record 
{
	/// <summary>
	/// Describes how to align text within a field.
	/// </summary>
	public enum FieldAlignment 
	{
		/// <summary>
		/// Makes the field's alignment the same as the row's alignment.
		/// </summary>
		[LabelAttribute2("Default")]
		Default = 0,

		/// <summary>
		/// Aligns a field value to the left.
		/// </summary>
		[LabelAttribute2("Left")]
		Left	= 1,

		/// <summary>
		/// Aligns a field value to the center.
		/// </summary>
		[LabelAttribute2("Center")]
		Center	= 2,

		/// <summary>
		/// Aligns a field value to the right.
		/// </summary>
		[LabelAttribute2("Right")]
		Right	= 3,
	}
}
