// Stands in for the text control library (TXTextControl.TextControl): a Windows Forms rich text box that keeps its
// text, the formatting of the selection, tables and hypertext links, finds text, loads text and rich text, and
// writes its content out as rich text (tables and links included) or plain text when saved.
using System;
using System.Collections;
using System.Drawing;
using System.Globalization;
using System.IO;
using System.Text;
using System.Windows.Forms;

namespace TXTextControl
{
	public partial class TextControl : RichTextBox
	{
		private readonly Selection selection;
		private readonly TableCollection tables;
		private readonly HypertextLinkCollection links;
		private ParagraphFormat paragraphFormat = new ParagraphFormat();
		private string cachedText;

		public TextControl()
		{
			selection = new Selection(this);
			tables = new TableCollection(this);
			links = new HypertextLinkCollection(this);
			DetectUrls = false;
			defaultBackColor = SelectionBackColor;
		}

		private readonly Color defaultBackColor;

		public Selection Selection
		{
			get { return selection; }
			set { }
		}

		public TableCollection Tables
		{
			get { return tables; }
		}

		public HypertextLinkCollection HypertextLinks
		{
			get { return links; }
		}

		public TextCharCollection TextChars
		{
			get { return new TextCharCollection(this); }
		}

		/// <summary>The paragraph format of the selection; its left indent (twips) indents the selected paragraphs.</summary>
		public ParagraphFormat ParagraphFormat
		{
			get { return paragraphFormat; }
			set
			{
				paragraphFormat = value != null ? value : new ParagraphFormat();
				SelectionIndent = paragraphFormat.LeftIndent / 15;
			}
		}

		public event HypertextLinkEventHandler HypertextLinkClicked;

		protected virtual void OnHypertextLinkClicked(HypertextLinkEventArgs e)
		{
			if (HypertextLinkClicked != null)
				HypertextLinkClicked(this, e);
		}

		protected override void OnMouseClick(MouseEventArgs e)
		{
			base.OnMouseClick(e);
			HypertextLink link = LinkAt(GetCharIndexFromPosition(e.Location));
			if (link != null)
				OnHypertextLinkClicked(new HypertextLinkEventArgs(link));
		}

		protected override void OnTextChanged(EventArgs e)
		{
			cachedText = null;
			base.OnTextChanged(e);
			OnChanged(e);
		}

		/// <summary>Raised when the content changes.</summary>
		public event EventHandler Changed;

		protected virtual void OnChanged(EventArgs e)
		{
			if (Changed != null)
				Changed(this, e);
		}

		/// <summary>Where typed text goes in.</summary>
		public InputPosition InputPosition
		{
			get { return new InputPosition(SelectionStart); }
		}

		internal string CurrentText
		{
			get
			{
				if (cachedText == null)
					cachedText = Text;
				return cachedText;
			}
		}

		internal HypertextLink LinkAt(int position)
		{
			foreach (HypertextLink link in links.links)
				if (position >= link.Start - 1 && position < link.Start - 1 + link.Length)
					return link;
			return null;
		}

		internal void ReplaceSelection(string text)
		{
			SelectedText = text;
			cachedText = null;
		}

		internal void InsertAtSelection(string data, bool plain)
		{
			if (!plain && data != null && data.StartsWith("{\\rtf"))
				SelectedRtf = data;
			else
				SelectedText = data;
			cachedText = null;
		}

		/// <summary>Finds text from the zero-based start position; returns its position or -1.</summary>
		public int Find(string text, int start, FindOptions options)
		{
			string content = CurrentText;
			if (string.IsNullOrEmpty(text) || start < 0 || start > content.Length)
				return -1;
			StringComparison comparison = (options & FindOptions.MatchCase) != 0 ? StringComparison.Ordinal : StringComparison.OrdinalIgnoreCase;
			int found = (options & FindOptions.Reverse) != 0
				? content.LastIndexOf(text, Math.Min(start, content.Length - 1), comparison)
				: content.IndexOf(text, start, comparison);
			if (found >= 0 && (options & FindOptions.NoHighlight) == 0)
				Select(found, text.Length);
			return found;
		}

