using System.Collections;

/// <summary>
/// Writes model elements and their values to a stored model.
/// </summary>
public interface IModelWriter
{
	/// <summary>
	/// Starts an element's values; containing tells whether its type key is written.
	/// </summary>
	void StartModelElement(IModelElement model, bool containing);

	/// <summary>
	/// Ends an element's values.
	/// </summary>
	void EndModelElement(bool containing);

	/// <summary>
	/// Writes a text value under the given tag.
	/// </summary>
	void Write(string tagName, string content);

	/// <summary>
	/// Writes a contained element under the given tag.
	/// </summary>
	void Write(string tagName, IModelElement model);

	/// <summary>
	/// Writes a list of elements, each under memberTagName, inside tagName.
	/// </summary>
	void Write(string tagName, string memberTagName, IEnumerable members);
}
