using System;
using System.Collections;
using System.Drawing;
using System.Drawing.Drawing2D;
using Dalriza.SDB;
using Dalriza.SDB.Diagram;
using Dalriza.SDB.Sequence;

/// <summary>
/// Base of every view of a diagram: it shows one model element (Element) on a view surface
/// (Diagram: a window or a printer), keeps its place (Bounds), lays itself out
/// (MinimumRequiredSize, PositionElements) and paints itself with GDI+ (Draw). Views form a tree
/// (Parent, SubElementUIs) that follows the element tree. The diagram view's controllers take views as their items.
/// </summary>
public class LayoutElement : IControllerItem
{
	protected Rectangle diagramRectangle = Rectangle.Empty;
	private IDiagramView m_view;
	private LayoutElement m_parent;
	private Element2 m_element;
	private Rectangle m_clip = Rectangle.Empty;
	private bool m_selected;

	public LayoutElement()
	{
	}

	#region View surface
	/// <summary>
	/// The surface the view is shown on (window or printer).
	/// </summary>
	public IDiagramView Diagram
	{
		get
		{
			if (m_view == null && m_parent != null)
				return m_parent.Diagram;
			return m_view;
		}
	}

	public IDiagramView Model
	{
		get {return Diagram;}
	}

	public IDiagramView View
	{
		get {return Diagram;}
	}

	public IDiagramView Canvas
	{
		get {return Diagram;}
	}

	public IDiagramView ParentPage
	{
		get {return Diagram;}
	}

	public IDiagramView Column
	{
		get {return Diagram;}
	}

	public void SetContext(IDiagramView view)
	{
		m_view = view;
	}

	public void SetParent(IDiagramView view)
	{
		m_view = view;
	}

	#endregion

	#region Tree
	public virtual LayoutElement Parent
	{
		get {return m_parent;}
		set {m_parent = value;}
	}

	/// <summary>
	/// The nearest view above this one of the type, or null.
	/// </summary>
	/// <summary>
	/// The view this one belongs to.
	/// </summary>
	public LayoutElement ParentItem
	{
		get {return Parent;}
		set {Parent = value;}
	}

	/// <summary>
	/// The body view this view stands in, or null.
	/// </summary>
	public BodyElementUI BodyUI
	{
		get {return GetAncestor(typeof(BodyElementUI)) as BodyElementUI;}
	}

	/// <summary>
	/// The lifeline of the element the view's element belongs to (the lifeline it goes to, else
	/// the one it stands on), or null.
	/// </summary>
	protected Lifeline2 OwnerLifeline
	{
		get
		{
			ElementBase element = m_element as ElementBase;
			BodyElementUI body = BodyUI;
			if (element == null || body == null)
				return null;
			return body.FindLifeline(element.Destination != null ? element.Destination : element.Source);
		}
	}

	public LayoutElement GetAncestor(Type type)
	{
		LayoutElement parent = m_parent;
		while (parent != null && !type.IsInstanceOfType(parent))
			parent = parent.m_parent;
		return parent;
	}



	public virtual LayoutElement GetEquivalentElementUI(LayoutElement elementUI)
	{
		if (elementUI != null && elementUI.GetType() == GetType() && elementUI.Element == Element && Element != null)
			return this;
		return null;
	}
	#endregion

	#region Element
	public virtual Element2 Element
	{
		get {return m_element;}
		set {m_element = value;}
	}


	/// <summary>
	/// The element's appearance completed with the diagram's styles.
	/// </summary>
	public AppearanceSettings ResolvedElementAppearance
	{
		get
		{
			ElementBase element = m_element as ElementBase;
			if (element != null)
				return element.GetResolvedAppearance();
			if (m_element != null)
				return m_element.Appearance;
			return new ElementBase.Appearance2();
		}
	}


	/// <summary>
	/// Shows the element in its edit page.
	/// </summary>
	public virtual void LoadInputForm(ControlPage page, long itemType)
	{
	}









	#endregion

	#region Place
	public Rectangle Bounds
	{
		get {return diagramRectangle;}
		set {diagramRectangle = value;}
	}

	public Rectangle Rectangle
	{
		get {return diagramRectangle;}
		set {diagramRectangle = value;}
	}

