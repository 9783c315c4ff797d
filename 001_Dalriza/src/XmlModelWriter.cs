/*
 * Serializes models into an XmlWriter using the layout XmlModelReader expects. A model's type goes
 * in an attribute on its element, scalars become child elements holding XmlConvert text, and
 * sizes, margins and printer settings become nested elements under the child names the reader
 * looks up. The caller owns the XmlWriter and its open elements. Each Write emits a complete
 * element, except a model written with a null tag, whose output goes into the element that is
 * already open.
 */
using System;
using System.Collections;
using System.Drawing;
using System.Xml;
using System.Drawing.Printing;

// context that save (serialize) models to XML stream
public class XmlModelWriter : IModelWriter
{
	// output stream
	private XmlWriter writer;

	public XmlModelWriter(XmlWriter output)
	{
		writer = output;
	}

	/// <summary>
	/// The type attribute must be written while the start tag is still open, before any child
	/// content, as XmlWriter requires; calls that are not containing write nothing.
	/// </summary>
	public virtual void StartModelElement(IModelElement model, bool containing)
	{
		if (containing)
		{
			this.writer.WriteAttributeString(StringTable.GetString("\u000E#*?"), model.SerializationTypeString);
		}
	}

	public virtual void EndModelElement(bool containing)
	{
	}

	/// <summary>
	/// StartList and EndList must be paired; each EndList closes the innermost open element.
	/// </summary>
	public virtual void StartList(string tagName)
	{
		this.GetWriter().WriteStartElement(tagName);
	}

	public virtual void EndList()
	{
		this.GetWriter().WriteEndElement();
	}

	public virtual void Write(string tagName, string content)
	{
		// Only non-empty content for which StringHelper.IsBlank holds gets the reserved prefix
		// from the string table; null and empty content are written unchanged.
		if (content != null && content.Length > 0 && StringHelper.IsBlank(content))
			content = StringTable.GetString(":") + content;  // reserve char added
		this.writer.WriteElementString(tagName, content);
	}

	/// <summary>
	/// With a null tagName no element is opened, so the model's output, including any type
	/// attribute, goes into the element currently open.
	/// </summary>
	public virtual void Write(string tagName, IModelElement model)
	{
		if (tagName != null)
			this.writer.WriteStartElement(tagName);
		model.Write(this, true);
		if (tagName != null)
			this.writer.WriteEndElement();
	}

	/// <summary>
	/// Each item must be an IModelElement, or the foreach cast throws InvalidCastException. Every
	/// item is written under memberTagName inside a single tagName element, so an empty sequence
	/// gives an empty element.
	/// </summary>
	public virtual void Write(string tagName, string memberTagName, IEnumerable members)
	{
		this.writer.WriteStartElement(tagName);
		foreach (IModelElement childMember in members)
		{
			this.Write(memberTagName, childMember);
		}
		this.writer.WriteEndElement();
	}


	/// <summary>
	/// Scalars are written as XmlConvert text so that the reader's XmlConvert parsers accept them,
	/// and they go through the overridable ElementString.
	/// </summary>
	public void Write(string tagName, bool value)
	{
		this.ElementString(tagName, XmlConvert.ToString(value));
	}

	public void Write(string tagName, byte value)
	{
		this.ElementString(tagName, XmlConvert.ToString(value));
	}

	public void Write(string tagName, char value)
	{
		this.ElementString(tagName, XmlConvert.ToString(value));
	}

	public void Write(string tagName, DateTime value, string format)
	{
		this.ElementString(tagName, XmlConvert.ToString(value, format));
	}

	public void Write(string tagName, decimal value)
	{
		this.ElementString(tagName, XmlConvert.ToString(value));
	}

	public void Write(string tagName, double value)
	{
		this.ElementString(tagName, XmlConvert.ToString(value));
	}

	public void Write(string tagName, short value)
	{
		this.ElementString(tagName, XmlConvert.ToString(value));
	}

	public void Write(string tagName, int value)
	{
		this.ElementString(tagName, XmlConvert.ToString(value));
	}

	public void Write(string tagName, long value)
	{
		this.ElementString(tagName, XmlConvert.ToString(value));
	}

	public void Write(string tagName, float value)
	{
		this.ElementString(tagName, XmlConvert.ToString(value));
	}

	public void Write(string tagName, Enum value)
	{
		// The enum is stored as its ToString name, which the reader parses back with
		// EnumValueParser.
		this.ElementString(tagName, value.ToString());
	}

	public void Write(string tagName, System.Drawing.Color value)
	{
		// Only the name is stored; the reader rebuilds the color with Color.FromName.
		this.ElementString(tagName, value.Name);
	}

