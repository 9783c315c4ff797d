/// <summary>
/// Marks the library's assembly (ExceptionHandler checks that its callers come from it).
/// </summary>
internal sealed class AssemblyMarker
{
	private AssemblyMarker()
	{
	}
}
