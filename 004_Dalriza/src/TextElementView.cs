using System.Drawing;
using Dalriza.SDB;

/// <summary>
/// The view of a body element shown by its text (a plain text line, a free note, a frame): makes the
/// view of the text, lays it out where the subclass places it, and paints it with the selection border.
/// </summary>
public abstract class TextElementView : FlowElementUI
{
	private ContentRenderer m_text;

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
	/// The text's format: the element's text appearance.
	/// </summary>
	protected virtual ContentLayout TextLayout
	{
		get {return ResolvedAppearance.TextAppearance.Clone();}
	}

	/// <summary>
	/// Where the element stands in the body (parent), given the size its text takes (text).
	/// </summary>
	protected abstract Rectangle PlaceText(Rectangle parent, Rectangle text);

	/// <summary>
	/// Where the text is drawn: at the element's top left corner.
	/// </summary>
	protected virtual Point TextLocation
	{
		get {return DiagramRectangle.Location;}
	}

	/// <summary>
	/// Draws what stands behind the text (nothing here).
	/// </summary>
	protected virtual void DrawBehindText(Graphics graphics)
	{
	}

	public override Rectangle ComputeContentRectangle(Rectangle parent)
	{
		if (m_text == null)
			return Rectangle.Empty;
		return PlaceText(parent, m_text.Layout(TextLayout, -1));
	}

	public override void PositionElements()
	{
		base.PositionElements();
		if (m_text != null)
			m_text.MoveTo(TextLocation);
	}

	public override void Draw(Graphics graphics, Rectangle clippingRect)
	{
		base.Draw(graphics, clippingRect);
		if (m_text == null)
			return;
		DrawBehindText(graphics);
		m_text.Paint(graphics, TextLayout);
		if (IsSelected)
			m_text.DrawBorder(graphics, DefaultMargin, DropIndicatorColor);
	}
}
