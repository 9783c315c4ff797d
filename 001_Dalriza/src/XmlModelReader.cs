/*
 * Rebuilds model objects from an XML DOM whose nodes are wrapped in XmlNodeWrapper. ExtractElement
 * reads a node's type attribute, asks the TypeRegistry for a matching instance, then has that
 * instance read its members through this reader. Each typed reader has two forms: one parses the
 * node's own text, and the other first finds a named child through GetElement, which throws when
 * that child is missing. Conversion failures are rethrown as NodeValueException carrying the
 * offending text. Printer-related values are matched against the lists of the printer passed in.
 */
using System;
using System.Drawing;
using System.Xml;
using System.Drawing.Printing;

// context that restore (deserialize) models from XML stream
public class XmlModelReader : IXmlReader
{
	// model type registry
	private TypeRegistry typeRegistry;

	/// <summary>
	/// CreateElement uses this registry to turn a node's type attribute into a new model instance.
	/// </summary>
	public XmlModelReader(TypeRegistry handler)
	{
		typeRegistry = handler;
	}

	/// <summary>
	/// Soft lookup that sets child and returns true only when an element child with that name
	/// exists. It returns false when there are no children, no match, or the indexer throws, and in
	/// each of those cases child is left untouched.
	/// </summary>
	public virtual bool GetElement(IModelNode parent, string name, ref IModelNode child)
	{
		XmlNode node = ((XmlNodeWrapper)parent).GetNode();
		if (node.HasChildNodes)
		{
			try
			{
				// The XmlNode indexer yields the first child element whose name matches, or null
				// when none does.
				XmlNode childNode = node[name];
				if (childNode != null)
				{
					child = new XmlNodeWrapper(childNode);
					return true;
				}
			}
			catch
			{
				// not exist
				return false;
			}
		}
		return false;
	}

	/// <summary>
	/// Strict lookup behind every named reader below: same search as the ref overload, but a
	/// missing child raises NodePathExceptionWithNode naming the parent and the requested name.
	/// </summary>
	public virtual IModelNode GetElement(IModelNode parent, string name)
	{
		XmlNode node = ((XmlNodeWrapper)parent).GetNode();
		XmlNode childNode = null;
		if (node.HasChildNodes)
		{
			try
			{
				childNode = node[name];
			}
			catch
			{
			}
		}
		if (childNode != null)
			return new XmlNodeWrapper(childNode);
		else
			throw new NodePathExceptionWithNode(parent, name);
	}

	/// <summary>
	/// Returns the first child node of any kind, text and comment nodes included, or null when the
	/// node has no children; walk the rest with GetNextChild.
	/// </summary>
	public virtual IModelNode GetFirstChild(IModelNode parent)
	{
		XmlNode node = ((XmlNodeWrapper)parent).GetNode();
		if (node.FirstChild != null)
			return new XmlNodeWrapper(node.FirstChild);
		return null;
	}

	/// <summary>
	/// Only prev's sibling link is read, not parent; a null result marks the end of the walk.
	/// </summary>
	public virtual IModelNode GetNextChild(IModelNode parent, IModelNode prev)
	{
		XmlNode prevNode = ((XmlNodeWrapper)prev).GetNode();
		if (prevNode.NextSibling != null)
			return new XmlNodeWrapper(prevNode.NextSibling);
		return null;
	}

	/// <summary>
	/// Reads the attribute that XmlModelWriter.StartModelElement writes under the same string-table
	/// key; a node without it gives an empty string.
	/// </summary>
	public virtual string GetSerializationType(IModelNode parent)
	{
		XmlNode node = ((XmlNodeWrapper)parent).GetNode();
		if (node.Attributes[StringTable.GetString("\u000E#*?")] != null)
			return ((XmlNode)node.Attributes[StringTable.GetString("\u000E#*?")]).Value;
		else
			return string.Empty;
	}

