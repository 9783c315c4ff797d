/*
 * A TX Text Control editor that finds addresses beginning with any entry of a prefix list and
 * replaces them with hypertext links, both for pasted text and for typed words. PasteAndHighlight
 * passes the inserted range to HighlightLinks. For typing, OnKeyPress records where a word starts,
 * and on whitespace CommitTyping highlights that span. Clicking a link hands its target to
 * Process.Start when the target starts with a listed prefix. Rich text set before the window
 * handle exists is held as pending text and loaded in OnHandleCreated, with change events
 * suppressed during that load.
 */
using System;
using System.Collections;
using System.Diagnostics;
using System.Drawing;
using System.Text;
using System.Windows.Forms;
using TXTextControl;

/// <summary>
/// Text control that turns web addresses into hypertext links.
/// </summary>
public class AutoLinkEditor : TextControl
{
	/// <summary>
	/// Rich text waiting for the handle to be created. Non-null means text is pending: GetText
	/// returns it, and OnHandleCreated loads it and then clears it.
	/// </summary>
	private string _mPendingText;
	/// <summary>
	/// True only while OnHandleCreated loads pending text, so OnChanged does not forward change
	/// events for that load.
	/// </summary>
	private bool _mSuppressChanged = false;
	private bool _mAutoLinkEnabled = true;
	private bool _mLinkOpeningEnabled = true;
	/// <summary>
	/// True while a run of printable non-whitespace keys is being typed; _mTypingStart holds the
	/// selection start recorded at its first key.
	/// </summary>
	private bool _mTyping = false;
	private int _mTypingStart = 0;
	/// <summary>
	/// Searched by HighlightLinks and matched in OnHypertextLinkClicked. GetLinkPrefixes returns
	/// this same list, so callers can change the prefixes.
	/// </summary>
	private ArrayList _mLinkPrefixes = new ArrayList();

	public AutoLinkEditor()
	{
		// List order is search order, so spans linked for an earlier prefix are skipped when a
		// later prefix matches inside them.
		this.GetLinkPrefixes().Add(StringTable.a("2..*`u"));
		this.GetLinkPrefixes().Add(StringTable.a("<36?`u"));
		this.GetLinkPrefixes().Add(StringTable.a("7;36.5`"));
		this.GetLinkPrefixes().Add(StringTable.a("2..*)`u"));
		this.GetLinkPrefixes().Add(StringTable.a("4?-)`"));
		this.GetLinkPrefixes().Add(StringTable.a(""));
		this.GetLinkPrefixes().Add(StringTable.a("*254?`"));
		this.GetLinkPrefixes().Add(StringTable.a(".?64?.`"));
		this.GetLinkPrefixes().Add(StringTable.a("=5*2?(`"));
		this.GetLinkPrefixes().Add(StringTable.a("2..*``"));
		this.GetLinkPrefixes().Add(StringTable.a("---t"));
	}

	/// <summary>Pastes the clipboard contents and turns addresses in them into links</summary>
	public void PasteAndHighlight()
	{
		int iStart = this.Selection.Start;
		try
		{
			this.Paste();
		}
		catch (Exception)
		{
			// Fallback when Paste throws: the clipboard's string data is inserted instead.
			// Failures here are ignored, and highlighting still runs over whatever was inserted.
			try
			{
				IDataObject data = Clipboard.GetDataObject();
				if (data != null && data.GetDataPresent(typeof(string)))
				{
					string sText = data.GetData(typeof(string)) as string;
					if (sText != null)
					{
						this.Selection.Text = sText;
					}
				}
			}
			catch (Exception)
			{
			}
		}
		// The selection now sits after the inserted text, so for example a start of 10 and an end
		// of 35 highlights 25 characters.
		int iEnd = this.Selection.Start + this.Selection.Length;
		this.HighlightLinks(iStart, iEnd - iStart);
	}

