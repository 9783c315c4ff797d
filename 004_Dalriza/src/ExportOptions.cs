/// <summary>
/// Options of a diagram export.
/// </summary>
public class ExportOptions
{
	public ExportOptions()
	{
	}
}