	/// <summary>
	/// The registry's ArgumentException is turned into UnknownTypeException, which carries the
	/// node's name and the type string, including the empty string when the attribute is absent.
	/// </summary>
	public IModelElement CreateElement(IModelNode parent)
	{
		try
		{
			IModelElement obj = typeRegistry.CreateInstance(GetSerializationType(parent));
			return obj;
		}
		catch (ArgumentException)
		{
			XmlNode node = ((XmlNodeWrapper)parent).GetNode();
			throw new UnknownTypeException(parent, node.Name, GetSerializationType(parent));
		}
	}

	public void ReadElement(IModelElement elementMember, IModelNode childElement)
	{
		elementMember.Read(this, childElement);
	}

	/// <summary>
	/// Order matters: the instance has to be created from the node's type attribute before it can
	/// read its members from that same node.
	/// </summary>
	public IModelElement ExtractElement(IModelNode childElement)
	{
		// compose object from class description
		IModelElement childMember = CreateElement(childElement);

		// read object from element
		ReadElement(childMember, childElement);

		return childMember;
	}


	/// <summary>
	/// Text comes back only when the element has exactly one child and that child is a text node.
	/// For example, &lt;a&gt;5&lt;/a&gt; gives "5", while an empty element, a CDATA section, or
	/// text mixed with a comment or child element gives null.
	/// </summary>
	public string GetText(IModelNode element)
	{
		XmlNode elementNode = ((XmlNodeWrapper)element).GetNode();
		if (elementNode.ChildNodes.Count == 1 && elementNode.FirstChild.NodeType == XmlNodeType.Text)
			return elementNode.FirstChild.Value;
		else
			return null;
	}

	/// <summary>
	/// Parses the node's own text with XmlConvert, which accepts "true", "false", "1" and "0"; a
	/// FormatException is rewrapped together with the raw text.
	/// </summary>
	public bool Boolean(IModelNode element)
	{
		try
		{
			return XmlConvert.ToBoolean(GetText(element));
		}
		catch (FormatException e)
		{
			throw new NodeValueException(element, e, GetText(element));
		}
	}

	public byte Byte(IModelNode element)
	{
		try
		{
			return XmlConvert.ToByte(GetText(element));
		}
		catch (FormatException e)
		{
			throw new NodeValueException(element, e, GetText(element));
		}
	}

	public char Char(IModelNode element)
	{
		try
		{
			return XmlConvert.ToChar(GetText(element));
		}
		catch (FormatException e)
		{
			throw new NodeValueException(element, e, GetText(element));
		}
	}

	/// <summary>
	/// The text must match format exactly, so it should be the same format string the writer passed
	/// to XmlConvert.ToString.
	/// </summary>
	public DateTime DateTime(IModelNode element, string format)
	{
		try
		{
			return XmlConvert.ToDateTime(GetText(element), format);
		}
		catch (FormatException e)
		{
			throw new NodeValueException(element, e, GetText(element));
		}
	}

	public decimal Decimal(IModelNode element)
	{
		try
		{
			return XmlConvert.ToDecimal(GetText(element));
		}
		catch (FormatException e)
		{
			throw new NodeValueException(element, e, GetText(element));
		}
	}

	/// <summary>
	/// XmlConvert uses XML number rules rather than the current culture, so "1.5" parses here and
	/// "1,5" raises the wrapped FormatException.
	/// </summary>
	public double Double(IModelNode element)
	{
		try
		{
			return XmlConvert.ToDouble(GetText(element));
		}
		catch (FormatException e)
		{
			throw new NodeValueException(element, e, GetText(element));
		}
	}

	public short Short(IModelNode element)
	{
		try
		{
			return XmlConvert.ToInt16(GetText(element));
		}
		catch (FormatException e)
		{
			throw new NodeValueException(element, e, GetText(element));
		}
	}

	public int Int(IModelNode element)
	{
		try
		{
			return XmlConvert.ToInt32(GetText(element));
		}
		catch (FormatException e)
		{
			throw new NodeValueException(element, e, GetText(element));
		}
	}

