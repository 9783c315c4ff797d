// Stands in for the text control library (TXTextControl): the characters of the text and the hypertext links in it.
using System;
using System.Collections;

namespace TXTextControl
{
	public partial class TextChar
	{
		internal TextChar(char c, int number)
		{
			Char = c;
			Number = number;
		}

		public char Char { get; private set; }

		/// <summary>One-based number of the character in the text.</summary>
		public int Number { get; private set; }
	}

	/// <summary>The characters of the text, numbered from one.</summary>
	public partial class TextCharCollection : IEnumerable
	{
		private readonly TextControl owner;

		internal TextCharCollection(TextControl owner)
		{
			this.owner = owner;
		}

		public int Count
		{
			get { return owner.CurrentText.Length; }
		}

		public TextChar this[int number]
		{
			get { return new TextChar(owner.CurrentText[number - 1], number); }
		}

		public IEnumerator GetEnumerator()
		{
			string text = owner.CurrentText;
			ArrayList chars = new ArrayList(text.Length);
			for (int i = 0; i < text.Length; i++)
				chars.Add(new TextChar(text[i], i + 1));
			return chars.GetEnumerator();
		}
	}

	public partial class HypertextLink
	{
		public HypertextLink(string text, string target)
		{
			Text = text;
			Target = target;
		}

		public string Text { get; set; }
		public string Target { get; set; }

		/// <summary>One-based number of the link's first character.</summary>
		public int Start { get; internal set; }

		public int Length
		{
			get { return Text == null ? 0 : Text.Length; }
		}

		public int ID { get; set; }
		public bool Deleteable { get; set; }
		public bool DoubledInputPosition { get; set; }
		public bool Editable { get; set; }
		public bool ShowActivated { get; set; }
	}

	/// <summary>The position where typed text goes in.</summary>
	public partial class InputPosition
	{
		public InputPosition(int textPosition)
		{
			TextPosition = textPosition;
		}

		/// <summary>Zero-based text position.</summary>
		public int TextPosition { get; private set; }
	}

	public partial class HypertextLinkEventArgs : EventArgs
	{
		public HypertextLinkEventArgs(HypertextLink link)
		{
			HypertextLink = link;
		}

		public HypertextLink HypertextLink { get; private set; }
	}

	public delegate void HypertextLinkEventHandler(object sender, HypertextLinkEventArgs e);

	public partial class HypertextLinkCollection : IEnumerable
	{
		private readonly TextControl owner;
		internal readonly ArrayList links = new ArrayList();

		internal HypertextLinkCollection(TextControl owner)
		{
			this.owner = owner;
		}

		public int Count
		{
			get { return links.Count; }
		}

		/// <summary>Puts the link's text in place of the selection and records the link there.</summary>
		public bool Add(HypertextLink link)
		{
			int position = owner.SelectionStart;
			owner.ReplaceSelection(link.Text);
			link.Start = position + 1;
			links.Add(link);
			return true;
		}

		/// <summary>Gets the link at the caret, or null.</summary>
		public HypertextLink GetItem()
		{
			return owner.LinkAt(owner.SelectionStart);
		}

		/// <summary>Forgets the link (its text stays).</summary>
		public void Remove(HypertextLink link)
		{
			links.Remove(link);
		}

		public IEnumerator GetEnumerator()
		{
			return ((ArrayList)links.Clone()).GetEnumerator();
		}
	}
}
