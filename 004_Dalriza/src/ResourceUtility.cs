using System.Reflection;

/// <summary>
/// The assembly that holds the program's resources.
/// </summary>
public static class ResourceUtility
{
	private static Assembly s_assembly = typeof(ResourceUtility).Assembly;

	public static Assembly Assembly
	{
		get {return s_assembly;}
		set {s_assembly = value;}
	}
}
