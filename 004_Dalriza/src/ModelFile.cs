using System.Text;
using System.Xml;

/// <summary>
/// A model's file: the model tree written as XML through 001's XmlModelWriter, read back through
/// XmlModelReader, which creates each node and element from the type key TypeRegistry holds for it.
/// A file that is not a model is refused with the reader's errors (an XmlException for a file that
/// is no XML, an UnknownTypeException for XML whose root is not a model node). The writer's keys
/// (the type attribute's name among them) need not be XML names: the file holds them encoded
/// (XmlConvert.EncodeLocalName) and they are decoded as it is read.
/// </summary>
public class ModelFile
{
	private ModelFile()
	{
	}

	public static void Write(ModelNode model, string path)
	{
		using (XmlTextWriter xml = new NameEncodingWriter(path))
		{
			xml.Formatting = Formatting.Indented;
			xml.WriteStartDocument();
			xml.WriteStartElement("Model");
			model.Write(new XmlModelWriter(xml), true);
			xml.WriteEndElement();
			xml.WriteEndDocument();
		}
	}

	public static ModelNode Read(string path)
	{
		XmlDocument document = new XmlDocument();
		using (XmlTextReader xml = new NameDecodingReader(path))
			document.Load(xml);
		ModelNode model = (ModelNode)new XmlModelReader(new TypeRegistry()).ExtractElement(new XmlNodeWrapper(document.DocumentElement));
		Element2.ResolveClassifiers(model);
		DiagramModel diagramModel = model as DiagramModel;
		if (diagramModel != null)
			diagramModel.IsModified = false;
		return model;
	}

	private class NameEncodingWriter : XmlTextWriter
	{
		public NameEncodingWriter(string path) : base(path, Encoding.UTF8)
		{
		}

		public override void WriteStartElement(string prefix, string localName, string ns)
		{
			base.WriteStartElement(prefix, XmlConvert.EncodeLocalName(localName), ns);
		}

		public override void WriteStartAttribute(string prefix, string localName, string ns)
		{
			base.WriteStartAttribute(prefix, XmlConvert.EncodeLocalName(localName), ns);
		}
	}

	private class NameDecodingReader : XmlTextReader
	{
		public NameDecodingReader(string path) : base(System.IO.File.OpenRead(path))
		{
		}

		public override string LocalName
		{
			get {return XmlConvert.DecodeName(base.LocalName);}
		}

		public override string Name
		{
			get {return XmlConvert.DecodeName(base.Name);}
		}
	}
}