	public Rectangle DiagramRectangle
	{
		get {return diagramRectangle;}
		set {diagramRectangle = value;}
	}

	public Rectangle BoundingBox
	{
		get {return diagramRectangle;}
		set {diagramRectangle = value;}
	}

	public Rectangle BoundingRectangle
	{
		get {return diagramRectangle;}
		set {diagramRectangle = value;}
	}

	public Rectangle LocalSize
	{
		get {return diagramRectangle;}
		set {diagramRectangle = value;}
	}

	public Rectangle Location
	{
		get {return diagramRectangle;}
	}

	public void SetElementBoundaries(Rectangle bounds)
	{
		diagramRectangle = bounds;
	}

	public Point LocalPosition
	{
		get {return diagramRectangle.Location;}
		set {diagramRectangle.Location = value;}
	}

	public void SetSize(Rectangle bounds)
	{
		diagramRectangle = bounds;
	}

	public void SetLeft(int left)
	{
		diagramRectangle.X = left;
	}

	/// <summary>
	/// The area the view and everything it holds cover.
	/// </summary>
	public virtual Rectangle GetBounds()
	{
		return diagramRectangle;
	}

	/// <summary>
	/// The area the view lays its content out in: the one given, else its own bounds.
	/// </summary>
	public Rectangle ClipInfo
	{
		get {return m_clip.IsEmpty ? diagramRectangle : m_clip;}
	}

	public virtual void SetClippingRectangle(Rectangle clip)
	{
		m_clip = clip;
	}

	public virtual bool HitTest(Point point)
	{
		return diagramRectangle.Contains(point);
	}

	/// <summary>
	/// Places content of a size in an area: aligned horizontally and vertically, inside a margin.
	/// </summary>
	public static Rectangle AlignOnDrawingArea(Rectangle area, Size content, int margin, HAlign horizontal, VAlign vertical)
	{
		Rectangle inner = Rectangle.Inflate(area, -margin, -margin);
		int x;
		switch (horizontal)
		{
			case HAlign.Near: x = inner.Left; break;
			case HAlign.Far: x = inner.Right - content.Width; break;
			default: x = inner.Left + (inner.Width - content.Width) / 2; break;
		}
		int y;
		switch (vertical)
		{
			case VAlign.Top: y = inner.Top; break;
			case VAlign.Bottom: y = inner.Bottom - content.Height; break;
			default: y = inner.Top + (inner.Height - content.Height) / 2; break;
		}
		return new Rectangle(new Point(x, y), content);
	}
	public static Rectangle AlignRectangle(Rectangle area, Size content, int margin, HAlign horizontal, VAlign vertical)
	{
		return AlignOnDrawingArea(area, content, margin, horizontal, vertical);
	}

	public static Rectangle PositionInBoundingRect(Rectangle area, Size content, int margin, HAlign horizontal, VAlign vertical)
	{
		return AlignOnDrawingArea(area, content, margin, horizontal, vertical);
	}
	#endregion

	#region Painting helpers
	/// <summary>
	/// Paints a shadow of the given depth to the right of and below a box.
	/// </summary>
	public static void RenderShadow(Graphics graphics, Rectangle bounds, int depth, Color color)
	{
		if (depth <= 0 || bounds.Width <= 0 || bounds.Height <= 0)
			return;
		using (Pen pen = new Pen(color, 1))
		{
			graphics.DrawRectangle(pen, Rectangle.Inflate(bounds, depth / 2, depth / 2));
		}
	}

	/// <summary>
	/// Paints the small squares that mark a selected box's corners.
	/// </summary>
	public static void DrawSelectDots(Graphics graphics, Rectangle bounds, int size, Color color)
	{
		using (SolidBrush brush = new SolidBrush(color))
		{
			foreach (Point corner in new Point[] {RectangleCorners.TopLeft(bounds), RectangleCorners.TopRight(bounds), RectangleCorners.BottomLeft(bounds), RectangleCorners.BottomRight(bounds)})
				graphics.FillRectangle(brush, corner.X - size / 2, corner.Y - size / 2, size, size);
		}
	}