		/// <summary>Loads a file: rich text keeps its formatting, anything else is read as plain text.</summary>
		public void Load(string path, StreamType type)
		{
			LoadContent(File.ReadAllText(path), type == StreamType.PlainText);
		}

		/// <summary>Loads a string: rich text keeps its formatting, anything else is taken as plain text.</summary>
		public void Load(string data, StringStreamType type)
		{
			LoadContent(data, type == StringStreamType.PlainText);
		}

		/// <summary>Saves the content as plain text, or as rich text (the other formats).</summary>
		public void Save(out string data, StringStreamType type)
		{
			data = type == StringStreamType.PlainText ? CurrentText : BuildRtf();
		}

		/// <summary>Saves the content to a file as plain text, or as rich text (the other formats).</summary>
		public void Save(string path, StreamType type)
		{
			File.WriteAllText(path, type == StreamType.PlainText ? CurrentText : BuildRtf());
		}

		public new void Clear()
		{
			base.Clear();
			tables.tables.Clear();
			links.links.Clear();
			cachedText = null;
		}

		private void LoadContent(string data, bool plain)
		{
			tables.tables.Clear();
			links.links.Clear();
			if (!plain && data != null && data.StartsWith("{\\rtf"))
				Rtf = data;
			else
				Text = data;
			cachedText = null;
		}

		private struct CharFormat
		{
			public string FontName;
			public float Size;
			public FontStyle Style;
			public Color Fore;
			public Color Back;
			public int Offset;
		}

		private CharFormat FormatAt(int index)
		{
			Select(index, 1);
			Font font = SelectionFont != null ? SelectionFont : Font;
			CharFormat format = new CharFormat();
			format.FontName = font.Name;
			format.Size = font.SizeInPoints;
			format.Style = font.Style;
			format.Fore = SelectionColor;
			format.Back = SelectionBackColor.ToArgb() == defaultBackColor.ToArgb() || SelectionBackColor.ToArgb() == BackColor.ToArgb() ? Color.Empty : SelectionBackColor;
			format.Offset = SelectionCharOffset;
			return format;
		}

		/// <summary>Writes the text, its character formatting, tables and links as rich text.</summary>
		private string BuildRtf()
		{
			string text = CurrentText;
			int oldStart = SelectionStart;
			int oldLength = SelectionLength;
			ArrayList fonts = new ArrayList();
			ArrayList colors = new ArrayList();
			colors.Add(Color.Empty);
			StringBuilder body = new StringBuilder();
			try
			{
				CharFormat last = new CharFormat();
				bool first = true;
				for (int i = 0; i <= text.Length; i++)
				{
					foreach (Table table in tables.tables)
						if (table.Position == i)
							WriteTable(body, table);
					if (i == text.Length)
						break;
					foreach (HypertextLink link in links.links)
						if (link.Start - 1 == i)
							body.Append("{\\field{\\*\\fldinst HYPERLINK \"").Append(Escape(link.Target)).Append("\"}{\\fldrslt ");
					CharFormat format = FormatAt(i);
					if (first || !format.Equals(last))
					{
						body.Append(FormatCodes(format, fonts, colors));
						last = format;
						first = false;
					}
					char c = text[i];
					if (c == '\n')
						body.Append("\\par\n");
					else if (c != '\r')
						body.Append(Escape(c.ToString()));
					foreach (HypertextLink link in links.links)
						if (link.Start - 1 + link.Length - 1 == i)
							body.Append("}}");
				}
			}
			finally
			{
				Select(Math.Min(oldStart, TextLength), oldLength);
			}
			StringBuilder rtf = new StringBuilder("{\\rtf1\\ansi\\deff0{\\fonttbl");
			if (fonts.Count == 0)
				fonts.Add(Font.Name);
			for (int i = 0; i < fonts.Count; i++)
				rtf.Append("{\\f").Append(i).Append(' ').Append(Escape((string)fonts[i])).Append(";}");
			rtf.Append("}{\\colortbl;");
			for (int i = 1; i < colors.Count; i++)
			{
				Color color = (Color)colors[i];
				rtf.Append("\\red").Append(color.R).Append("\\green").Append(color.G).Append("\\blue").Append(color.B).Append(';');
			}
			rtf.Append("}\n").Append(body).Append("}");
			return rtf.ToString();
		}

