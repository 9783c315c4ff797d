/// <summary>
/// A node of a stored model (an XML element, for instance) that a model element reads its values from.
/// </summary>
public interface IModelNode
{
	/// <summary>
	/// Gets the property name of the node.
	/// </summary>
	string Name { get; }
}