	public long Long(IModelNode element)
	{
		try
		{
			return XmlConvert.ToInt64(GetText(element));
		}
		catch (FormatException e)
		{
			throw new NodeValueException(element, e, GetText(element));
		}
	}

	public float Float(IModelNode element)
	{
		try
		{
			return XmlConvert.ToSingle(GetText(element));
		}
		catch (FormatException e)
		{
			throw new NodeValueException(element, e, GetText(element));
		}
	}

	/// <summary>
	/// Text longer than one character that starts with a backquote, where StringHelper.IsBlank
	/// holds for the rest, loses that first character. Any other text, and null, is returned
	/// unchanged.
	/// </summary>
	public string String(IModelNode element)
	{
		string value = GetText(element);
		if (value != null)
		{
			if (value.Length > 1 && value[0] == '`' && StringHelper.IsBlank(value.Substring(1, value.Length - 1)))
				return value.Substring(1, value.Length - 1); // reserved char found
		}
		return value;
	}

	/// <summary>
	/// The type argument chooses the enum to parse into. An ArgumentException from
	/// EnumValueParser.Parse is rewrapped with the raw text.
	/// </summary>
	public object Enum(Type type, IModelNode element)
	{
		try
		{
			return EnumValueParser.Parse(type, GetText(element), true);
		}
		catch (ArgumentException e)
		{
			throw new NodeValueException(element, e, GetText(element));
		}
	}

	public Color Color(IModelNode element)
	{
		// Rebuilds the color from the name that the writer stores from Color.Name; there is no
		// exception wrapping here.
		return System.Drawing.Color.FromName(GetText(element));
	}

	/// <summary>
	/// Width and height come from two named child elements, each parsed as an int. A missing child
	/// throws from GetElement, and because both are looked up by name, their order in the XML does
	/// not matter.
	/// </summary>
	public Size Size(IModelNode element)
	{
		Size value = new Size();
		IModelNode ce = GetElement(element, StringTable.GetString("\r3>.2"));
		value.Width = Int(ce);
		ce = GetElement(element, StringTable.GetString("\u0012?3=2."));
		value.Height = Int(ce);
		return value;
	}

	/// <summary>
	/// Same layout as Size, but each child is parsed as a float.
	/// </summary>
	public SizeF SizeF(IModelNode element)
	{
		SizeF value = new SizeF();
		IModelNode ce = GetElement(element, StringTable.GetString("\r3>.2"));
		value.Width = Float(ce);
		ce = GetElement(element, StringTable.GetString("\u0012?3=2."));
		value.Height = Float(ce);
		return value;
	}

	// read a guid
	public virtual Guid Guid(IModelNode element)
	{
		// Reads through String, so the backquote stripping happens before new Guid parses the
		// text.
		string s = this.String(element);
		Guid v = System.Guid.Empty;
		try
		{
			v = new Guid(s);
		}
		catch (FormatException e)
		{
			throw new NodeValueException(element, e, GetText(element));
		}
		return v;
	}

	// read a binary object
	public byte[] BinHex(IModelNode element)
	{
		// get value
		string src = GetText(element);
		// Null text, from an empty element or from non-text content, is reported as a
		// NodeValueException wrapping an ArgumentNullException.
		if (src == null)
			throw new NodeValueException(element, new ArgumentNullException(StringTable.GetString("\u00145>?\u000E?\"."), StringTable.GetString("")), StringTable.GetString("\u00145z.?\"."));
		// Upper-casing lets lowercase digits through GetHex, which accepts only 0-9 and A-F.
		src = src.ToUpper();

		// binary length = src length / 2
		int binLength = src.Length / 2;
		int srcLength = src.Length;
		byte[] result = new byte[binLength];

		int srcIndex = 0;
		try
		{
			int binIndex = 0;
			srcIndex = 0;
			while (srcIndex < srcLength)
			{
				// The high nibble comes first: "1F" gives (1 << 4) + 15 = 31.
				byte current = (byte)((GetHex(src[srcIndex]) << 4) + GetHex(src[srcIndex + 1]));
				result[binIndex++] = current;
				srcIndex += 2;
			}
			return result;
		}
		catch (FormatException e)
		{
			// The reported value is the index of the pair holding the bad digit, for example 2 for
			// "1FZ0".
			throw new NodeValueException(element, e, StringTable.GetString("") + srcIndex.ToString());
		}
	}

