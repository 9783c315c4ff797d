using System.Xml;

/// <summary>
/// An XML-based node for a UserDefinedData block...
/// </summary>
public class XmlNodeWrapper : IModelNode
{
	/// <summary>
	/// Construct a UserDefinedDataNode
	/// </summary>
	/// <param name="iNode"></param>
	public XmlNodeWrapper(XmlNode iNode)
	{
		node = iNode;
	}

	/// <summary>
	/// Gets the property name of the XML node (the element name) of a user defined data block.
	/// </summary>
	public string Name
	{
		get
		{
			return node.Name;
		}
	}

	/// <summary>
	/// Resolves this UserDefinedDataNode into an XML style xml node.
	/// </summary>
	/// <returns></returns>
	public XmlNode GetNode()
	{
		return node;
	}

	/// <summary>
	/// Holds a reference to the wrapped XML document node.
	/// </summary>
	private XmlNode node;
}
