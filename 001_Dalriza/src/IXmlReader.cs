/// <summary>
/// Reads model elements and their values back from a stored model.
/// </summary>
public interface IXmlReader
{
	/// <summary>
	/// Gets the named child of a node; raises a NodePathException when there is none.
	/// </summary>
	IModelNode GetElement(IModelNode parent, string name);

	/// <summary>
	/// Gets the first child of a node, or null.
	/// </summary>
	IModelNode GetFirstChild(IModelNode parent);

	/// <summary>
	/// Gets the child that follows prev, or null.
	/// </summary>
	IModelNode GetNextChild(IModelNode parent, IModelNode prev);

	/// <summary>
	/// Creates the element whose type the node names and reads it from the node.
	/// </summary>
	IModelElement ExtractElement(IModelNode childElement);

	/// <summary>
	/// Reads the named child's text.
	/// </summary>
	string String(string name, IModelNode element);
}