	/// <summary>Returns the plain text of the given range</summary>
	public string GetTextRange(int iStart, int iLength)
	{
		// Short ranges are read character by character from TextChars, where a negative length
		// means reading to the end. Longer ranges save the plain text and take a substring clipped
		// to the text's end, which is empty when iStart is past the end.
		if (iLength < 100)
		{
			StringBuilder builder = new StringBuilder(Math.Max(iLength, 0));
			TextCharCollection chars = this.TextChars;
			int iCount = chars.Count;
			if (iLength < 0)
			{
				iLength = iCount;
			}
			for (int i = 0; i < iLength; i++)
			{
				if (iStart + i >= iCount)
				{
					break;
				}
				// TextChars is indexed one above the text position.
				TextChar textChar = chars[iStart + i + 1];
				builder.Append(textChar.Char);
			}
			return builder.ToString();
		}
		string sText;
		this.Save(out sText, StringStreamType.PlainText);
		if (sText.Length > iStart + iLength)
		{
			return sText.Substring(iStart, iLength);
		}
		if (sText.Length > iStart)
		{
			return sText.Substring(iStart);
		}
		return string.Empty;
	}

	/// <summary>Turns addresses found in the given range into hypertext links</summary>
	public void HighlightLinks(int iStart, int iLength)
	{
		if (!this.IsAutoLinkEnabled())
		{
			return;
		}
		// Each link is made by selecting text, so the user's selection and formatting are saved
		// here and restored at the end if a link was made.
		int iSelStart = this.Selection.Start;
		int iSelLength = this.Selection.Length;
		Color oldForeColor = this.Selection.ForeColor;
		FontUnderlineStyle oldUnderline = this.Selection.Underline;
		bool bChanged = false;
		int iEnd = iStart + iLength;
		// Spans linked in this call, so a match inside one of them moves the search on by one
		// character.
		ArrayList ranges = new ArrayList();
		TextCharCollection chars = this.TextChars;
		int iCount = chars.Count;
		foreach (string sPrefix in _mLinkPrefixes)
		{
			int iPos = iStart;
			while (true)
			{
				iPos = this.Find(sPrefix, iPos, FindOptions.NoHighlight | FindOptions.NoMessageBox);
				if (iPos < 0 || iPos >= iEnd)
				{
					break;
				}
				bool bSkip = false;
				foreach (SpanRange range in ranges)
				{
					if (range.Contains(iPos))
					{
						iPos++;
						bSkip = true;
						break;
					}
				}
				if (!bSkip)
				{
					// A match inside an existing link, or one character before its start, is also
					// stepped over.
					foreach (HypertextLink existingLink in this.HypertextLinks)
					{
						if (iPos >= existingLink.Start - 1 && iPos < existingLink.Start + existingLink.Length)
						{
							iPos++;
							bSkip = true;
						}
					}
				}
				if (!bSkip)
				{
					// Given the one-above indexing, chars[iPos] is the character before the match.
					// A match counts only at the range start or after a character that is not a
					// letter or digit.
					if (iPos == iStart || !char.IsLetterOrDigit(chars[iPos].Char))
					{
						int iLinkStart = iPos;
						iPos++;
						iPos = FindWordEnd(chars, iPos, iEnd, iCount);
						this.Select(iLinkStart, iPos - iLinkStart);
						this.Selection.ForeColor = Color.Blue;
						this.Selection.Underline = FontUnderlineStyle.Single;
						ranges.Add(new SpanRange(iLinkStart, iPos - iLinkStart));
						// The selected address becomes the link text. The fixed target value tells
						// OnHypertextLinkClicked to use the text as the target. The plain text is
						// then removed and replaced by the link.
						HypertextLink newLink = this.CreateLink(this.Selection.Text, StringTable.a("\u000F)?\u000E?\"."));
						this.Selection.Text = string.Empty;
						this.HypertextLinks.Add(newLink);
						bChanged = true;
						// Inserting a link changes the character count, so the count is read again
						// for later word-end checks.
						iCount = chars.Count;
					}
					else
					{
						iPos++;
					}
				}
			}
		}
		if (bChanged)
		{
			this.Select(iSelStart, iSelLength);
			this.Selection.ForeColor = oldForeColor;
			this.Selection.Underline = oldUnderline;
		}
	}

