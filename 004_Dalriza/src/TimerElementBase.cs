/*
 * Base view for timer elements that stand beside a lifeline. Update finds the lifeline from the
 * subclass's source and rebuilds the text renderer. ComputeContentRectangle sizes the element and
 * caches the offsets and guideline height that PositionElements and the drawing methods read
 * later, so it must run before them. Draw paints the symbol, the connector from the lifeline, the
 * text and the selection marks. Subclasses supply the source and text, and may change the symbol
 * or the connector end.
 */
using System.Drawing;
using System.Drawing.Drawing2D;

public abstract class TimerElementBase : GuidelinedElementUI
{
	public static readonly Colour TimerSymbolWidthScale = ElementBase.TimerSymbolWidthScale;
	public static readonly Colour TimerSymbolHeightScale = ElementBase.TimerSymbolHeightScale;

	protected Lifeline2 lifeline;
	protected ContentRenderer elementUI;
	protected Size elementSize;
	/// <summary>
	/// Offset of the text from the element's top-left corner, set in ComputeContentRectangle.
	/// </summary>
	private Point elementUIOffset;
	protected Point timerSymbolOffset;
	protected Point connectorOffset;
	/// <summary>
	/// The row height of the element, the larger of the symbol and the text heights.
	/// </summary>
	protected int guidelineHeight;
	protected bool isTimerVisible;
	protected bool isConnectorVisible;

	public override void Draw(Graphics g, Rectangle clipRectangle)
	{
		base.Draw(g, clipRectangle);
		// Nothing of the timer is drawn without a lifeline, a model and a view.
		if (lifeline != null && ElementModel != null && View != null)
		{
			TimerAppearance appearance = ResolvedTimerAppearance;
			DrawTimerSymbol(g, appearance);
			DrawConnectorLine(g, appearance);
			if (elementUI != null)
			{
				elementUI.Paint(g, appearance.TextLayout);
			}
			if (IsSelected && elementUI != null)
			{
				elementUI.DrawBorder(g, DefaultMargin, DropIndicatorColor);
			}
		}
	}

	/// <summary>
	/// Finds the timer's lifeline and makes the view of its text.
	/// </summary>
	public override void Update(Dalriza.SDB.ModelUpdateEventType updateType)
	{
		base.Update(updateType);
		// Without a body the lifeline becomes null, which hides the timer and makes IsDisplayable
		// false.
		BodyElementUI body = ((FlowElementUI)this).ElementModel();
		lifeline = body == null ? null : body.FindLifeline(GetSource());
		// The renderer is kept across minor updates and recreated for model changes or when it is
		// missing.
		if (elementUI == null || updateType >= Dalriza.SDB.ModelUpdateEventType.ModelChange)
			elementUI = View == null ? null : View.CreateElementUI(string.Empty, this) as ContentRenderer;
		if (elementUI != null)
		{
			elementUI.Update(updateType);
			elementUI.Text = GetTimerText();
		}
		isTimerVisible = lifeline != null;
		isConnectorVisible = lifeline != null;
	}

	/// <summary>
	/// The timer stands to the right of its lifeline: a connector, the timer's symbol, its text.
	/// </summary>
	public override Rectangle ComputeContentRectangle(Rectangle parent)
	{
		if (lifeline == null || View == null)
			return Rectangle.Empty;
		int symbolWidth = View.PerformDUScaling(TimerSymbolHeightScale, false);
		int symbolHeight = View.PerformDUScaling(TimerSymbolWidthScale, true);
		int gap = View.PerformDUScaling(DU.Six, false);
		elementSize = elementUI == null ? Size.Empty : elementUI.Layout(ResolvedTimerAppearance.TextLayout, -1).Size;
		// Example: a symbol 20 high and text 14 high give a height of 20. The connector then sits
		// at y 10, the symbol offset is 0 and the text offset is 3.
		int height = System.Math.Max(symbolHeight, elementSize.Height);
		guidelineHeight = height;
		connectorOffset = new Point(0, height / 2);
		timerSymbolOffset = new Point(0, (height - symbolHeight) / 2);
		elementUIOffset = new Point(symbolWidth + gap / 2, (height - elementSize.Height) / 2);
		// Starts one gap right of the lifeline. The width covers the symbol, half a gap and the
		// text.
		return new Rectangle(lifeline.Location.X + gap, 0, symbolWidth + gap / 2 + elementSize.Width, height);
	}

	public override Size MinimumRequiredSize()
	{
		return Size.Empty;
	}

	public override void PositionElements()
	{
		base.PositionElements();
		if (elementUI != null)
		{
			// The text box is placed at the cached offset from the bounds' top-left corner, with
			// the size measured in ComputeContentRectangle.
			Point location = RectangleCorners.TopLeft(Bounds);
			location.Offset(elementUIOffset.X, elementUIOffset.Y);
			Rectangle bounds = new Rectangle(location, elementSize);
			elementUI.Bounds = bounds;
			elementUI.PositionElements();
		}
	}

	public override int GetHeightGuidelineToBottom()
	{
		return guidelineHeight / 2;
	}

	public override int GetHeightTopToGuideline()
	{
		return guidelineHeight / 2;
	}