	// read printer settings
	public PageSettings PageSettings(IModelNode element, PrinterSettings printerSettings)
	{
		// Without a valid printer, no PageSettings is built, none of the named children are read,
		// and null is returned.
		if (printerSettings != null && printerSettings.IsValid)
		{
			// Binding to printerSettings gives the page its printer; the size, source and
			// resolution read below are matched against that same printer's lists.
			PageSettings pageSettings = new PageSettings(printerSettings);

			// page elements
			pageSettings.Color = Boolean(StringTable.GetString("\x0019565("), element);
			pageSettings.Landscape = Boolean(StringTable.GetString("\x0016;4>)9;*?"), element);
			pageSettings.Margins = Margins(StringTable.GetString("\x0017;(=34)"), element);
			pageSettings.PaperSize = PaperSize(StringTable.GetString("\n;*?(\t3 ?"), element, printerSettings);
			pageSettings.PaperSource = PaperSource(StringTable.GetString("\n;*?(\t5/(9?"), element, printerSettings);
			pageSettings.PrinterResolution = PrinterResolution(StringTable.GetString("\n(34.?(\u0008?)56/.354"), element, printerSettings);

			return pageSettings;
		}
		else
			return null;
	}
	public bool Boolean(string name, IModelNode element)
	{
		// element is replaced by the found child, so an exception reports that child together with
		// the member name.
		element = this.GetElement(element, name);
		try
		{
			return XmlConvert.ToBoolean(GetText(element));
		}
		catch (FormatException e)
		{
			throw new NodeValueException(element, name, e, GetText(element));
		}
	}

	public byte Byte(string name, IModelNode element)
	{
		element = this.GetElement(element, name);
		try
		{
			return XmlConvert.ToByte(GetText(element));
		}
		catch (FormatException e)
		{
			throw new NodeValueException(element, name, e, GetText(element));
		}
	}

	public char Char(string name, IModelNode element)
	{
		element = this.GetElement(element, name);
		try
		{
			return XmlConvert.ToChar(GetText(element));
		}
		catch (FormatException e)
		{
			throw new NodeValueException(element, name, e, GetText(element));
		}
	}

	public DateTime DateTime(string name, IModelNode element, string format)
	{
		element = this.GetElement(element, name);
		try
		{
			return XmlConvert.ToDateTime(GetText(element), format);
		}
		catch (FormatException e)
		{
			throw new NodeValueException(element, name, e, GetText(element));
		}
	}

	public decimal Decimal(string name, IModelNode element)
	{
		element = this.GetElement(element, name);
		try
		{
			return XmlConvert.ToDecimal(GetText(element));
		}
		catch (FormatException e)
		{
			throw new NodeValueException(element, name, e, GetText(element));
		}
	}

	public double Double(string name, IModelNode element)
	{
		element = this.GetElement(element, name);
		try
		{
			return XmlConvert.ToDouble(GetText(element));
		}
		catch (FormatException e)
		{
			throw new NodeValueException(element, name, e, GetText(element));
		}
	}

	public short Short(string name, IModelNode element)
	{
		element = this.GetElement(element, name);
		try
		{
			return XmlConvert.ToInt16(GetText(element));
		}
		catch (FormatException e)
		{
			throw new NodeValueException(element, name, e, GetText(element));
		}
	}

	public int Int(string name, IModelNode element)
	{
		element = this.GetElement(element, name);
		try
		{
			return XmlConvert.ToInt32(GetText(element));
		}
		catch (FormatException e)
		{
			throw new NodeValueException(element, name, e, GetText(element));
		}
	}

