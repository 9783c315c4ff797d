using System;
using System.Collections;
using System.Drawing;
using System.Drawing.Drawing2D;
using Dalriza.SDB;
using Dalriza.SDB.Sequence;

/// <summary>
/// The view of a message that runs from one lifeline to another: its text above a line between
/// the two lifelines, with the message's end point symbols at the line's ends.
/// </summary>
public class EndpointElement : GuidelinedElementUI
{
	private Lifeline2 m_source;
	private Lifeline2 m_target;
	private ContentRenderer m_label;
	private Size m_labelSize;
	private int m_lineOffset;

	public EndpointElement()
	{
	}

	public new MessageBase ElementModel
	{
		get {return Element as MessageBase;}
	}

	/// <summary>
	/// The lifeline the message starts at.
	/// </summary>
	public Lifeline2 SourceLifeline
	{
		get {return m_source;}
	}

	/// <summary>
	/// The lifeline the message goes to.
	/// </summary>
	public Lifeline2 TargetLifeline
	{
		get {return m_target;}
	}

	/// <summary>
	/// The lifeline whose start or end the message marks (a creation or an end), else null.
	/// </summary>
	public virtual Lifeline2 LifelineEndPointLink
	{
		get
		{
			MessageBase message = ElementModel;
			if (message is CreationMessage || message is DestructionMessage || message is EndMessage)
				return m_target;
			return null;
		}
	}

	#region Update and layout
	public override void Update(ModelUpdateEventType updateType)
	{
		base.Update(updateType);
		MessageBase message = ElementModel;
		BodyElementUI body = ((FlowElementUI)this).ElementModel();
		m_source = null;
		m_target = null;
		if (message == null || body == null || Diagram == null)
			return;
		m_source = body.FindLifeline(message.Source);
		m_target = body.FindLifeline(message.Destination);
		if (m_label == null || updateType >= ModelUpdateEventType.ModelChange)
			m_label = Diagram.CreateElementUI(string.Empty, this) as ContentRenderer;
		if (m_label != null)
		{
			m_label.Update(updateType);
			m_label.Text = message.Text;
		}
	}

	public override bool IsDisplayable
	{
		get {return base.IsDisplayable && m_source != null && m_target != null;}
	}

	/// <summary>
	/// The area from the left to the right lifeline, as high as the text and the line.
	/// </summary>
	public override Rectangle ComputeContentRectangle(Rectangle parent)
	{
		if (m_source == null || m_target == null)
			return Rectangle.Empty;
		int left = Math.Min(m_source.Location.X, m_target.Location.X);
		int right = Math.Max(m_source.Location.X, m_target.Location.X);
		if (left == right)
			right = left + Diagram.PerformDUScaling(SelfMessageWidth, false);
		m_labelSize = Size.Empty;
		if (m_label != null && m_label.Text != null && m_label.Text.Length > 0)
			m_labelSize = m_label.Layout(LabelLayout, -1).Size;
		int symbol = Diagram.PerformDUScaling(DU.Six, true);
		m_lineOffset = m_labelSize.Height + symbol / 2;
		return new Rectangle(left, 0, right - left, m_lineOffset + symbol / 2 + 1);
	}

	/// <summary>The width of a message from a lifeline to itself.</summary>
	public static readonly Colour SelfMessageWidth = Colour.Create(0.5, Colour.INCH);

	public override int GetHeightTopToGuideline()
	{
		return m_lineOffset;
	}

	public override int GetHeightGuidelineToBottom()
	{
		return diagramRectangle.Height - m_lineOffset;
	}

	public override void PositionElements()
	{
		base.PositionElements();
		if (m_label != null && m_labelSize.Width > 0)
		{
			int x = diagramRectangle.Left + (diagramRectangle.Width - m_labelSize.Width) / 2;
			m_label.MoveTo(new Point(x, diagramRectangle.Top));
		}
	}

	public override bool MatchesLifeline(Lifeline2 lifeline)
	{
		return lifeline != null && (lifeline == m_source || lifeline == m_target);
	}

