using System;
using System.Drawing;
using Dalriza.SDB;
using Dalriza.SDB.Sequence;

/// <summary>
/// The view of a plain text line in the body: its text centred across the body.
/// </summary>
public class SimpleElementUI : FlowElementUI
{
	private ContentRenderer m_text;

	public SimpleElementUI()
	{
	}

	public override void Update(ModelUpdateEventType updateType)
	{
		base.Update(updateType);
		if (Diagram == null)
			return;
		if (m_text == null || updateType >= ModelUpdateEventType.ModelChange)
			m_text = Diagram.CreateElementUI(string.Empty, this) as ContentRenderer;
		if (m_text != null)
		{
			m_text.Update(updateType);
			m_text.Text = Element == null ? string.Empty : Element.Text;
		}
	}

	/// <summary>
	/// The text's format: centred, no box.
	/// </summary>
	protected virtual ContentLayout TextLayout
	{
		get
		{
			ContentLayout layout = ResolvedAppearance.TextAppearance.Clone();
			if (layout.HorizontalAlignment == HAlign.Default)
				layout.HorizontalAlignment = HAlign.Center;
			return layout;
		}
	}

	public override Rectangle ComputeContentRectangle(Rectangle parent)
	{
		if (m_text == null)
			return Rectangle.Empty;
		Rectangle text = m_text.Layout(TextLayout, -1);
		return new Rectangle(parent.Left + Math.Max(0, (parent.Width - text.Width) / 2), 0, text.Width, text.Height);
	}

	public override void PositionElements()
	{
		base.PositionElements();
		if (m_text != null)
			m_text.MoveTo(DiagramRectangle.Location);
	}

	public override void Draw(Graphics graphics, Rectangle clippingRect)
	{
		base.Draw(graphics, clippingRect);
		if (m_text == null)
			return;
		m_text.Paint(graphics, TextLayout);
		if (IsSelected)
			m_text.DrawBorder(graphics, DefaultMargin, DropIndicatorColor);
	}
}
