using System;
using System.Collections;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;
using Dalriza.SDB;
using Dalriza.SDB.Diagram;
using Dalriza.SDB.Sequence;

/// <summary>
/// The control that shows a sequence diagram on screen: it makes the views of the diagram's
/// header and body (through the same view factory the printers use), lays them out, paints
/// them layer by layer, and keeps the selection. Diagram units are hundredths of an inch, one
/// to a pixel at 100% zoom.
/// </summary>
public partial class DiagramView2 : DragContext, IDiagramView, IDiagramElementUI, IScrollable
{
	private static readonly ZLayer[] s_paintOrder = new ZLayer[]
	{
		ZLayer.Background, ZLayer.Swimlane, ZLayer.Guideline, ZLayer.Header,
		ZLayer.Lifeline, ZLayer.BodyFlow, ZLayer.BodyFree
	};

	private SelectionHistory m_selection = new SelectionHistory();
	private UIFactory m_factory;
	private DocumentInfoBase m_diagram;
	private ElementGroupUI m_headerUI;
	private BodyElementUI m_bodyUI;
	private Font m_defaultFont;
	private DiagramColor m_background;
	private Rectangle m_extent = Rectangle.Empty;
	private Rectangle m_bounds = Rectangle.Empty;
	private float m_zoom = 1f;
	private Point m_scroll = Point.Empty;
	private ArrayList m_cutElements = new ArrayList();
	private Point[] m_dropGuide;
	private Graphics m_measureGraphics;

	public event ElementEventHandler LinkStatus;
	public event EventHandler ScrollInfoChanged;

	public DiagramView2()
	{
		using (SequenceDiagramPrinter printer = new SequenceDiagramPrinter())
			m_factory = printer.ElementFactory;
		m_background = new DiagramColor(Color.White);
		m_background.Alpha = Alpha.Opaque;
		m_defaultFont = new Font(StringDecoder.DecodeString("\u001B(3;6"), 8.25f);
		BackColor = Color.White;
		DoubleBuffered = true;
		m_selection.Changed += new EventHandler(SelectionChanged);
		CreateControllers();
	}

	#region Diagram
	/// <summary>
	/// The diagram shown; setting it builds the views.
	/// </summary>
	public DocumentInfoBase Diagram
	{
		get {return m_diagram;}
		set
		{
			if (m_diagram != null)
				m_diagram.Updated -= new EventHandler(DiagramUpdated);
			m_diagram = value;
			m_selection.Clear();
			if (m_diagram != null)
			{
				m_diagram.Updated += new EventHandler(DiagramUpdated);
				try
				{
					m_defaultFont = new Font(m_diagram.DefaultFontName, m_diagram.DefaultFontSize);
				}
				catch (ArgumentException)
				{
				}
			}
			UpdateDiagram(ModelUpdateEventType.InitialUpdate);
		}
	}

	public EditContext SequenceDiagram
	{
		get {return m_diagram as EditContext;}
	}

	/// <summary>
	/// The selected element views.
	/// </summary>
	public SelectionHistory DiagramView
	{
		get {return m_selection;}
	}

	public ElementGroupUI HeaderUI
	{
		get {return m_headerUI;}
	}

	public BodyElementUI BodyUI
	{
		get {return m_bodyUI;}
	}

	/// <summary>
	/// The area the diagram takes, in diagram units.
	/// </summary>
	public Rectangle DiagramExtent
	{
		get {return m_extent;}
	}

	public float Zoom
	{
		get {return m_zoom;}
		set
		{
			m_zoom = Math.Max(0.1f, value);
			UpdateScrollSize();
			Invalidate();
		}
	}

	private void DiagramUpdated(object sender, EventArgs e)
	{
		ModelUpdateEventArgs args = e as ModelUpdateEventArgs;
		UpdateDiagram(args == null ? ModelUpdateEventType.ContentChange : args.UpdateType);
	}