	/// <summary>
	/// Paints the frame that marks a selected box.
	/// </summary>
	public static void DrawSelectionFrame(Graphics graphics, Rectangle bounds, int margin, Color color)
	{
		RenderShadow(graphics, bounds, margin, color);
	}

	/// <summary>
	/// Paints a brace beside a box: from the tip at the lifeline to the box's edge on the side given.
	/// </summary>
	public static void DrawBrace(Graphics graphics, Dalriza.SDB.Diagram.BraceOrientation orientation, Color accent, LineStyle border, Point tip, Rectangle bounds, bool secondary)
	{
		using (Pen pen = border == null || border.IsNull ? new Pen(accent.IsEmpty ? Color.Black : accent) : border.CreatePen())
		{
			int x = orientation == Dalriza.SDB.Diagram.BraceOrientation.Left ? bounds.Left : bounds.Right;
			int mid = bounds.Top + bounds.Height / 2;
			int curl = Math.Max(2, Math.Min(Math.Abs(x - tip.X), bounds.Height) / 4);
			int dir = x < tip.X ? 1 : -1;
			graphics.DrawLine(pen, x, bounds.Top, x + dir * curl, bounds.Top + curl);
			graphics.DrawLine(pen, x + dir * curl, bounds.Top + curl, x + dir * curl, mid - curl);
			graphics.DrawLine(pen, x + dir * curl, mid - curl, tip.X, mid);
			graphics.DrawLine(pen, tip.X, mid, x + dir * curl, mid + curl);
			graphics.DrawLine(pen, x + dir * curl, mid + curl, x + dir * curl, bounds.Bottom - curl);
			graphics.DrawLine(pen, x + dir * curl, bounds.Bottom - curl, x, bounds.Bottom);
			if (secondary)
				graphics.DrawLine(pen, x, bounds.Top, x, bounds.Bottom);
		}
	}
	#endregion

	#region Layout and paint
	/// <summary>
	/// Follows a change of the model (builds or updates what the view shows).
	/// </summary>
	public virtual void Update(ModelUpdateEventType updateType)
	{
	}

	/// <summary>
	/// The least size the view needs.
	/// </summary>
	public virtual Size MinimumRequiredSize()
	{
		return diagramRectangle.Size;
	}

	/// <summary>
	/// Places what the view holds inside its bounds.
	/// </summary>
	public virtual void PositionElements()
	{
	}

	/// <summary>
	/// Paints the view.
	/// </summary>
	public virtual void Draw(Graphics graphics, Rectangle clippingRect)
	{
	}

	/// <summary>
	/// Paints a view whose element is on the clipboard to be cut: hatched over.
	/// </summary>
	public void DrawAsCut(Graphics graphics, Rectangle bounds, DiagramColor background)
	{
		Color color = background == null ? Color.White : background.GetColor();
		using (HatchBrush brush = new HatchBrush(HatchStyle.Percent50, Color.FromArgb(128, color), Color.Transparent))
		{
			graphics.FillRectangle(brush, bounds);
		}
	}
	#endregion

	#region State


	public virtual bool IsSelectable
	{
		get {return true;}
	}

	public bool IsSelected
	{
		get {return m_selected;}
		set {m_selected = value;}
	}

	public virtual bool IsActivatable
	{
		get {return true;}
	}

	public virtual bool IsDraggable
	{
		get {return true;}
	}

	public virtual bool IsEditable
	{
		get {return true;}
	}

	/// <summary>
	/// The pointer's shape over the view.
	/// </summary>
	public virtual System.Windows.Forms.Cursor GetCursor(Point point, DataTipContext owner)
	{
		return System.Windows.Forms.Cursors.Default;
	}

	public virtual bool IsClickable
	{
		get {return false;}
	}

	public virtual bool IsDoubleClickable
	{
		get {return IsClickable;}
	}

	public bool Matches(IControllerItem other)
	{
		return other == this;
	}

	/// <summary>
	/// True for the view that stands for its element (not a part of another element's view).
	/// </summary>
	public virtual bool IsMainElementUI
	{
		get {return m_element != null;}
	}

	public bool DisplayAsCut
	{
		get {return Diagram != null && Diagram.IsElementUICut(this);}
	}
	#endregion
}
