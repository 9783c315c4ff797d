// Stand-in for the control suite's masked edit library (Infragistics.Win.UltraWinMaskedEdit):
// the mask modes, a parsed input mask that places a text into its mask, the masked editor's
// key action mappings and its invalid-input event arguments.
using System;
using System.Collections.Generic;
using System.Text;

namespace Infragistics.Win.UltraWinMaskedEdit
{
	/// <summary>How a masked text is given: bare characters, with literals, with prompts, or both.</summary>
	public enum MaskMode { Raw = 0, IncludeLiterals, IncludePromptChars, IncludeBoth, IncludeLiteralsWithPadding }

	/// <summary>An input mask split into positions: each one a literal or a class of characters.
	/// Mask characters: # digit, 9 digit or space, A/a letter or digit, &amp;/C any character,
	/// ?/L letter, \ makes the next character a literal; anything else is a literal.</summary>
	public partial class ParsedMask
	{
		private readonly string mask;
		private readonly List<char> classes = new List<char>();
		private readonly List<bool> literal = new List<bool>();

		public ParsedMask(string mask)
		{
			this.mask = mask ?? string.Empty;
			for (int i = 0; i < this.mask.Length; i++)
			{
				char c = this.mask[i];
				if (c == '\\' && i + 1 < this.mask.Length)
				{
					this.classes.Add(this.mask[++i]);
					this.literal.Add(true);
				}
				else
				{
					this.classes.Add(c);
					this.literal.Add("#9Aa&C?L".IndexOf(c) < 0);
				}
			}
		}

		public string Mask { get { return this.mask; } }

		private static bool Accepts(char cls, char c)
		{
			switch (cls)
			{
				case '#': return char.IsDigit(c) || c == '+' || c == '-';
				case '9': return char.IsDigit(c) || c == ' ';
				case 'A':
				case 'a': return char.IsLetterOrDigit(c);
				case '?':
				case 'L': return char.IsLetter(c);
				default: return true;
			}
		}

		/// <summary>Places the text's characters into the mask's positions in order (literals in the
		/// text that match the mask are taken as such) and returns the text in the mode asked for;
		/// matchedCount tells how many characters of the text found a place.</summary>
		public string ApplyMask(string text, MaskMode maskMode, char promptChar, char padChar, ref int matchedCount)
		{
			matchedCount = 0;
			text = text ?? string.Empty;
			StringBuilder result = new StringBuilder();
			int t = 0;
			for (int p = 0; p < this.classes.Count; p++)
			{
				char cls = this.classes[p];
				if (this.literal[p])
				{
					if (t < text.Length && text[t] == cls)
					{
						t++;
						matchedCount++;
					}
					if (maskMode != MaskMode.Raw && maskMode != MaskMode.IncludePromptChars)
						result.Append(cls);
					continue;
				}
				if (t < text.Length && Accepts(cls, text[t]))
				{
					result.Append(text[t]);
					t++;
					matchedCount++;
				}
				else if (maskMode == MaskMode.IncludePromptChars || maskMode == MaskMode.IncludeBoth)
					result.Append(promptChar);
				else if (maskMode == MaskMode.IncludeLiteralsWithPadding)
					result.Append(padChar);
			}
			return result.ToString();
		}
	}

	/// <summary>The masked editor's key mappings.</summary>
	public partial class KeyActionMappings : KeyActionMappingsBase
	{
		public KeyActionMappings() : base(10) { }

		public new KeyActionMapping this[int index] { get { return (KeyActionMapping)base[index]; } }
	}

	public partial class KeyActionMapping : KeyActionMappingBase
	{
		public KeyActionMapping(System.Windows.Forms.Keys keyCode, Enum actionCode, Enum stateDisallowed, Enum stateRequired, SpecialKeys specialKeysDisallowed, SpecialKeys specialKeysRequired)
			: base(keyCode, actionCode, stateDisallowed, stateRequired, specialKeysDisallowed, specialKeysRequired) { }
	}

	public delegate void InvalidCharEventHandler(object sender, InvalidCharEventArgs e);

	public partial class InvalidCharEventArgs : EventArgs
	{
		private readonly char c;
		private readonly char displayChar;

		public InvalidCharEventArgs(char c) : this(c, c) { }

		public InvalidCharEventArgs(char c, char displayChar)
		{
			this.c = c;
			this.displayChar = displayChar;
		}

		public char Char { get { return this.c; } }
		public char DisplayChar { get { return this.displayChar; } }
		public bool Beep { get; set; }
	}

	public delegate void InvalidOperationEventHandler(object sender, InvalidOperationEventArgs e);

	public partial class InvalidOperationEventArgs : EventArgs
	{
		private readonly string message;

		public InvalidOperationEventArgs(string message) { this.message = message; }

		public string Message { get { return this.message; } }
		public bool Beep { get; set; }
	}
}

namespace Infragistics.Win
{
	/// <summary>What was wrong with a masked input: the text the mask refused and where it starts.</summary>
	public partial class MaskErrorInfo
	{
		private readonly string invalidText;
		private readonly int startPosition;

		public MaskErrorInfo(string invalidText, int startPosition)
		{
			this.invalidText = invalidText;
			this.startPosition = startPosition;
		}

		public string InvalidText { get { return this.invalidText; } }
		public int StartPosition { get { return this.startPosition; } }

		/// <summary>Set to True to keep the error from beeping.</summary>
		public bool CancelBeep { get; set; }
	}
}
