// Stands in for the text control library (TXTextControl): the enumerations the program names.
using System;

namespace TXTextControl
{
	public enum StreamType
	{
		InternalFormat,
		InternalUnicodeFormat,
		RichTextFormat,
		PlainText,
		HTMLFormat,
	}

	public enum StringStreamType
	{
		InternalFormat,
		InternalUnicodeFormat,
		RichTextFormat,
		PlainText,
		HTMLFormat,
	}

	[Flags]
	public enum FindOptions
	{
		None			= 0,
		MatchCase		= 1,
		Reverse			= 2,
		NoMessageBox	= 4,
		NoHighlight		= 8,
		MatchWholeWord	= 16,
	}

	public enum FontUnderlineStyle
	{
		None,
		Single,
		Doubled,
		Dotted,
	}

	public enum TableAddPosition
	{
		Before,
		After,
	}
}
