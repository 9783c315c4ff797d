using System;
using System.Xml;
using Dalriza.SDB.Sequence;
using Dalriza.SDB;
using Dalriza.SDB.Diagram;

/// <summary>
/// A diagram in a model file: its title, description and display settings, its lifelines left to
/// right and its body elements in order. References between elements are resolved once all of
/// them are read.
/// </summary>
public partial class EditContext : IModelElement
{
	public string SerializationTypeString
	{
		get {return "SEQUENCE";}
	}

	public void Write(IModelWriter writer, bool containing)
	{
		writer.StartModelElement(this, containing);
		writer.Write("Title", m_title);
		writer.Write("Description", m_description);
		writer.Write("ShowTitle", XmlConvert.ToString(m_showTitle));
		writer.Write("ShowDescription", XmlConvert.ToString(m_showDescription));
		writer.Write("NoteLevel", m_noteLevel.ToString());
		writer.Write("Header", "Element", m_header.SubElements);
		writer.Write("Body", "Element", m_body.SubElements);
		writer.EndModelElement(containing);
	}

	public void Read(IXmlReader reader, IModelNode node)
	{
		m_title = Text(reader.String("Title", node));
		m_description = Text(reader.String("Description", node));
		m_showTitle = XmlConvert.ToBoolean(reader.String("ShowTitle", node));
		m_showDescription = XmlConvert.ToBoolean(reader.String("ShowDescription", node));
		m_noteLevel = (NoteDisplayLevel)Enum.Parse(typeof(NoteDisplayLevel), reader.String("NoteLevel", node));

		IModelNode header = reader.GetElement(node, "Header");
		for (IModelNode child = reader.GetFirstChild(header); child != null; child = reader.GetNextChild(header, child))
			AddHeaderElement((ElementData)reader.ExtractElement(child));
		IModelNode body = reader.GetElement(node, "Body");
		for (IModelNode child = reader.GetFirstChild(body); child != null; child = reader.GetNextChild(body, child))
			AddBodyElement((ElementBase)reader.ExtractElement(child));

		Element2.ResolveReferences(this);
	}

	/// <summary>
	/// An empty value reads back as no text (null): it is the empty text.
	/// </summary>
	private static string Text(string value)
	{
		return value == null ? string.Empty : value;
	}
}