	public override bool MatchesLifeline(Lifeline2 candidate)
	{
		// Compares by reference, so only the exact lifeline object found in Update matches.
		return object.ReferenceEquals(lifeline, candidate);
	}

	public override bool IsCompatibleItemType(long itemType)
	{
		// Accepts the three timer codes 22 to 24 and defers everything else to the base.
		if (itemType >= 22L && itemType <= 24L)
		{
			return true;
		}
		return base.IsCompatibleItemType(itemType);
	}

	/// <summary>
	/// The lifeline element the timer stands on.
	/// </summary>
	protected abstract ElementData GetSource();

	protected virtual string GetTimerText()
	{
		return string.Empty;
	}

	protected virtual void DrawTimerSymbol(Graphics g, TimerAppearance appearance)
	{
		int symbolOffsetY = View.PerformDUScaling(TimerSymbolWidthScale, true);
		int symbolOffsetX = View.PerformDUScaling(TimerSymbolHeightScale, false);
		Point symbolTopLeft = RectangleCorners.TopLeft(Bounds);
		symbolTopLeft.Offset(timerSymbolOffset.X, timerSymbolOffset.Y);
		Point symbolBottomRight = symbolTopLeft;
		symbolBottomRight.Offset(symbolOffsetX, symbolOffsetY);
		Point connectorPoint = RectangleCorners.TopLeft(Bounds);
		connectorPoint.Offset(connectorOffset.X, connectorOffset.Y);
		using (GraphicsPath path = new GraphicsPath())
		{
			DrawTimerSymbolPath(path, symbolTopLeft, symbolBottomRight, connectorPoint, appearance);
			if (!appearance.IsTransparent)
			{
				// Clipping to the path limits the fill to the symbol. Restoring the state keeps
				// that clip out of later painting.
				GraphicsState state = g.Save();
				try
				{
					g.SetClip(path, CombineMode.Intersect);
					BackgroundPainter.Paint(g, appearance.FillAppearance, Rectangle.Ceiling(path.GetBounds()), null);
				}
				finally
				{
					g.Restore(state);
				}
			}
			// The outline is drawn even when the fill is skipped as transparent.
			using (Pen pen = appearance.TimerSymbolLineAppearance.CreatePen())
			{
				g.DrawPath(pen, path);
			}
		}
	}

	protected virtual void DrawTimerSymbolPath(GraphicsPath path, Point topLeft, Point bottomRight, Point connectorPoint, TimerAppearance appearance)
	{
		// Draws two triangles meeting at the connector point. With a 10 by 20 symbol at (100,0),
		// the path runs (100,10), (110,0), (100,0), back to (100,10), then (100,20), (110,20) and
		// back to (100,10).
		path.AddLine(connectorPoint.X, connectorPoint.Y, bottomRight.X, topLeft.Y);
		path.AddLine(bottomRight.X, topLeft.Y, topLeft.X, topLeft.Y);
		path.AddLine(topLeft, connectorPoint);
		path.AddLine(connectorPoint.X, connectorPoint.Y, topLeft.X, bottomRight.Y);
		path.AddLine(topLeft.X, bottomRight.Y, bottomRight.X, bottomRight.Y);
		path.AddLine(bottomRight, connectorPoint);
	}

	protected virtual void DrawConnectorLine(Graphics g, TimerAppearance appearance)
	{
		Point connectorPoint = RectangleCorners.TopLeft(Bounds);
		connectorPoint.Offset(connectorOffset.X, connectorOffset.Y);
		int lifelineX = lifeline.Position.X;
		using (Pen pen = appearance.LineAppearance.CreatePen())
		{
			// A horizontal line runs from the lifeline's x to the connector point, at the
			// connector's height.
			DrawingHelpers.LineDrawer.DrawLine(g, pen, lifelineX, connectorPoint.Y, connectorPoint.X, connectorPoint.Y);
		}
		DrawConnectorEndPoint(g, connectorPoint, new Point(lifelineX, connectorPoint.Y), appearance);
		if (IsSelected)
		{
			// When selected, square handles the size of the margin are centred on both ends of the
			// connector.
			int handleSize = DefaultMargin;
			Rectangle handle = new Rectangle(new Point(0, 0), new Size(handleSize, handleSize));
			using (Brush brush = new SolidBrush(DropIndicatorColor))
			{
				handle.Location = connectorPoint;
				handle.Offset(-handleSize / 2, -handleSize / 2);
				g.FillRectangle(brush, handle);
				handle.Location = new Point(lifelineX, connectorPoint.Y);
				handle.Offset(-handleSize / 2, -handleSize / 2);
				g.FillRectangle(brush, handle);
			}
		}
	}

	protected virtual void DrawConnectorEndPoint(Graphics g, Point connectorPoint, Point lifelinePoint, TimerAppearance appearance)
	{
	}

	public override bool IsDisplayable
	{
		get
		{
			return base.IsDisplayable && lifeline != null;
		}
	}

	protected virtual TimerAppearance ResolvedTimerAppearance
	{
		get
		{
			// The cast throws if the resolved appearance is not a TimerAppearance.
			return (TimerAppearance)ResolvedElementAppearance;
		}
	}
}
