using System;
using System.Drawing;
using Dalriza.SDB;
using Dalriza.SDB.Sequence;

/// <summary>
/// The view of a frame across the body: a rectangle the width of the body with its name at its top left corner.
/// </summary>
public class FrameElementView : FlowElementUI
{
	private ContentRenderer m_text;

	public FrameElementView()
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
	/// The text's format: at the top left corner of the frame.
	/// </summary>
	protected virtual ContentLayout TextLayout
	{
		get
		{
			ContentLayout layout = ResolvedAppearance.TextAppearance.Clone();
			return layout;
		}
	}

	public override Rectangle ComputeContentRectangle(Rectangle parent)
	{
		if (m_text == null)
			return Rectangle.Empty;
		Rectangle text = m_text.Layout(TextLayout, -1);
		int margin = Diagram.PerformDUScaling(DU.Six, true);
		return new Rectangle(parent.Left + margin, 0, Math.Max(text.Width, parent.Width - 2 * margin), text.Height + 2 * margin);
	}

	public override void PositionElements()
	{
		base.PositionElements();
		if (m_text != null)
			m_text.MoveTo(new Point(DiagramRectangle.Left + 2, DiagramRectangle.Top + 2));
	}

	public override void Draw(Graphics graphics, Rectangle clippingRect)
	{
		base.Draw(graphics, clippingRect);
		if (m_text == null)
			return;
		using (Pen pen = new Pen(Color.Black))
			graphics.DrawRectangle(pen, DiagramRectangle);
		m_text.Paint(graphics, TextLayout);
		if (IsSelected)
			m_text.DrawBorder(graphics, DefaultMargin, DropIndicatorColor);
	}
}