	/// <summary>
	/// Follows a change of the diagram: builds the views again for a change of structure,
	/// updates them for a change of content, and lays them out.
	/// </summary>
	public void UpdateDiagram(ModelUpdateEventType updateType)
	{
		EditContext diagram = SequenceDiagram;
		if (diagram == null)
		{
			m_headerUI = null;
			m_bodyUI = null;
			m_extent = Rectangle.Empty;
			Invalidate();
			return;
		}
		if (m_headerUI == null || updateType >= ModelUpdateEventType.StructuralChange)
		{
			m_selection.Clear();
			m_headerUI = (ElementGroupUI)CreateElementUI(diagram.Header, null);
			m_bodyUI = (BodyElementUI)CreateElementUI(diagram.Body, null);
		}
		if (m_headerUI != null)
			m_headerUI.Update(updateType);
		if (m_bodyUI != null)
			m_bodyUI.Update(updateType);
		LayoutDiagram();
		Invalidate();
	}

	/// <summary>
	/// Places the header across the width and the body under it.
	/// </summary>
	public void LayoutDiagram()
	{
		if (m_headerUI == null || m_bodyUI == null)
			return;
		int margin = PerformDUScaling(DU.Six, false);
		int width = Math.Max(1, (int)(ClientSize.Width / m_zoom) - 2 * margin);
		Size headerSize = m_headerUI.MinimumRequiredSize();
		width = Math.Max(width, headerSize.Width);
		m_headerUI.Bounds = new Rectangle(margin, margin, width, headerSize.Height);
		m_headerUI.PositionElements();
		m_bodyUI.Bounds = new Rectangle(margin, m_headerUI.Bounds.Bottom + 1, width, 0);
		m_bodyUI.Layout();
		Size bodySize = m_bodyUI.MinimumRequiredSize();
		m_bodyUI.Bounds = new Rectangle(margin, m_headerUI.Bounds.Bottom + 1, width, bodySize.Height);
		m_bodyUI.PositionElements();
		m_extent = Rectangle.Union(m_headerUI.Bounds, m_bodyUI.GetBounds());
		m_extent = Rectangle.FromLTRB(0, 0, m_extent.Right + margin, m_extent.Bottom + margin);
		m_bounds = m_extent;
		UpdateScrollSize();
	}

	private void UpdateScrollSize()
	{
		ScrollTo(m_scroll);
		if (ScrollInfoChanged != null)
			ScrollInfoChanged(this, EventArgs.Empty);
	}

	/// <summary>
	/// The size of the diagram at the zoom, in pixels.
	/// </summary>
	private Size ZoomedExtent
	{
		get {return new Size((int)(m_extent.Width * m_zoom), (int)(m_extent.Height * m_zoom));}
	}

	/// <summary>
	/// Scrolls the view so that the point (in pixels of the zoomed diagram) is at its top left corner.
	/// </summary>
	public void ScrollTo(Point point)
	{
		Size extent = ZoomedExtent;
		int x = Math.Max(0, Math.Min(point.X, extent.Width - ClientSize.Width));
		int y = Math.Max(0, Math.Min(point.Y, extent.Height - ClientSize.Height));
		if (m_scroll == new Point(x, y))
			return;
		m_scroll = new Point(x, y);
		Invalidate();
	}

	/// <summary>
	/// Sets a scroll bar (the horizontal or the vertical one) to the zoomed diagram's size, the room shown and the position.
	/// </summary>
	public void SetScrollInfo(bool horizontal, Infragistics.Win.UltraWinScrollBar.UltraScrollBar scrollBar)
	{
		int extent = horizontal ? ZoomedExtent.Width : ZoomedExtent.Height;
		int room = Math.Max(1, horizontal ? ClientSize.Width : ClientSize.Height);
		scrollBar.Minimum = 0;
		scrollBar.Maximum = Math.Max(extent, room);
		scrollBar.LargeChange = room;
		scrollBar.Value = horizontal ? m_scroll.X : m_scroll.Y;
		scrollBar.Enabled = extent > room;
	}

	public void PerformHorizontalScroll(ScrollEventArgs e)
	{
		ScrollTo(new Point(e.NewValue, m_scroll.Y));
	}

