using System;
using System.Drawing;
using System.Drawing.Drawing2D;

using Dalriza.SDB;

/// <summary>
/// A text node allows for a textual element to have its
/// geometric size calculated by textual content.
/// </summary>
public partial class ContentRenderer: LayoutElement
{
	private Size m_minimumRequiredSize;						// The minimum required size as last calculated
	private int m_minimumRequiredSizeWidth;
	private ElementView m_view;
	private Point m_offset;									// Offset of the text view from this element's location
	private string m_text;

	/// <summary>
	/// Updates this object from the underlying model. In the
	/// case of this element, the display model will be retrieved, if
	/// one exists.
	/// </summary>
	/// <param name="eventType">The event type of the model
	/// update.</param>
	public override void Update(ModelUpdateEventType eventType)
	{
		ResetText();

		if(m_view==null || (int)eventType>=3)
		{
			m_view = this.Model.CreateElementUI(ResourceLookup.GetString("TXTND001"), this) as ElementView;
		}
		if(m_view!=null)
			m_view.Update(eventType);
	}

	/// <summary>
	/// Returns the minimum required output size of this node.
	/// </summary>
	/// <returns></returns>
	public override Size MinimumRequiredSize()
	{
		return Size.Empty;
	}

	/// <summary>
	/// Places the text within this element and allocates the
	/// bounds occupied by this element.
	/// <para>
	/// If minimumWidth is negative, then preferred dimensional information will
	/// be used.
	/// </para>
	/// </summary>
	/// <param name="textFormat"></param>
	/// <param name="minimumWidth">The minimum cell width. This value
	/// defines the minimum width that this object can be.</param>
	/// <returns>The actual bounds that were allocated in this object.
	/// </returns>
	public Rectangle Layout(ContentLayout textFormat, int minimumWidth)
	{
		// Determine if our calculation is dependent
		if(minimumWidth!=m_minimumRequiredSizeWidth)
		{
			// Reset the text settings, because we are
			// going to resize things
			ResetText();

			m_minimumRequiredSizeWidth = minimumWidth;
		}

		Rectangle content = MeasureContent(textFormat, minimumWidth);
		Size size = GetSize(textFormat, minimumWidth);

		// Size the overall element
		SetSize(new Rectangle(this.Rectangle.Location, size));

		int margin = 0;
		if(!textFormat.NodeSizeDP)
		{
			margin = this.Diagram.PerformDUScaling(textFormat.InternalMargin, false);
		}
		margin = Math.Max(0, margin);
		content = LayoutElement.AlignOnDrawingArea(this.Rectangle, content.Size, margin, textFormat.Shadow.HorizontalStyle, textFormat.Shadow.VerticalStyle);

		m_offset.X = content.Location.X - this.Rectangle.Location.X;
		m_offset.Y = content.Location.Y - this.Rectangle.Location.Y;
		if(m_view!=null)
		{
			m_view.SetSize(content);
		}

		// Return the bounds
		return this.Rectangle;
	}

	/// <summary>
	/// Places the text within this element using a fixed overall width.
	/// </summary>
	/// <param name="textFormat"></param>
	/// <param name="width">The width this element must have.</param>
	/// <returns>The actual bounds that were allocated in this object.
	/// </returns>
	public Rectangle LayoutWidth(ContentLayout textFormat, int width)
	{
		if(width!=m_minimumRequiredSizeWidth)
		{
			ResetText();

			m_minimumRequiredSizeWidth = width;
		}

		int margin = 0;
		if(!textFormat.NodeSizeDP)
		{
			margin = this.Diagram.PerformDUScaling(textFormat.InternalMargin, false);
		}
		margin = Math.Max(0, margin);
		int contentWidth = Math.Max(margin, width - 2*margin);

		Rectangle content = MeasureWidth(textFormat, contentWidth);
		Size size = ComputeSize(textFormat, content);
		size.Width = width;
		SetSize(new Rectangle(this.Rectangle.Location, size));

		content = LayoutElement.AlignOnDrawingArea(this.Rectangle, content.Size, margin, textFormat.Shadow.HorizontalStyle, textFormat.Shadow.VerticalStyle);

		m_offset.X = content.Location.X - this.Rectangle.Location.X;
		m_offset.Y = content.Location.Y - this.Rectangle.Location.Y;
		if(m_view!=null)
		{
			m_view.SetSize(content);
		}

		return this.Rectangle;
	}

