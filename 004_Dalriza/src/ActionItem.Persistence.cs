/// <summary>
/// A diagram node's model file entry holds its diagram.
/// </summary>
public partial class ActionItem
{
	protected override void WriteContent(IModelWriter writer)
	{
		writer.Write("Diagram", m_diagram);
	}

	protected override void ReadContent(IXmlReader reader, IModelNode node)
	{
		m_diagram.Read(reader, reader.GetElement(node, "Diagram"));
	}
}
