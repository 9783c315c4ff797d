/// <summary>
/// Texts of the sequence diagram editor.
/// </summary>
public static class SequenceEditorResources
{
	/// <summary>
	/// An element's label: its type name, then its own label ({0} {1}).
	/// </summary>
	public const string ElementTypeLabel = "{0} {1}";
}
