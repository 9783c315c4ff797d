/// <summary>
/// An export option that is on, off, left to the default, or not given (Unknown: the page
/// settings decide).
/// </summary>
public enum DefaultableBoolean
{
	Unknown,
	Default,
	True,
	False
}
