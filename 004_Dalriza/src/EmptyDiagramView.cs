/// <summary>
/// A class with only a parameterless constructor and no state.
/// </summary>
public class EmptyDiagramView
{
	public EmptyDiagramView()
	{
	}
}