	public void PerformVerticalScroll(ScrollEventArgs e)
	{
		ScrollTo(new Point(m_scroll.X, e.NewValue));
	}
	#endregion

	#region Painting
	protected override void OnPaint(PaintEventArgs e)
	{
		base.OnPaint(e);
		GraphicsState state = e.Graphics.Save();
		try
		{
			e.Graphics.TranslateTransform(-m_scroll.X, -m_scroll.Y);
			e.Graphics.ScaleTransform(m_zoom, m_zoom);
			RenderDiagram(e.Graphics);
			PaintInsertionPosition(e.Graphics);
			if (m_dropGuide != null && m_dropGuide.Length > 1)
			{
				using (Pen pen = new Pen(DiagramElementUI.DropIndicatorColor, 2))
					e.Graphics.DrawLines(pen, m_dropGuide);
			}
		}
		finally
		{
			e.Graphics.Restore(state);
		}
	}

	/// <summary>
	/// Paints the diagram in diagram units: background, then each layer of the header and body.
	/// </summary>
	public void RenderDiagram(Graphics graphics)
	{
		m_measureGraphics = graphics;
		try
		{
			using (SolidBrush brush = new SolidBrush(m_background.GetColor()))
				graphics.FillRectangle(brush, m_extent);
			SmoothingMode mode = graphics.SmoothingMode;
			graphics.SmoothingMode = SmoothingMode.AntiAlias;
			foreach (ZLayer layer in s_paintOrder)
			{
				if (m_headerUI != null)
					m_headerUI.Draw(graphics, m_extent, layer);
				if (m_bodyUI != null)
					m_bodyUI.Draw(graphics, m_extent, layer);
			}
			graphics.SmoothingMode = mode;
		}
		finally
		{
			m_measureGraphics = null;
		}
	}

	protected override void OnResize(EventArgs e)
	{
		base.OnResize(e);
		if (m_headerUI != null)
		{
			LayoutDiagram();
			Invalidate();
		}
	}
	#endregion

	#region Pointer
	/// <summary>
	/// A point of the control in diagram units.
	/// </summary>
	public Point ConvertClientToLogical(Point point)
	{
		return new Point((int)((point.X + m_scroll.X) / m_zoom), (int)((point.Y + m_scroll.Y) / m_zoom));
	}

	public Point ConvertLogicalToClient(Point point)
	{
		return new Point((int)(point.X * m_zoom) - m_scroll.X, (int)(point.Y * m_zoom) - m_scroll.Y);
	}

	/// <summary>
	/// The selectable element view at a point in diagram units, or null.
	/// </summary>
	public DiagramElementUI GetElementUIAtPoint(Point logical)
	{
		DiagramElementUI found = null;
		if (m_bodyUI != null)
			found = m_bodyUI.GetSelectionElementUIAtPoint(logical);
		if (found == null && m_headerUI != null)
			found = m_headerUI.GetSelectionElementUIAtPoint(logical);
		return found;
	}

	protected override void OnMouseDown(MouseEventArgs e)
	{
		Focus();
		if (e.Button == MouseButtons.Left)
		{
			DiagramElementUI hit = GetElementUIAtPoint(ConvertClientToLogical(e.Location));
			if ((Control.ModifierKeys & Keys.Control) != 0 && hit != null)
			{
				if (m_selection.Contains(hit))
					m_selection.Remove(hit);
				else
					m_selection.Add(hit);
			}
			else if (hit == null || !m_selection.Contains(hit))
			{
				m_selection.Select(hit);
			}
		}
		base.OnMouseDown(e);
	}

	protected override IDragDropHandler GetDragHandler(Point point, bool copy)
	{
		DiagramElementUI hit = GetElementUIAtPoint(ConvertClientToLogical(point));
		if (hit == null || !hit.IsDraggable)
			return null;
		return hit.GetDragEffect(this, ConvertClientToLogical(point), copy);
	}

	private void SelectionChanged(object sender, EventArgs e)
	{
		Invalidate();
	}
	#endregion