	protected virtual ContentLayout LabelLayout
	{
		get
		{
			AppearanceValues values = ResolvedElementAppearance as AppearanceValues;
			ContentLayout layout = values == null ? new ContentLayout() : values.TextAppearance;
			if (layout.HorizontalAlignment == HAlign.Default)
				layout.HorizontalAlignment = HAlign.Center;
			return layout;
		}
	}
	#endregion

	#region Painting
	public override void Draw(Graphics graphics, Rectangle clippingRect)
	{
		base.Draw(graphics, clippingRect);
		if (m_source == null || m_target == null)
			return;
		MessageBase.EndPointStyle style = ResolvedElementAppearance as MessageBase.EndPointStyle;
		if (style == null)
			style = new MessageBase.EndPointStyle();
		int y = diagramRectangle.Top + m_lineOffset;
		Point from = new Point(m_source.Location.X, y);
		Point to = new Point(m_target.Location.X, y);
		using (Pen pen = style.GetLineAppearance().CreatePen())
		{
			if (m_source == m_target)
			{
				int right = diagramRectangle.Right;
				int down = Diagram.PerformDUScaling(DU.Six, true);
				DrawingHelpers.LineDrawer.DrawLine(graphics, pen, from, new Point(right, y));
				DrawingHelpers.LineDrawer.DrawLine(graphics, pen, new Point(right, y), new Point(right, y + down));
				to = new Point(from.X, y + down);
				DrawingHelpers.LineDrawer.DrawLine(graphics, pen, new Point(right, y + down), to);
				from = new Point(right, y + down);
			}
			else
			{
				DrawingHelpers.LineDrawer.DrawLine(graphics, pen, from, to);
			}
		}
		if (style.StartStyle != Dalriza.SDB.EndPointStyle.None && style.StartStyle != Dalriza.SDB.EndPointStyle.Default)
			DrawArrowHead(graphics, to, from, style);
		DrawEndPointSymbol(graphics, to, style);
		if (m_label != null && m_labelSize.Width > 0)
			m_label.Paint(graphics, LabelLayout);
		if (IsSelected)
			LayoutElement.DrawSelectionFrame(graphics, diagramRectangle, DefaultMargin, DropIndicatorColor);
	}

	/// <summary>
	/// Draws the symbol at the message's end (an arrow head; a cross for the end of a lifeline).
	/// </summary>
	protected virtual void DrawEndPointSymbol(Graphics graphics, Point center, MessageBase.EndPointStyle style)
	{
		Point from = new Point(center.X == m_source.Location.X ? center.X + 1 : m_source.Location.X, center.Y);
		DrawArrowHead(graphics, from, center, style);
	}

	private void DrawArrowHead(Graphics graphics, Point from, Point to, MessageBase.EndPointStyle style)
	{
		int size = Diagram.PerformDUScaling(DU.Six, false);
		int dir = to.X >= from.X ? -1 : 1;
		Point[] head = new Point[] {to, new Point(to.X + dir * size, to.Y - size / 2), new Point(to.X + dir * size, to.Y + size / 2)};
		Color color = style.GetLineAppearance().Color.GetColor();
		switch (style.EndStyle)
		{
			case Dalriza.SDB.EndPointStyle.Hollow:
			case Dalriza.SDB.EndPointStyle.Asynchronous:
				using (Pen pen = style.GetLineAppearance().CreatePen())
				{
					graphics.DrawLine(pen, head[0], head[1]);
					graphics.DrawLine(pen, head[0], head[2]);
				}
				break;
			default:
				using (SolidBrush brush = new SolidBrush(color))
					graphics.FillPolygon(brush, head);
				break;
		}
	}
	#endregion

	public override bool IsCompatibleItemType(long itemType)
	{
		return itemType == ItemType || base.IsCompatibleItemType(itemType);
	}

	public override long ItemType
	{
		get {return 21L;}
	}

	/// <summary>
	/// Shows the message in its edit page.
	/// </summary>
	public override void LoadInputForm(ControlPage form, long itemType)
	{
		MessagePropertiesPage page = form as MessagePropertiesPage;
		MessageBase message = Element as MessageBase;
		if (page != null && message != null)
			page.ShowMessage(message);
	}
}
