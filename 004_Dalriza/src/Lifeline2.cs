using System;
using System.Collections;
using System.Drawing;
using System.Drawing.Drawing2D;
using Dalriza.SDB;
using Dalriza.SDB.Sequence;

/// <summary>
/// The line of a lifeline down the body of a diagram, under its header element. Elements on the
/// lifeline reserve segments of it (an activation) and gutters beside it (room for their text).
/// </summary>
public class Lifeline2 : LayoutElement
{
	private ElementUI m_headerUI;
	private int m_top;
	private int m_bottom;
	private int m_leftGutter;
	private int m_rightGutter;
	private int m_leftStateWidth;
	private int m_rightStateWidth;
	private Hashtable m_segments = new Hashtable();
	private ArrayList m_shared = new ArrayList();

	public Lifeline2()
	{
	}

	/// <summary>
	/// The view of the header element the lifeline hangs from.
	/// </summary>
	public ElementUI HeaderUI
	{
		get {return m_headerUI;}
		set {m_headerUI = value;}
	}

	public new ElementData ElementModel
	{
		get {return Element as ElementData;}
	}

	public bool IsVisible
	{
		get {return m_headerUI == null || m_headerUI.IsVisible;}
	}

	#region Place
	/// <summary>
	/// Puts the lifeline under the centre of its header element, from the top of the body.
	/// </summary>
	public void PlaceUnderHeader(int top)
	{
		int x = 0;
		if (m_headerUI != null)
		{
			Rectangle head = m_headerUI.Bounds;
			x = head.Left + head.Width / 2;
		}
		m_top = top;
		diagramRectangle = new Rectangle(x, top, 1, Math.Max(0, m_bottom - top));
	}

	public void SetRange(int top, int bottom)
	{
		m_top = top;
		m_bottom = bottom;
		diagramRectangle = new Rectangle(diagramRectangle.X, top, 1, Math.Max(0, bottom - top));
	}

	/// <summary>
	/// The top of the lifeline: x is where it runs.
	/// </summary>
	public Point Location
	{
		get {return new Point(diagramRectangle.X, m_top);}
	}

	public Point Position
	{
		get {return Location;}
	}

	public Point Origin
	{
		get {return Location;}
	}

	public Point LifelinePoint
	{
		get {return Location;}
	}

	public int Bottom
	{
		get {return m_bottom;}
	}
	#endregion

	#region Gutters and segments
	public int LeftGutter {get {return m_leftGutter;}}
	public int RightGutter {get {return m_rightGutter;}}

	/// <summary>
	/// Widens the room kept beside the lifeline to what an element on it takes.
	/// </summary>
	public void SetGutterFromReservation(bool grow, int left, int right)
	{
		if (grow)
		{
			m_leftGutter = Math.Max(m_leftGutter, left);
			m_rightGutter = Math.Max(m_rightGutter, right);
		}
		else
		{
			m_leftGutter = left;
			m_rightGutter = right;
		}
	}

	/// <summary>
	/// The widths the lifeline's states take to its left and right.
	/// </summary>
	public void AdjustStateWidths(bool grow, int left, int right)
	{
		if (grow)
		{
			m_leftStateWidth = Math.Max(m_leftStateWidth, left);
			m_rightStateWidth = Math.Max(m_rightStateWidth, right);
		}
		else
		{
			m_leftStateWidth = left;
			m_rightStateWidth = right;
		}
	}

	/// <summary>
	/// Reserves a segment of the lifeline for an element (an activation bar) of the given length,
	/// on its left or right side, under a key. The segment of an owner's view runs from its top to its
	/// segment's bottom and stands beside the segments reserved around its top (on the outer side, to
	/// their left).
	/// </summary>
	public void ReserveSegment(bool outer, bool left, object key, object owner, int length)
	{
		if (key == null)
			return;
		int width = Math.Max(4, length);
		int x = left ? diagramRectangle.X - width / 2 : diagramRectangle.X;
		LayoutElement view = owner as LayoutElement;
		int top = view == null ? m_top : view.DiagramRectangle.Top;
		foreach (DictionaryEntry reserved in m_segments)
		{
			Rectangle around = (Rectangle)reserved.Value;
			if (reserved.Key != key && around.Top <= top && top < around.Bottom)
				x = outer ? Math.Min(x, around.Left - width) : Math.Max(x, around.Right);
		}
		m_segments[key] = new Rectangle(x, top, width, Math.Max(0, (view == null ? m_bottom : GetSegmentBottom(view)) - top));
	}

	public void Reserve(bool outer, bool left, object key, object owner, int length)
	{
		ReserveSegment(outer, left, key, owner, length);
	}

	/// <summary>
	/// The segment reserved under the key, or an empty rectangle.
	/// </summary>
	public Rectangle GetReservedSegment(bool left, object key)
	{
		if (key == null || !m_segments.ContainsKey(key))
			return Rectangle.Empty;
		return (Rectangle)m_segments[key];
	}

	/// <summary>
	/// Where the segment of an element ends: for a block, at the end or divider that closes it
	/// (SequenceBody.FindEndpointAfter); else, and for a block left open, at the lifeline's bottom.
	/// </summary>
	public int GetSegmentBottom(LayoutElement element)
	{
		BlockStart block = element.Element as BlockStart;
		BodyElementUI body = element.BodyUI;
		ElementBase end = (block == null || body == null || body.ElementModel == null) ? null : body.ElementModel.FindEndpointAfter(block);
		DiagramElementUI endView = end == null ? null : body.GetMatchingElementUI(end);
		return endView == null ? m_bottom : endView.DiagramRectangle.Top;
	}

	/// <summary>
	/// Lets an element share the segment of an operation on the lifeline.
	/// </summary>
	public void ShareSegment(OperationShape operation)
	{
		if (operation != null && !m_shared.Contains(operation))
			m_shared.Add(operation);
	}

	/// <summary>
	/// The operation on the lifeline whose segment an element stands in, or null.
	/// </summary>
	public OperationShape FindOperation(LayoutElement element)
	{
		OperationShape found = null;
		foreach (OperationShape operation in m_shared)
		{
			if (operation.DiagramRectangle.Top <= element.DiagramRectangle.Top)
				found = operation;
		}
		return found;
	}

	public void AdjustGutters(object key)
	{
		Rectangle segment = GetReservedSegment(true, key);
		if (segment != Rectangle.Empty)
			SetGutterFromReservation(true, diagramRectangle.X - segment.Left, segment.Right - diagramRectangle.X);
	}

	public void AdjustSharedGutters(OperationShape operation)
	{
		if (operation != null)
			SetGutterFromReservation(true, diagramRectangle.X - operation.DiagramRectangle.Left, operation.DiagramRectangle.Right - diagramRectangle.X);
	}
	#endregion

	#region Painting
	public ZLayer Layer
	{
		get {return ZLayer.Lifeline;}
	}

	/// <summary>
	/// Paints the lifeline: a dashed line down the body.
	/// </summary>
	public override void Draw(Graphics graphics, Rectangle clippingRect)
	{
		if (m_bottom <= m_top)
			return;
		LineStyle style = null;
		ElementData element = ElementModel;
		if (element != null && element.Appearance is AppearanceValues)
			style = ((AppearanceValues)element.Appearance).LineAppearance;
		using (Pen pen = style == null ? new Pen(Color.Black) : style.CreatePen())
		{
			pen.DashStyle = DashStyle.Dash;
			int x = diagramRectangle.X;
			DrawingHelpers.LineDrawer.DrawLine(graphics, pen, new Point(x, m_top), new Point(x, m_bottom));
		}
	}
	#endregion
}