	public long Long(string name, IModelNode element)
	{
		element = this.GetElement(element, name);
		try
		{
			return XmlConvert.ToInt64(GetText(element));
		}
		catch (FormatException e)
		{
			throw new NodeValueException(element, name, e, GetText(element));
		}
	}

	public float Float(string name, IModelNode element)
	{
		element = this.GetElement(element, name);
		try
		{
			return XmlConvert.ToSingle(GetText(element));
		}
		catch (FormatException e)
		{
			throw new NodeValueException(element, name, e, GetText(element));
		}
	}

	public string String(string name, IModelNode element)
	{
		element = this.GetElement(element, name);
		try
		{
			return GetText(element);
		}
		catch (FormatException e)
		{
			throw new NodeValueException(element, name, e, GetText(element));
		}
	}

	public object Enum(string name, Type type, IModelNode element)
	{
		element = this.GetElement(element, name);

		try
		{
			return EnumValueParser.Parse(type, GetText(element), true);
		}
		catch (FormatException e)
		{
			throw new NodeValueException(element, name, e, GetText(element));
		}
	}

	public Color Color(string name, IModelNode element)
	{
		element = this.GetElement(element, name);

		try
		{
			return System.Drawing.Color.FromName(GetText(element));
		}
		catch (FormatException e)
		{
			throw new NodeValueException(element, name, e, GetText(element));
		}
	}

	public Size Size(string name, IModelNode element)
	{
		element = this.GetElement(element, name);

		Size value = new Size();
		IModelNode ce = GetElement(element, StringTable.GetString("\r3>.2"));
		value.Width = Int(ce);
		ce = GetElement(element, StringTable.GetString("\u0012?3=2."));
		value.Height = Int(ce);
		return value;
	}

	public SizeF SizeF(string name, IModelNode element)
	{
		element = this.GetElement(element, name);

		SizeF value = new SizeF();
		IModelNode ce = GetElement(element, StringTable.GetString("\r3>.2"));
		value.Width = Float(ce);
		ce = GetElement(element, StringTable.GetString("\u0012?3=2."));
		value.Height = Float(ce);
		return value;
	}

	/// <summary>
	/// Resolves the named child, then reuses the node-level reader; BinHex and PageSettings below
	/// follow the same pattern.
	/// </summary>
	public Guid Guid(string name, IModelNode element)
	{
		element = this.GetElement(element, name);
		return this.Guid(element);
	}

	public byte[] BinHex(string name, IModelNode element)
	{
		element = this.GetElement(element, name);
		return this.BinHex(element);
	}

	public PageSettings PageSettings(string name, IModelNode element, PrinterSettings printerSettings)
	{
		element = this.GetElement(element, name);
		return this.PageSettings(element, printerSettings);
	}

	// read page margins
	public Margins Margins(string name, IModelNode element)
	{
		// Reads four int children by name; a missing one throws from GetElement.
		element = this.GetElement(element, name);
		Margins margins = new Margins();
		margins.Bottom = Int(StringTable.GetString("\u00185..57"), element);
		margins.Top = Int(StringTable.GetString("\u000E5*"), element);
		margins.Left = Int(StringTable.GetString("\u0016?<."), element);
		margins.Right = Int(StringTable.GetString("\u00083=2."), element);
		return margins;
	}

