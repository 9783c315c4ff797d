using System.Text;

/// <summary>
/// Helpers for writing binary data into rich text.
/// </summary>
public class UtilityClass
{
	private UtilityClass()
	{
	}

	/// <summary>
	/// Appends a byte as two lower-case hexadecimal digits, as rich text picture data holds it.
	/// </summary>
	public static void AppendByte(byte value, StringBuilder builder)
	{
		builder.Append(value.ToString("x2"));
	}
}