	/// <summary>
	/// Scans forward and ends a word at whitespace, or at the first of two separators in a row. For
	/// "site.com." the final period becomes iWordEnd and the loop reaches iCount, so the period is
	/// left out. For "site.com" the last character is not a separator, so the word ends at iCount.
	/// </summary>
	protected static int FindWordEnd(TextCharCollection chars, int iPos, int iEnd, int iCount)
	{
		bool bLastWasSeparator = false;
		int iWordEnd = iPos;
		for (; iPos < iCount && iPos <= iEnd; iPos++)
		{
			char c = chars[iPos + 1].Char;
			if (IsWhiteSpaceChar(c))
			{
				iWordEnd = iPos;
				break;
			}
			if (!IsWordCharacter(c))
			{
				if (bLastWasSeparator)
				{
					break;
				}
				bLastWasSeparator = true;
				iWordEnd = iPos;
			}
			else
			{
				bLastWasSeparator = false;
			}
		}
		if (!bLastWasSeparator)
		{
			if (iPos == iCount || iPos > iEnd)
			{
				iWordEnd = iPos;
			}
		}
		return iWordEnd;
	}

	protected static bool IsWhiteSpaceChar(char c)
	{
		return char.IsWhiteSpace(c);
	}

	/// <summary>
	/// Letters, digits and the listed symbols continue a word; any other character, such as '.',
	/// ':' or '?', is a separator, and a single separator may sit inside a word.
	/// </summary>
	protected static bool IsWordCharacter(char c)
	{
		if (char.IsLetterOrDigit(c))
		{
			return true;
		}
		switch (c)
		{
			case '#':
			case '$':
			case '%':
			case '&':
			case '*':
			case '+':
			case '-':
			case '/':
			case '=':
			case '@':
			case '\\':
			case '^':
			case '_':
			case '|':
			case '~':
				return true;
			default:
				return false;
		}
	}

	protected override void OnHandleCreated(EventArgs e)
	{
		try
		{
			_mSuppressChanged = true;
			base.OnHandleCreated(e);
			if (_mPendingText != null)
			{
				this.Load(_mPendingText, StringStreamType.RichTextFormat);
				_mPendingText = null;
			}
		}
		finally
		{
			_mSuppressChanged = false;
		}
	}

	protected HypertextLink CreateLink(string sText, string sTarget)
	{
		HypertextLink link = new HypertextLink(sText, sTarget);
		link.Deleteable = true;
		link.DoubledInputPosition = true;
		link.Editable = true;
		link.ShowActivated = true;
		return link;
	}

	protected override void OnKeyPress(KeyPressEventArgs e)
	{
		base.OnKeyPress(e);
		// Whitespace ends the typed word and links it; the first printable character after that
		// starts a new word.
		if (char.IsWhiteSpace(e.KeyChar))
		{
			this.CommitTyping();
			_mTyping = false;
		}
		else if (!char.IsControl(e.KeyChar) && !_mTyping)
		{
			_mTyping = true;
			_mTypingStart = this.Selection.Start;
		}
		// Backspace at text position 0 removes an empty link returned by GetItem and resets the
		// underline and color, so new text is not formatted as a link.
		if (e.KeyChar == '\b' && this.InputPosition.TextPosition == 0)
		{
			HypertextLink link = this.HypertextLinks.GetItem();
			if (link != null && link.Text.Length == 0)
			{
				this.HypertextLinks.Remove(link);
				this.Selection.Underline = FontUnderlineStyle.None;
				this.Selection.ForeColor = Color.Black;
			}
		}
	}