	// read paper size
	public PaperSize PaperSize(string name, IModelNode element, PrinterSettings printerSettings)
	{
		element = this.GetElement(element, name);
		// Letter is the fallback whenever the kind child is missing or cannot be parsed, because
		// every exception from Enum is swallowed here.
		PaperKind kind = PaperKind.Letter;
		try
		{
			kind = (PaperKind)Enum(StringTable.GetString("\u001134>"), typeof(PaperKind), element);
		}
		catch
		{
		}
		// A custom size is rebuilt from its stored name, height and width instead of being looked
		// up in the printer's list.
		if (kind == PaperKind.Custom)
		{
			// custom paper size
			string paperName = String(StringTable.GetString("\n;*?(\u0014;7?"), element);
			int height = Int(StringTable.GetString("\u0012?3=2."), element);
			int width = Int(StringTable.GetString("\r3>.2"), element);
			// The PaperSize constructor takes width before height, the reverse of the read order
			// above.
			return new PaperSize(paperName, width, height);
		}

		// system paper size

		// loop over all printer available paper sizes
		foreach (PaperSize paperSize in printerSettings.PaperSizes)
		{
			if (paperSize.Kind == kind)
			{
				return paperSize;
			}
		}

		// loop failed: return null
		return null;
	}


	// read paper source kind
	public PaperSource PaperSource(string name, IModelNode element, PrinterSettings printerSettings)
	{
		element = this.GetElement(element, name);
		// AutomaticFeed is the fallback when the kind child is missing or cannot be parsed.
		PaperSourceKind kind = PaperSourceKind.AutomaticFeed;
		try
		{
			kind = (PaperSourceKind)Enum(StringTable.GetString("\u001134>"), typeof(PaperSourceKind), element);
		}
		catch
		{
		}
		string sourceName = string.Empty;
		// Only custom sources carry a name; for every other kind sourceName stays empty and is
		// never compared.
		if (kind == PaperSourceKind.Custom)
		{
			sourceName = String(StringTable.GetString("\t5/(9?\u0014;7?"), element);
		}

		// loop over all printer available paper sources
		foreach (PaperSource paperSource in printerSettings.PaperSources)
		{
			if (kind == paperSource.Kind)
			{
				if (kind != PaperSourceKind.Custom)
				{
					return paperSource;
				}

				else if (sourceName == paperSource.SourceName)
				{
					return paperSource;
				}
			}
		}

		// loop failed: return null
		return null;
	}

	// read paper resolution
	public PrinterResolution PrinterResolution(string name, IModelNode element, PrinterSettings printerSettings)
	{
		element = this.GetElement(element, name);
		// High is the fallback when the kind child is missing or cannot be parsed.
		PrinterResolutionKind kind = PrinterResolutionKind.High;
		try
		{
			kind = (PrinterResolutionKind)Enum(StringTable.GetString("\u001134>"), typeof(PrinterResolutionKind), element);
		}
		catch
		{
		}
		int customX = 0;
		int customY = 0;
		// X and Y are read only for custom resolutions; otherwise they stay 0 and take no part in
		// the match.
		if (kind == PrinterResolutionKind.Custom)
		{
			customX = Int(StringTable.GetString("\u0002"), element);
			customY = Int(StringTable.GetString("\u0003"), element);
		}

		// loop over all printer available paper resolution
		foreach (PrinterResolution printerResolution in printerSettings.PrinterResolutions)
		{
			if (printerResolution.Kind == kind)
			{
				if (kind != PrinterResolutionKind.Custom)
				{
					return printerResolution;
				}

				else if (printerResolution.X == customX && printerResolution.Y == customY)
				{
					return printerResolution;
				}

			}
		}

		// loop failed: return null
		return null;
	}

	// Converts a hex digit to an integer.
	private int GetHex(char src)
	{
		char x = src;
		switch (x)
		{
			case '0':
				return 0;

			case '1':
				return 1;

			case '2':
				return 2;

			case '3':
				return 3;

			case '4':
				return 4;

			case '5':
				return 5;

			case '6':
				return 6;

			case '7':
				return 7;

			case '8':
				return 8;

			case '9':
				return 9;

			case 'A':
				return 10;

			case 'B':
				return 11;

			case 'C':
				return 12;

			case 'D':
				return 13;

			case 'E':
				return 14;

			case 'F':
				return 15;

			default:
				throw new FormatException(StringTable.GetString("") + new string(src, 1));
		}
	}
}
