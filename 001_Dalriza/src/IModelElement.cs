/// <summary>
/// A model element that writes itself to a model writer and reads itself back from a model reader.
/// </summary>
public interface IModelElement
{
	/// <summary>
	/// Gets the key under which the element's type is registered (see TypeRegistry).
	/// </summary>
	string SerializationTypeString { get; }

	/// <summary>
	/// Reads the element's values from the given node.
	/// </summary>
	void Read(IXmlReader reader, IModelNode node);

	/// <summary>
	/// Writes the element's values; containing tells whether the type key is written with them.
	/// </summary>
	void Write(IModelWriter writer, bool containing);
}
