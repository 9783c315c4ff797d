using System;
using System.Drawing;
using Dalriza.SDB;
using Dalriza.SDB.Sequence;

/// <summary>
/// The view of a plain text line in the body: its text centred across the body.
/// </summary>
public class SimpleElementUI : TextElementView
{
	public SimpleElementUI()
	{
	}

	/// <summary>
	/// The text's format: centred, no box.
	/// </summary>
	protected override ContentLayout TextLayout
	{
		get
		{
			ContentLayout layout = base.TextLayout;
			if (layout.HorizontalAlignment == HAlign.Default)
				layout.HorizontalAlignment = HAlign.Center;
			return layout;
		}
	}

	protected override Rectangle PlaceText(Rectangle parent, Rectangle text)
	{
		return new Rectangle(parent.Left + Math.Max(0, (parent.Width - text.Width) / 2), 0, text.Width, text.Height);
	}
}