	#region Drag and drop
	/// <summary>
	/// Draws a dashed frame for a dragged box (in diagram units) and returns it in screen
	/// coordinates, for ClearReversibleFrame.
	/// </summary>
	public Rectangle DrawReversibleFrame(Rectangle logical, FrameStyle style)
	{
		Point topLeft = PointToScreen(ConvertLogicalToClient(logical.Location));
		Rectangle frame = new Rectangle(topLeft, new Size((int)(logical.Width * m_zoom), (int)(logical.Height * m_zoom)));
		ControlPaint.DrawReversibleFrame(frame, BackColor, style);
		return frame;
	}

	public void ClearReversibleFrame(Rectangle frame, FrameStyle style)
	{
		ControlPaint.DrawReversibleFrame(frame, BackColor, style);
	}

	/// <summary>
	/// Where flow elements dragged to a point would go in: the body's insertion position there.
	/// </summary>
	public DropTarget FindDropTarget(Point point, DiagramElementUI source, ArrayList items, out bool valid)
	{
		valid = false;
		if (m_bodyUI == null)
			return DropTarget.None;
		Point logical = ConvertClientToLogical(point);
		int location = m_bodyUI.GetInsertionPositionLocation(logical, false);
		valid = m_bodyUI.IsValidDropLocation(location, items);
		m_dropGuide = valid ? m_bodyUI.GetInsertionPositionLinesAt(location) : null;
		Invalidate();
		return new DropTarget(location, InsertionPositionArea.Body);
	}

	public void HideDropGuide()
	{
		m_dropGuide = null;
		Invalidate();
	}

	/// <summary>
	/// Moves (or copies) the dragged flow elements to the drop target; the drop guide goes.
	/// </summary>
	public void DropElements(DropTarget target, DiagramElementUI source, ArrayList items, bool copy)
	{
		HideDropGuide();
		EditContext diagram = SequenceDiagram;
		if (diagram == null || target == null || target.IsNone)
			return;
		ArrayList elements = new ArrayList();
		foreach (LayoutElement item in items)
		{
			if (item.Element != null)
				elements.Add(item.Element);
		}
		if (elements.Count > 0 && copy)
			diagram.Body.PasteElements(target.Location, diagram.Body, elements, copy, true);
		else if (elements.Count > 0)
			MoveFlowElements(target.Location, elements);
	}

	/// <summary>
	/// Moves body elements to an insertion position (the paste rules place it as if they were taken out
	/// first), as one undoable action: undo takes them from there and puts each back where it stood.
	/// </summary>
	public void MoveFlowElements(int location, ArrayList elements)
	{
		EditContext diagram = SequenceDiagram;
		SequenceBody body = diagram.Body;
		CompositeAction action = new CompositeAction("Move");
		SequenceElementList moved = new SequenceElementList(diagram);
		int removed = 0;
		foreach (DiagramElement element in body.SubElements)
		{
			if (!elements.Contains(element))
				continue;
			action.AddAction(new DeleteCommand(diagram.GetOwner(), element, body.GetElementLocation(element) - removed, null, 10, "Move"));
			removed += element.TotalInsertionPositions;
			moved.AddElement((Element2)element);
		}
		if (moved.Elements.Count == 0)
			return;
		body.PasteElements(location, body, moved.Elements, false, false);
		action.AddAction(new InsertCommand(diagram, diagram.GetOwner(), moved, new DropTarget(body.GetElementLocation((DiagramElement)moved.Elements[0]), InsertionPositionArea.Body), 10, "Move"));
		diagram.AddCommandAction(action, true);
	}

	/// <summary>
	/// Moves freely placed elements (free notes) to the frames (in diagram units) they were dragged to (with copy,
	/// puts copies of them there), as one undoable action.
	/// </summary>
	public void MoveElements(ArrayList items, Rectangle[] frames, bool copy)
	{
		CompositeAction action = new CompositeAction(copy ? "Copy" : "Move");
		for (int i = 0; i < items.Count && i < frames.Length; i++)
		{
			FreeNoteView item = items[i] as FreeNoteView;
			if (item != null)
				action.AddAction(item.MoveTo(frames[i].Location, copy));
		}
		if (SequenceDiagram != null)
			SequenceDiagram.AddCommandAction(action, true);
		Invalidate();
	}
	#endregion