		private static string FormatCodes(CharFormat format, ArrayList fonts, ArrayList colors)
		{
			if (!fonts.Contains(format.FontName))
				fonts.Add(format.FontName);
			StringBuilder codes = new StringBuilder("\\plain");
			codes.Append("\\f").Append(fonts.IndexOf(format.FontName));
			codes.Append("\\fs").Append((int)Math.Round(format.Size * 2));
			if ((format.Style & FontStyle.Bold) != 0)
				codes.Append("\\b");
			if ((format.Style & FontStyle.Italic) != 0)
				codes.Append("\\i");
			if ((format.Style & FontStyle.Underline) != 0)
				codes.Append("\\ul");
			if ((format.Style & FontStyle.Strikeout) != 0)
				codes.Append("\\strike");
			if (!format.Fore.IsEmpty)
				codes.Append("\\cf").Append(ColorIndex(format.Fore, colors));
			if (!format.Back.IsEmpty && format.Back.A != 0)
				codes.Append("\\highlight").Append(ColorIndex(format.Back, colors));
			if (format.Offset > 0)
				codes.Append("\\up").Append(format.Offset * 2);
			else if (format.Offset < 0)
				codes.Append("\\dn").Append(-format.Offset * 2);
			return codes.Append(' ').ToString();
		}

		private static int ColorIndex(Color color, ArrayList colors)
		{
			for (int i = 1; i < colors.Count; i++)
				if (((Color)colors[i]).ToArgb() == color.ToArgb())
					return i;
			colors.Add(color);
			return colors.Count - 1;
		}

		private static void WriteTable(StringBuilder rtf, Table table)
		{
			foreach (TableRow row in table.rows)
			{
				rtf.Append("\\trowd");
				int right = 0;
				foreach (TableCell cell in row.cells)
				{
					Border(rtf, "t", cell.CellFormat.TopBorderWidth);
					Border(rtf, "l", cell.CellFormat.LeftBorderWidth);
					Border(rtf, "b", cell.CellFormat.BottomBorderWidth);
					Border(rtf, "r", cell.CellFormat.RightBorderWidth);
					right += cell.Width > 0 ? cell.Width : 2000;
					rtf.Append("\\cellx").Append(right);
				}
				rtf.Append("\n\\pard\\intbl ");
				foreach (TableCell cell in row.cells)
					rtf.Append(Escape(cell.Text).Replace("\n", "\\line ")).Append("\\cell ");
				rtf.Append("\\row\n");
			}
			rtf.Append("\\pard ");
		}

		private static void Border(StringBuilder rtf, string side, int width)
		{
			if (width > 0)
				rtf.Append("\\clbrdr").Append(side).Append("\\brdrs\\brdrw").Append(width * 15);
		}

		private static string Escape(string text)
		{
			if (text == null)
				return string.Empty;
			StringBuilder escaped = new StringBuilder(text.Length);
			foreach (char c in text)
			{
				if (c == '\\' || c == '{' || c == '}')
					escaped.Append('\\').Append(c);
				else if (c == '\t')
					escaped.Append("\\tab ");
				else if (c == '\f')
					escaped.Append("\\page ");
				else if (c == '\r')
					continue;
				else if (c > 127)
					escaped.Append("\\u").Append(((int)(short)c).ToString(CultureInfo.InvariantCulture)).Append('?');
				else
					escaped.Append(c);
			}
			return escaped.ToString();
		}
	}
}