	public void MoveTo(Point location)
	{
		// Update our position
		SetSize(new Rectangle(location, this.Rectangle.Size));

		Rectangle rect;
		if(m_view!=null)
		{
			rect = new Rectangle(location, m_view.Rectangle.Size);
			rect.Offset(m_offset);
			m_view.SetSize(rect);
			m_view.PositionElements();
		}
	}

	/// <summary>
	/// Renders the background, the text and the outline of this element.
	/// </summary>
	/// <param name="graphics">The graphics implementation to output to.</param>
	/// <param name="textFormat">The text format information.</param>
	public void Paint(Graphics graphics, ContentLayout textFormat)
	{	
		GraphicsPath path   = null;

		try
		{
			path = CreateOutline(this.Rectangle, textFormat);

			// Set the clip mode appropriately
			GraphicsState gs		= graphics.Save();
			try
			{
				if (textFormat.BoxStyle != TextBoxStyle.None && textFormat.BoxStyle != TextBoxStyle.Rectangle && textFormat.BoxStyle != default(TextBoxStyle))
					graphics.SetClip(path, CombineMode.Intersect);

				// Allow background fill
				PaintBackground(graphics, textFormat);
			}
			finally
			{
				graphics.Restore(gs);
			}

			// Draw the text
			PaintContent(graphics, textFormat);

			// Allow the border
			DrawOutline(graphics, textFormat, path);
		}
		finally
		{
			if(path!= null)
				path.Dispose();
		}
	}

	/// <summary>
	/// Renders a shadow of this object at a given depth. This
	/// is a convenience function for making unique shadow effects.
	/// </summary>
	/// <param name="graphics"></param>
	/// <param name="shadowDepth"></param>
	/// <param name="shadowColor"></param>
	public void DrawBorder(Graphics graphics, int shadowDepth, Color shadowColor)
	{
		LayoutElement.RenderShadow(graphics, this.Rectangle, shadowDepth, shadowColor);
	}

	/// <summary>
	/// Keeps the text view at its offset when this element is moved.
	/// </summary>
	public override void PositionElements()
	{
		base.PositionElements();
		if(m_view!=null)
		{
			Rectangle rect = new Rectangle(this.Rectangle.Location, m_view.Rectangle.Size);
			rect.Offset(m_offset);
			m_view.SetSize(rect);
			m_view.PositionElements();
		}
	}

	public Size GetSize(ContentLayout textFormat, int minimumWidth)
	{
		if(m_minimumRequiredSize.Width>=0 && minimumWidth==m_minimumRequiredSizeWidth)
		{
			return m_minimumRequiredSize;
		}

		Rectangle content = MeasureContent(textFormat, minimumWidth);
		return ComputeSize(textFormat, content);
	}

	public Size ComputeSize(ContentLayout textFormat, Rectangle content)
	{
		if(m_minimumRequiredSize.Width>=0)
		{
			return m_minimumRequiredSize;
		}

		int minWidth = this.Diagram.PerformDUScaling(textFormat.MinNodeWidth, false);
		int minHeight = this.Diagram.PerformDUScaling(textFormat.MinNodeHeight, true);
		minWidth = Math.Max(-1, minWidth);
		minHeight = Math.Max(-1, minHeight);

		int margin = 0;
		if(!textFormat.NodeSizeDP)
		{
			margin = this.Diagram.PerformDUScaling(textFormat.InternalMargin, false);
		}
		margin = Math.Max(0, margin);

		Size size = new Size(0, 0);
		size.Width  = Math.Max(minWidth, content.Width + 2*margin);
		size.Height = Math.Max(minHeight, content.Height + 2*margin);
		m_minimumRequiredSize = size;
		return size;
	}

	public bool ContainsPoint(Point point)
	{
		return m_view != null && m_view.Rectangle.Contains(point);
	}