	#region IDiagramView
	public LayoutElement CreateElementUI(Element2 element, LayoutElement parent)
	{
		LayoutElement view = m_factory.CreateElementUI(element);
		if (view != null)
		{
			view.SetContext(this);
			view.Parent = parent;
		}
		return view;
	}

	public LayoutElement CreateElementUI(string key, LayoutElement parent)
	{
		LayoutElement view = m_factory.CreateElementUI(key);
		if (view != null)
		{
			view.SetContext(this);
			view.Parent = parent;
		}
		return view;
	}

	public bool ShowReferenceIndicators
	{
		get {return true;}
	}

	public int PerformDUScaling(Colour value, bool horizontal)
	{
		return (int)(value.GetBase100Value() * 100);
	}

	public Colour PerformDUScaling(int value, bool horizontal)
	{
		return new Colour(value / 100.0, DMUnit.Inches);
	}

	public Graphics GetGraphics()
	{
		if (m_measureGraphics != null)
			return m_measureGraphics;
		if (IsHandleCreated)
			return CreateGraphics();
		return Graphics.FromImage(new Bitmap(1, 1));
	}

	public void ReleaseGraphics(Graphics graphics)
	{
		if (graphics != m_measureGraphics)
			graphics.Dispose();
	}

	public Font DefaultDiagramFont
	{
		get {return m_defaultFont;}
		set {m_defaultFont = value;}
	}

	public Font CreateDiagramFont(string familyName, float size, FontStyle style)
	{
		return new Font(familyName, size, style, GraphicsUnit.Point);
	}

	public float GetSizeInPoints(Font font)
	{
		return font.SizeInPoints;
	}

	public DiagramColor DiagramBackgroundColor
	{
		get {return m_background;}
	}

	/// <summary>
	/// The elements on the clipboard to be cut, which are painted hatched.
	/// </summary>
	public ArrayList CutElements
	{
		get {return m_cutElements;}
	}

	public bool IsElementUICut(LayoutElement elementUI)
	{
		return elementUI.Element != null && m_cutElements.Contains(elementUI.Element);
	}

	Rectangle IDiagramView.Rectangle
	{
		get {return m_bounds;}
		set {m_bounds = value;}
	}

	public bool IsPrinting
	{
		get {return false;}
	}
	#endregion

	/// <summary>
	/// The classifier of the header element named by the text, or null.
	/// </summary>
	public IClassifier FindClassifier(string name)
	{
		EditContext diagram = SequenceDiagram;
		if (diagram == null)
			return null;
		ElementData element = diagram.FindElementData(name);
		return element == null ? null : element.Classifier;
	}

	/// <summary>
	/// Links a classifier made as temporary to the diagram: it is offered to the lifelines (the page then picks it for
	/// the lifeline it edits).
	/// </summary>
	public void LinkNewclassifier(IClassifier classifier)
	{
		if (classifier != null)
			classifier.Temporary = false;
	}

	#region IDiagramElementUI
	public void LinkStatusChanged(DiagramElementUI elementUI, DiagramLinkAction action)
	{
		if (LinkStatus != null && elementUI.Element != null)
			LinkStatus(this, new DiagramLinkEventArgs(action, elementUI.Element.ElementId));
	}

	public DiagramElementUI GetMatchingElementUI(DiagramElement element)
	{
		if (element == null)
			return null;
		if (element.IsHeaderElement && m_headerUI != null)
			return m_headerUI.GetMatchingElementUI(element);
		if (m_bodyUI != null)
			return m_bodyUI.GetMatchingElementUI(element);
		return null;
	}

	public bool DisplayElementDocumentationDataTips
	{
		get
		{
			EditContext diagram = SequenceDiagram;
			return diagram != null && diagram.ShowDocumentationTips;
		}
	}
	#endregion

	protected override void Dispose(bool disposing)
	{
		if (disposing && m_diagram != null)
			m_diagram.Updated -= new EventHandler(DiagramUpdated);
		base.Dispose(disposing);
	}
}