	public void Write(string tagName, Size value)
	{
		this.writer.WriteStartElement(tagName);
		// Width and height go into two named children, the same names that the reader's Size and
		// SizeF look up.
		this.Write(StringTable.GetString("\r3>.2"), value.Width);
		this.Write(StringTable.GetString("\u0012?3=2."), value.Height);
		this.writer.WriteEndElement();
	}

	public void Write(string tagName, SizeF value)
	{
		this.writer.WriteStartElement(tagName);
		this.Write(StringTable.GetString("\r3>.2"), value.Width);
		this.Write(StringTable.GetString("\u0012?3=2."), value.Height);
		this.writer.WriteEndElement();
	}

	public void Write(string tagName, byte[] value)
	{
		this.writer.WriteStartElement(tagName);
		// The whole array is written as BinHex text, which the reader decodes two hex characters
		// per byte.
		this.writer.WriteBinHex(value, 0, value.Length);
		this.writer.WriteEndElement();
	}

	public void Write(string tagName, PageSettings value)
	{
		// An invalid PageSettings writes no element at all, so a reader looking this tag up by
		// name will not find it.
		if (PrintSettingsCheck.IsValid(value))
		{
			this.writer.WriteStartElement(tagName);
			// save all page elements
			this.Write(StringTable.GetString("\x0019565("), value.Color);
			this.Write(StringTable.GetString("\x0016;4>)9;*?"), value.Landscape);
			this.Write(StringTable.GetString("\x0017;(=34)"), value.Margins);
			this.Write(StringTable.GetString("\n;*?(\t3 ?"), value.PaperSize);
			this.Write(StringTable.GetString("\n;*?(\t5/(9?"), value.PaperSource);
			this.Write(StringTable.GetString("\n(34.?(\u0008?)56/.354"), value.PrinterResolution);
			this.writer.WriteEndElement();
		}
	}

	public void Write(string tagName, Margins value)
	{
		// page margins
		this.writer.WriteStartElement(tagName);
		this.Write(StringTable.GetString("\u00185..57"), value.Bottom);
		this.Write(StringTable.GetString("\u000E5*"), value.Top);
		this.Write(StringTable.GetString("\u0016?<."), value.Left);
		this.Write(StringTable.GetString("\u00083=2."), value.Right);
		this.writer.WriteEndElement();
	}

	public void Write(string tagName, PaperSize value)
	{
		// save paper size
		this.writer.WriteStartElement(tagName);
		// paper kind always present
		this.Write(StringTable.GetString("\u001134>"), value.Kind);
		// Custom sizes also store their name and dimensions, because the reader rebuilds them
		// rather than matching them by kind.
		if (value.Kind == PaperKind.Custom)
		{
			// custom paper size
			this.Write(StringTable.GetString("\n;*?(\u0014;7?"), value.PaperName);
			this.Write(StringTable.GetString("\u0012?3=2."), value.Height);
			this.Write(StringTable.GetString("\r3>.2"), value.Width);
		}
		this.writer.WriteEndElement();
	}

	public void Write(string tagName, PaperSource value)
	{
		// save paper source
		this.writer.WriteStartElement(tagName);
		// paper source kind always present
		this.Write(StringTable.GetString("\u001134>"), value.Kind);
		// The name is stored only for custom sources; the reader needs it to tell custom trays
		// apart.
		if (value.Kind == PaperSourceKind.Custom)
		{
			// custom paper source
			this.Write(StringTable.GetString("\t5/(9?\u0014;7?"), value.SourceName);
		}
		this.writer.WriteEndElement();
	}

	public void Write(string tagName, PrinterResolution value)
	{
		// save printer resolution
		this.writer.WriteStartElement(tagName);
		// printer resolution kind always present
		this.Write(StringTable.GetString("\u001134>"), value.Kind);
		// X and Y are stored only for custom resolutions; the reader matches other kinds by kind
		// alone.
		if (value.Kind == PrinterResolutionKind.Custom)
		{
			// custom printer resolution
			this.Write(StringTable.GetString("\u0002"), value.X);
			this.Write(StringTable.GetString("\u0003"), value.Y);
		}
		this.writer.WriteEndElement();
	}

	// write a GUID
	public void Write(string tagName, Guid guid)
	{
		// Written directly, bypassing both ElementString and the reserved-prefix handling of the
		// string Write.
		this.writer.WriteElementString(tagName, guid.ToString());
	}

	/// <summary>
	/// Override point for subclasses: every scalar, enum and color Write passes through here.
	/// </summary>
	protected virtual void ElementString(string tagName, string value)
	{
		this.writer.WriteElementString(tagName, value);
	}

	/// <summary>
	/// StartList and EndList write through this same instance.
	/// </summary>
	public XmlWriter GetWriter()
	{
		return writer;
	}
}
