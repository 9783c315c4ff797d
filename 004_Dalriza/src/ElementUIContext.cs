/// <summary>
/// The keys of the views that stand for no element.
/// </summary>
public static class ElementUIContext
{
	/// <summary>The text node of a diagram's description (the views' text key).</summary>
	public const string SequenceDiagram = "";
}
