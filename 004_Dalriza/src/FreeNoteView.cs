using System;
using System.Drawing;
using Dalriza.SDB;
using Dalriza.SDB.Diagram;
using Dalriza.SDB.Sequence;

/// <summary>
/// The view of a freely placed note: its text in a box at the right of the body.
/// </summary>
public class FreeNoteView : FlowElementUI
{
	private ContentRenderer m_text;

	public FreeNoteView()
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
	/// The text's format: in a box with a border and a light fill.
	/// </summary>
	protected virtual ContentLayout TextLayout
	{
		get
		{
			ContentLayout layout = ResolvedAppearance.TextAppearance.Clone();
			layout.BoxStyle = TextBoxStyle.Rectangle;
			if (layout.Border.IsNull)
				layout.Border = new LineStyle(Color.Black, 1f);
			if (layout.Fill.IsEmpty)
				layout.Fill = new DiagramColor(Color.LightYellow);
			return layout;
		}
	}

	public override Rectangle ComputeContentRectangle(Rectangle parent)
	{
		if (m_text == null)
			return Rectangle.Empty;
		Rectangle text = m_text.Layout(TextLayout, -1);
		return new Rectangle(parent.Right - text.Width - DefaultMargin, 0, text.Width, text.Height);
	}

	/// <summary>
	/// A free note stands beside its anchor's view (at the body's top right without one).
	/// </summary>
	public override void PerformFixedLayout(Rectangle parent, Point location)
	{
		Rectangle content = ComputeContentRectangle(parent);
		FreeNote note = Element as FreeNote;
		int top = parent.Top + DefaultMargin;
		if (note != null && note.Anchor != null && DiagramUI != null)
		{
			DiagramElementUI anchor = DiagramUI.GetMatchingElementUI(note.Anchor);
			if (anchor != null)
				top = anchor.DiagramRectangle.Top;
		}
		content.Offset(0, top);
		DiagramRectangle = content;
	}

	/// <summary>
	/// At the note's right or bottom edge the pointer resizes its box (BoxResizer); elsewhere it moves the note.
	/// </summary>
	public override IDragDropHandler GetDragEffect(DragContext info, Point p, bool copy)
	{
		Rectangle box = DiagramRectangle;
		bool east = p.X >= box.Right - DefaultMargin;
		bool south = p.Y >= box.Bottom - DefaultMargin;
		FreeNote note = Element as FreeNote;
		if ((!east && !south) || note == null)
			return base.GetDragEffect(info, p, copy);
		BoxConnector edge = !south ? BoxConnector.East : (east ? BoxConnector.SouthEast : BoxConnector.South);
		return new BoxResizer((DiagramView2)info, note, note.AppearanceStyle.TextAppearance, box.Size, edge);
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