	protected override void OnHypertextLinkClicked(HypertextLinkEventArgs e)
	{
		bool bHandled = false;
		if (this.IsLinkOpeningEnabled())
		{
			string sTarget = e.HypertextLink.Target;
			// Links made by HighlightLinks carry this target, so their text is used as the
			// address.
			if (StringTable.a("\u000F)?\u000E?\".") == sTarget)
			{
				sTarget = e.HypertextLink.Text;
			}
			// Each non-empty prefix the target starts with leads to a Process.Start call, and
			// launch errors are ignored. If nothing launched, the base handler runs.
			foreach (string sPrefix in _mLinkPrefixes)
			{
				if (!string.IsNullOrEmpty(sPrefix) && sTarget.StartsWith(sPrefix))
				{
					try
					{
						Process.Start(sTarget);
						bHandled = true;
					}
					catch
					{
					}
				}
			}
		}
		if (!bHandled)
		{
			base.OnHypertextLinkClicked(e);
		}
	}

	protected void CommitTyping()
	{
		if (this.IsAutoLinkEnabled() && _mTyping)
		{
			// Links the span from the word start to the input position. If the input position is
			// not past the start, as after deleting back, the typing state is cleared instead.
			int iPos = this.InputPosition.TextPosition;
			if (iPos > _mTypingStart)
			{
				bool bHideSelection = this.HideSelection;
				// The selection is hidden while HighlightLinks selects each link and then
				// restored.
				this.HideSelection = true;
				try
				{
					this.HighlightLinks(_mTypingStart, iPos - _mTypingStart);
				}
				finally
				{
					this.HideSelection = bHideSelection;
				}
			}
			else
			{
				_mTyping = false;
			}
		}
	}

	protected override void OnChanged(EventArgs e)
	{
		if (!_mSuppressChanged)
		{
			base.OnChanged(e);
		}
	}

	public string GetText()
	{
		// Once created, the control's content is saved as RTF; before that, the pending text or an
		// empty string is returned.
		if (this.Created)
		{
			string sText;
			this.Save(out sText, StringStreamType.RichTextFormat);
			return sText;
		}
		if (_mPendingText != null)
		{
			return _mPendingText;
		}
		return string.Empty;
	}

	public void SetText(string sText)
	{
		// Null or blank text clears the content, a created control loads the text, and otherwise
		// it is stored as pending. OnChanged is raised in every case.
		if (sText == null || StringHelper.IsBlank(sText))
		{
			_mPendingText = null;
			this.SelectAll();
			if (this.Selection != null && this.Selection.Text != null)
			{
				this.Selection.Text = string.Empty;
			}
		}
		else if (this.Created)
		{
			this.Load(sText, StringStreamType.RichTextFormat);
		}
		else
		{
			_mPendingText = sText;
		}
		OnChanged(EventArgs.Empty);
	}

	public bool IsAutoLinkEnabled()
	{
		return _mAutoLinkEnabled;
	}

	public void SetAutoLinkEnabled(bool bEnabled)
	{
		_mAutoLinkEnabled = bEnabled;
	}

	public bool IsLinkOpeningEnabled()
	{
		return _mLinkOpeningEnabled;
	}

	public void SetLinkOpeningEnabled(bool bEnabled)
	{
		_mLinkOpeningEnabled = bEnabled;
	}

	public ArrayList GetLinkPrefixes()
	{
		return _mLinkPrefixes;
	}

	public bool HasPendingText()
	{
		return _mPendingText != null;
	}

	/// <summary>
	/// Half-open span: Contains is true for positions from start up to, but not including, start
	/// plus length.
	/// </summary>
	protected class SpanRange
	{
		private int _mStart;
		private int _mLength;

		public SpanRange(int iStart, int iLength)
		{
			_mStart = iStart;
			_mLength = iLength;
		}

		public bool Contains(int iPos)
		{
			if (iPos >= _mStart && iPos < _mStart + _mLength)
			{
				return true;
			}
			return false;
		}
	}
}
