// Stands in for the text control library (TXTextControl): the selection and its formatting. A selection of a text
// control reads and writes the control's selected text and formatting; one made on its own keeps the formatting it is
// given (a snapshot).
using System;
using System.Drawing;

namespace TXTextControl
{
	public partial class ParagraphFormat
	{
		public int LeftIndent { get; set; }
		public int Alignment { get; set; }
	}

	public partial class ListFormat
	{
		public int Type { get; set; }
	}

	public partial class Selection
	{
		private readonly TextControl owner;
		private string text = string.Empty;
		private int start;
		private int length;
		private string fontName = "Arial";
		private int fontSize = 10;
		private bool bold;
		private bool italic;
		private bool strikeout;
		private FontUnderlineStyle underline;
		private Color foreColor = Color.Black;
		private Color textBackColor = Color.Empty;
		private int baseline;

		public Selection()
		{
		}

		internal Selection(TextControl owner)
		{
			this.owner = owner;
		}

		public string FormattingStyle { get; set; }
		public ListFormat ListFormat { get; set; } = new ListFormat();

		public ParagraphFormat ParagraphFormat
		{
			get { return owner != null ? owner.ParagraphFormat : paragraphFormat; }
			set
			{
				if (owner != null)
					owner.ParagraphFormat = value;
				else
					paragraphFormat = value;
			}
		}
		private ParagraphFormat paragraphFormat = new ParagraphFormat();

		/// <summary>Zero-based position of the selection.</summary>
		public int Start
		{
			get { return owner != null ? owner.SelectionStart : start; }
			set
			{
				if (owner != null)
					owner.SelectionStart = Math.Max(0, Math.Min(value, owner.TextLength));
				else
					start = value;
			}
		}

		public int Length
		{
			get { return owner != null ? owner.SelectionLength : length; }
			set
			{
				if (owner != null)
					owner.SelectionLength = Math.Max(0, value);
				else
					length = value;
			}
		}

		/// <summary>The selected text; setting it replaces the selection and puts the caret after the new text.</summary>
		public string Text
		{
			get { return owner != null ? owner.SelectedText : text; }
			set
			{
				if (owner != null)
					owner.ReplaceSelection(value == null ? string.Empty : value);
				else
					text = value;
			}
		}

		public string FontName
		{
			get { return owner != null ? CurrentFont().Name : fontName; }
			set
			{
				if (owner != null)
					SetFont(value, CurrentFont().Size, CurrentFont().Style);
				else
					fontName = value;
			}
		}

		/// <summary>The font size in points.</summary>
		public int FontSize
		{
			get { return owner != null ? (int)Math.Round(CurrentFont().SizeInPoints) : fontSize; }
			set
			{
				if (owner != null)
					SetFont(CurrentFont().Name, Math.Max(1, value), CurrentFont().Style);
				else
					fontSize = value;
			}
		}

		public bool Bold
		{
			get { return owner != null ? CurrentFont().Bold : bold; }
			set
			{
				if (owner != null)
					SetStyle(FontStyle.Bold, value);
				else
					bold = value;
			}
		}

		public bool Italic
		{
			get { return owner != null ? CurrentFont().Italic : italic; }
			set
			{
				if (owner != null)
					SetStyle(FontStyle.Italic, value);
				else
					italic = value;
			}
		}

		public bool Strikeout
		{
			get { return owner != null ? CurrentFont().Strikeout : strikeout; }
			set
			{
				if (owner != null)
					SetStyle(FontStyle.Strikeout, value);
				else
					strikeout = value;
			}
		}

		public FontUnderlineStyle Underline
		{
			get
			{
				if (owner != null)
					return CurrentFont().Underline ? FontUnderlineStyle.Single : FontUnderlineStyle.None;
				return underline;
			}
			set
			{
				if (owner != null)
					SetStyle(FontStyle.Underline, value != FontUnderlineStyle.None);
				else
					underline = value;
			}
		}

		public Color ForeColor
		{
			get { return owner != null ? owner.SelectionColor : foreColor; }
			set
			{
				if (owner != null)
					owner.SelectionColor = value;
				else
					foreColor = value;
			}
		}

		public Color TextBackColor
		{
			get { return owner != null ? owner.SelectionBackColor : textBackColor; }
			set
			{
				if (owner != null)
					owner.SelectionBackColor = value;
				else
					textBackColor = value;
			}
		}

		/// <summary>Raise (positive) or lower (negative) of the text from the base line.</summary>
		public int Baseline
		{
			get { return owner != null ? owner.SelectionCharOffset : baseline; }
			set
			{
				if (owner != null)
					owner.SelectionCharOffset = value;
				else
					baseline = value;
			}
		}

		/// <summary>Puts text of the given format in place of the selection (rich text keeps its formatting).</summary>
		public void Load(string data, StringStreamType type)
		{
			if (owner == null)
			{
				text = data;
				return;
			}
			owner.InsertAtSelection(data, type == StringStreamType.PlainText);
		}

		private Font CurrentFont()
		{
			Font font = owner.SelectionFont;
			return font != null ? font : owner.Font;
		}

		private void SetStyle(FontStyle style, bool on)
		{
			Font font = CurrentFont();
			SetFont(font.Name, font.SizeInPoints, on ? font.Style | style : font.Style & ~style);
		}

		private void SetFont(string name, float size, FontStyle style)
		{
			owner.SelectionFont = new Font(name, size, style, GraphicsUnit.Point);
		}
	}
}