	/// <summary>
	/// Creates the outline path of a box in the given style.
	/// </summary>
	public static GraphicsPath CreateOutline(Rectangle rect, ContentLayout textFormat)
	{
		GraphicsPath path = new GraphicsPath();
		SizeF ratio = new SizeF(2.5f, 2.5f);
		if(!textFormat.DefaultCornerRatio)
		{
			ratio = textFormat.CornerRatio;
		}

		int diameter = Math.Min((int)(rect.Width/ratio.Width), (int)(rect.Height/ratio.Height));
		Size corner = new Size(diameter, diameter);
		switch(textFormat.BoxStyle)
		{
			case TextBoxStyle.Default:
			case TextBoxStyle.Rectangle:
				path.AddRectangle(rect);
				break;
			case TextBoxStyle.RoundedRectangle:
				if(corner.Width>0 && corner.Height>0)
				{
					path.AddLine(rect.Left + corner.Width/2, rect.Top, rect.Right - corner.Width/2, rect.Top);
					path.AddArc(rect.Right - corner.Width, rect.Top, corner.Width, corner.Height, 270f, 90f);
					path.AddLine(rect.Right, rect.Top + corner.Height/2, rect.Right, rect.Bottom - corner.Height/2);
					path.AddArc(rect.Right - corner.Width, rect.Bottom - corner.Height, corner.Width, corner.Height, 0f, 90f);
					path.AddLine(rect.Right - corner.Width/2, rect.Bottom, rect.Left + corner.Width/2, rect.Bottom);
					path.AddArc(rect.Left, rect.Bottom - corner.Height, corner.Width, corner.Height, 90f, 90f);
					path.AddLine(rect.Left, rect.Bottom - corner.Height/2, rect.Left, rect.Top + corner.Height/2);
					path.AddArc(rect.Left, rect.Top, corner.Width, corner.Height, 180f, 90f);
				}
				else
				{
					path.AddRectangle(rect);
				}
				break;
			case TextBoxStyle.None:
				break;
		}
		return path;
	}

	protected Rectangle MeasureContent(ContentLayout textFormat, int minimumWidth)
	{
		if(m_view==null)
		{
			return Rectangle.Empty;
		}

		m_view.Text = m_text;
		int minWidth = this.Diagram.PerformDUScaling(textFormat.MinNodeWidth, false);
		int minHeight = this.Diagram.PerformDUScaling(textFormat.MinNodeHeight, true);
		int preferredWidth = this.Diagram.PerformDUScaling(textFormat.PreferredNodeWidth, false);
		int preferredHeight = this.Diagram.PerformDUScaling(textFormat.PreferredNodeHeight, true);
		minWidth = Math.Max(-1, minWidth);
		minHeight = Math.Max(-1, minHeight);
		preferredHeight = Math.Max(-1, preferredHeight);
		preferredWidth = Math.Max(-1, preferredWidth);
		if(minimumWidth>=0)
		{
			preferredWidth = minimumWidth;
		}

		int margin = 0;
		if(!textFormat.NodeSizeDP)
		{
			margin = this.Diagram.PerformDUScaling(textFormat.InternalMargin, false);
		}
		margin = Math.Max(0, margin);
		preferredWidth -= 2*margin;
		preferredWidth = Math.Max(0, preferredWidth);

		return m_view.Position(textFormat.TextFormat, minWidth, minHeight, preferredWidth, preferredHeight, textFormat.SizeProperty, textFormat.Alignment);
	}

	protected Rectangle MeasureWidth(ContentLayout textFormat, int width)
	{
		if(m_view==null)
		{
			return Rectangle.Empty;
		}

		m_view.Text = m_text;
		int minHeight = this.Diagram.PerformDUScaling(textFormat.MinNodeHeight, true);
		int preferredHeight = this.Diagram.PerformDUScaling(textFormat.PreferredNodeHeight, true);
		minHeight = Math.Max(-1, minHeight);
		preferredHeight = Math.Max(-1, preferredHeight);

		return m_view.Position(textFormat.TextFormat, width, minHeight, width, preferredHeight, textFormat.SizeProperty, textFormat.Alignment);
	}

	protected void PaintBackground(Graphics graphics, ContentLayout textFormat)
	{
		Rectangle rect = this.Rectangle;
		BackgroundPainter.Paint(graphics, textFormat.Fill, rect, this.Diagram.DiagramBackgroundColor);
	}

	protected void DrawOutline(Graphics graphics, ContentLayout textFormat, GraphicsPath path)
	{
		using (Pen pen = textFormat.Border.CreatePen())
		{
			graphics.DrawPath(pen, path);
		}
	}

	protected void PaintContent(Graphics graphics, ContentLayout textFormat)
	{
		if(m_view!=null)
		{
			m_view.Text = this.Text;
			m_view.Render(graphics, textFormat.TextFormat);
		}
	}

	/// <summary>
	/// Gets/sets the text of this element. Setting it resets the layout.
	/// </summary>
	public string Text
	{
		get { return m_text; }
		set
		{
			if(value!=m_text)
			{
				m_text = value;
			}
			ResetText();
		}
	}
}
