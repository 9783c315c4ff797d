using System;
using System.Collections;
using System.Drawing;
using System.Windows.Forms;
using Dalriza.Controller;
using Dalriza.SDB;
using Dalriza.SDB.Sequence;

/// <summary>
/// The diagram view as the host of the library's controllers (its element views are their items): a
/// CompositeController hands the keys to the in-place editor (InlineEditController: an element's text in a
/// text box), the wheel to the view (scrolling; with Ctrl, zooming) and the pointer's passing to the
/// HoverController (an element's documentation in a tip, View > Element Documentation Tips). The keys and a
/// press on the body's empty room also go to the InsertionPointDragController: they move the insertion point
/// (a place between body elements, where the Diagram menu's adds go in) and, with Shift or a drag, select the
/// elements they pass. The press, the release and the drags of elements stay the view's own.
/// </summary>
public partial class DiagramView2 : ControllerHost, IScrollHandler, IWheelHost, cR, IInsertionPositionHandler
{
	private CompositeController m_controller;
	private InlineEditController m_editController;
	private HoverController m_hoverController;
	private InsertionPointDragController m_insertionController;
	private DropTarget m_insertionPosition;
	private DropTarget m_pivotPosition;
	private ToolTip m_dataTip = new ToolTip();
	private string m_dataTipText;
	private Point m_pointer;

	private void CreateControllers()
	{
		m_controller = new CompositeController(this);
		m_editController = new InlineEditController(this, false);
		m_hoverController = new HoverController(this);
		m_insertionController = new InsertionPointDragController(this, true, true);
		MouseDown += new MouseEventHandler(ControllerMouseDown);
		MouseUp += new MouseEventHandler(ControllerMouseUp);
	}

	/// <summary>
	/// Edits the text of the one selected element in place; false when not one element is selected.
	/// </summary>
	public bool RenameSelection()
	{
		if (m_selection.Count != 1)
			return false;
		m_editController.EnterEditMode(m_selection.Primary, EnterEditModeReason.Keyboard);
		return m_editController.IsEditorActive;
	}

	protected override void OnKeyDown(KeyEventArgs e)
	{
		m_controller.OnKeyDown(e);
		base.OnKeyDown(e);
	}

	/// <summary>
	/// Runs an insertion point command of the Edit menu: the key it stands for goes to the insertion point's controller.
	/// </summary>
	public bool MoveInsertionPoint(Keys key)
	{
		return m_insertionController.OnKeyDown(new KeyEventArgs(key));
	}

	protected override bool IsInputKey(Keys keyData)
	{
		switch (keyData & Keys.KeyCode)
		{
			case Keys.Left: case Keys.Right: case Keys.Up: case Keys.Down:
			case Keys.PageUp: case Keys.PageDown: case Keys.Home: case Keys.End:
				return true;
		}
		return base.IsInputKey(keyData);
	}

	/// <summary>
	/// After the view's own handling of a press (a press on an element selects it and takes the insertion point away).
	/// </summary>
	private void ControllerMouseDown(object sender, MouseEventArgs e)
	{
		if (e.Button == MouseButtons.Left && HitTest(e.Location) != null)
			SetCurrentInsertionPosition(null, false);
		ControllerMouseEvent mouseEvent = new ControllerMouseEvent(e.Button, MouseAction.Down, e.Location);
		m_controller.OnMouseDown(ref mouseEvent);
	}

	private void ControllerMouseUp(object sender, MouseEventArgs e)
	{
		ControllerMouseEvent mouseEvent = new ControllerMouseEvent(e.Button, MouseAction.Up, e.Location);
		m_controller.OnMouseUp(ref mouseEvent);
	}

	protected override void OnMouseMove(MouseEventArgs e)
	{
		m_pointer = e.Location;
		ControllerMouseEvent mouseEvent = new ControllerMouseEvent(e.Button, MouseAction.Move, e.Location);
		m_controller.OnMouseMove(ref mouseEvent);
		base.OnMouseMove(e);
	}

	protected override void OnMouseLeave(EventArgs e)
	{
		ControllerMouseEvent mouseEvent = new ControllerMouseEvent(MouseButtons.None, MouseAction.Leave, m_pointer);
		m_controller.OnMouseLeave(ref mouseEvent);
		base.OnMouseLeave(e);
	}

	/// <summary>
	/// Leaving the view (for another tab) leaves the element under the pointer: its data tip goes.
	/// </summary>
	protected override void OnLeave(EventArgs e)
	{
		OnMouseLeave(e);
		base.OnLeave(e);
	}

	protected override void OnMouseWheel(MouseEventArgs e)
	{
		m_controller.OnMouseWheel(e);
		base.OnMouseWheel(e);
	}

	#region IWheelHost
	/// <summary>
	/// Scrolls up (down for negative lines) by lines of the view's font.
	/// </summary>
	public void MouseWheelScroll(int lines, double notches)
	{
		ScrollTo(new Point(m_scroll.X, m_scroll.Y - lines * Font.Height));
		UpdateScrollSize();
	}

	/// <summary>
	/// Zooms in (out for negative steps) by the steps of View > Zoom In.
	/// </summary>
	public void MouseWheelZoom(int steps, double notches)
	{
		Zoom = m_zoom * (float)Math.Pow(1.25, steps);
	}
	#endregion

	#region cR: data tips
	/// <summary>
	/// The text of the data tip shown, or null.
	/// </summary>
	public string DataTipText
	{
		get {return m_dataTipText;}
	}

	/// <summary>
	/// Shows the element's data tip (its documentation) under the pointer where the element's view says it needs one
	/// (in the tab in front only).
	/// </summary>
	public void MouseEnterItem(IControllerItem item)
	{
		IDataTipProvider provider = item as IDataTipProvider;
		Point logical = ConvertClientToLogical(m_pointer);
		if (provider == null || !provider.NeedsDataTip(logical, null) || (ParentForm.IsMdiChild && ParentForm.MdiParent.ActiveMdiChild != ParentForm))
			return;
		m_dataTipText = provider.GetDataTipText(logical, null);
		m_dataTip.Show(m_dataTipText, this, m_pointer.X, m_pointer.Y + SystemInformation.CursorSize.Height);
	}

	public void MouseOverItem(IControllerItem item, Point p)
	{
	}

	public void MouseLeaveItem(IControllerItem item)
	{
		if (m_dataTipText == null)
			return;
		m_dataTip.Hide(this);
		m_dataTipText = null;
	}
	#endregion

	#region ControllerHost
	public Control GetControl()
	{
		return this;
	}

	public IControllerItem HitTest(Point p)
	{
		return GetElementUIAtPoint(ConvertClientToLogical(p));
	}

	public bool PerformHitTest(ref ControllerMouseEvent mouseEvent)
	{
		return true;
	}

	/// <summary>
	/// The hover controller; over no element also the insertion point's.
	/// </summary>
	public ArrayList GetMouseControllers(IControllerItem item, ref ControllerMouseEvent mouseEvent)
	{
		if (item == null)
			return new ArrayList(new object[] {m_hoverController, m_insertionController});
		return new ArrayList(new object[] {m_hoverController});
	}

	public ArrayList GetKeyboardControllers()
	{
		return new ArrayList(new object[] {m_editController, m_insertionController});
	}

	public ArrayList GetAllControllers()
	{
		return new ArrayList(new object[] {m_editController, m_hoverController, m_insertionController});
	}

	void ControllerHost.OnMouseUp(ref ControllerMouseEvent mouseEvent)
	{
	}

	public void ClearSelection()
	{
		m_selection.Clear();
	}
	#endregion

	#region IInsertionPositionHandler: the insertion point
	/// <summary>
	/// The insertion point (a body location), or null when there is none.
	/// </summary>
	public DropTarget InsertionPosition
	{
		get {return m_insertionPosition;}
	}

	/// <summary>
	/// The number of insertion positions of the body (0 to this less one).
	/// </summary>
	private int InsertionPositionCount
	{
		get {return m_bodyUI == null ? 0 : m_bodyUI.GetInsertionPositionLocations();}
	}

	private static DropTarget BodyPosition(int location)
	{
		return new DropTarget(location, InsertionPositionArea.Body);
	}

	/// <summary>
	/// Draws the insertion point where the body's insertion position lines are.
	/// </summary>
	private void PaintInsertionPosition(Graphics graphics)
	{
		if (m_insertionPosition == null || m_bodyUI == null || m_insertionPosition.Location >= InsertionPositionCount)
			return;
		Point[] lines = m_bodyUI.GetInsertionPositionLinesAt(m_insertionPosition.Location);
		if (lines.Length > 1)
		{
			using (Pen pen = new Pen(SystemColors.Highlight, 2))
				graphics.DrawLines(pen, lines);
		}
	}

	public IComparableMatch GetInsertionPosition(Point p, bool selectRows)
	{
		Point logical = ConvertClientToLogical(p);
		if (m_bodyUI == null || logical.Y < m_bodyUI.Bounds.Top)
			return null;
		return BodyPosition(m_bodyUI.GetInsertionPositionLocation(logical, false));
	}

	/// <summary>
	/// The insertion point; with none, the position after the selected body elements (or the body's end).
	/// </summary>
	public IComparableMatch GetCurrentInsertionPosition()
	{
		if (m_insertionPosition != null)
			return BodyPosition(Math.Min(m_insertionPosition.Location, Math.Max(0, InsertionPositionCount - 1)));
		int location = -1;
		foreach (DiagramElement element in m_selection.GetElements())
		{
			if (SequenceDiagram.Body.Contains(element))
				location = Math.Max(location, SequenceDiagram.Body.GetElementLocation(element) + element.TotalInsertionPositions);
		}
		return BodyPosition(location < 0 ? Math.Max(0, InsertionPositionCount - 1) : Math.Min(location, InsertionPositionCount - 1));
	}

	public void SetCurrentInsertionPosition(IComparableMatch position)
	{
		SetCurrentInsertionPosition(position, true);
	}

	/// <summary>
	/// Moves the insertion point (null takes it away: Shift then extends from the selection), scrolling it into
	/// sight when asked.
	/// </summary>
	public void SetCurrentInsertionPosition(IComparableMatch position, bool scroll)
	{
		m_insertionPosition = (DropTarget)position;
		if (m_insertionPosition == null)
			m_pivotPosition = (DropTarget)GetCurrentInsertionPosition();
		else if (scroll && m_bodyUI != null)
		{
			Point[] lines = m_bodyUI.GetInsertionPositionLinesAt(m_insertionPosition.Location);
			int y = lines.Length == 0 ? -1 : ConvertLogicalToClient(lines[0]).Y;
			if (lines.Length > 0 && (y < 0 || y > ClientSize.Height))
			{
				ScrollTo(new Point(m_scroll.X, m_scroll.Y + y - ClientSize.Height / 2));
				UpdateScrollSize();
			}
		}
		Invalidate();
	}

	public IComparableMatch GetPivotInsertionPosition()
	{
		return m_pivotPosition == null ? GetCurrentInsertionPosition() : m_pivotPosition;
	}

	public void SetPivotInsertionPosition(IComparableMatch position)
	{
		m_pivotPosition = (DropTarget)position;
	}

	/// <summary>
	/// The position a number of places further (back for negative), kept within the body.
	/// </summary>
	private IComparableMatch MoveBy(IComparableMatch position, int places)
	{
		int location = ((DropTarget)position).Location + places;
		return BodyPosition(Math.Max(0, Math.Min(location, InsertionPositionCount - 1)));
	}

	/// <summary>
	/// The position a view's height further (back for negative), at least one place.
	/// </summary>
	private IComparableMatch MoveByPage(IComparableMatch position, int direction)
	{
		int location = ((DropTarget)position).Location;
		Point[] lines = m_bodyUI == null ? new Point[0] : m_bodyUI.GetInsertionPositionLinesAt(location);
		if (lines.Length == 0)
			return MoveBy(position, direction);
		Point target = new Point(lines[0].X, lines[0].Y + direction * (int)(ClientSize.Height / m_zoom));
		int moved = m_bodyUI.GetInsertionPositionLocation(target, false);
		if ((moved - location) * direction <= 0)
			return MoveBy(position, direction);
		return MoveBy(position, moved - location);
	}

	public IComparableMatch MoveInsertionPositionUp(IComparableMatch position, bool control, bool shift)
	{
		return MoveBy(position, -1);
	}

	public IComparableMatch MoveInsertionPositionDown(IComparableMatch position, bool control, bool shift)
	{
		return MoveBy(position, 1);
	}

	public IComparableMatch MoveInsertionPositionLeft(IComparableMatch position, bool control, bool shift)
	{
		return MoveBy(position, -1);
	}

	public IComparableMatch MoveInsertionPositionRight(IComparableMatch position, bool control, bool shift)
	{
		return MoveBy(position, 1);
	}

	public IComparableMatch MoveInsertionPositionPageUp(IComparableMatch position, bool control, bool shift)
	{
		return MoveByPage(position, -1);
	}

	public IComparableMatch MoveInsertionPositionPageDown(IComparableMatch position, bool control, bool shift)
	{
		return MoveByPage(position, 1);
	}

	public IComparableMatch MoveInsertionPositionHome(IComparableMatch position, bool control, bool shift)
	{
		return BodyPosition(0);
	}

	public IComparableMatch MoveInsertionPositionEnd(IComparableMatch position, bool control, bool shift)
	{
		return BodyPosition(Math.Max(0, InsertionPositionCount - 1));
	}

	/// <summary>
	/// Selects the views of the body elements between two positions.
	/// </summary>
	public void SelectPositionRange(IComparableMatch from, IComparableMatch to, IComparableMatch pivot, bool selectRows, bool select)
	{
		foreach (DiagramElementUI view in GetElementUIsBetween(from, to))
		{
			if (!m_selection.Contains(view))
				m_selection.Add(view);
		}
	}

	public void UnselectPositionRange(IComparableMatch from, IComparableMatch to, IComparableMatch pivot, bool selectRows, bool select)
	{
		foreach (DiagramElementUI view in GetElementUIsBetween(from, to))
			m_selection.Remove(view);
	}

	private ArrayList GetElementUIsBetween(IComparableMatch from, IComparableMatch to)
	{
		ArrayList views = new ArrayList();
		int first = Math.Min(((DropTarget)from).Location, ((DropTarget)to).Location);
		int last = Math.Max(((DropTarget)from).Location, ((DropTarget)to).Location);
		for (int location = first; location < last && m_bodyUI != null; location++)
		{
			DiagramElementUI view = m_bodyUI.GetElementUIAtLocation(location, true, true);
			if (view != null && view.IsSelectable && !views.Contains(view))
				views.Add(view);
		}
		return views;
	}

	public bool InsertionPositionDragStarted()
	{
		return true;
	}

	public void InsertionPositionDragCompleted()
	{
	}
	#endregion

	#region IScrollHandler: in-place editing
	public bool ShouldEditItem(IControllerItem item, EnterEditModeReason reason)
	{
		DiagramElementUI view = item as DiagramElementUI;
		return view != null && view.Element != null && SequenceDiagram != null;
	}

	/// <summary>
	/// A text box over the element's view, holding its text.
	/// </summary>
	public Control EditItem(IControllerItem item)
	{
		DiagramElementUI view = (DiagramElementUI)item;
		Rectangle area = view.DiagramRectangle;
		TextBox editor = new TextBox();
		editor.Text = GetEditText(view);
		editor.Location = ConvertLogicalToClient(area.Location);
		editor.Width = Math.Max(80, (int)(area.Width * m_zoom));
		Controls.Add(editor);
		editor.SelectAll();
		editor.Focus();
		return editor;
	}

	/// <summary>
	/// Gives the element the edited text, undoably.
	/// </summary>
	public void ExitEditMode(IControllerItem item, Control editor)
	{
		DiagramElementUI view = (DiagramElementUI)item;
		string text = editor.Text;
		ClearEdit(item, editor);
		if (text == GetEditText(view))
			return;
		Element2 element = view.Element;
		Element2 before = element.SaveContents();
		if (view is TextElementView || view is NoteView || view is OperationShape || view is DoubleBarElementView)
			element.Text = text;
		else if (element is ElementData)
			((ElementData)element).Name = text;
		else if (element is ElementBase)
			((ElementBase)element).Name = text;
		else
			element.Text = text;
		SequenceDiagram.AddCommandAction(new ElementEditCommand(element, before, "Rename"), true);
		SequenceDiagram.GenerateUpdateEvent();
	}

	public void CancelEdit(IControllerItem item, Control editor)
	{
		ClearEdit(item, editor);
	}

	public void ClearEdit(IControllerItem item, Control editor)
	{
		Controls.Remove(editor);
		editor.Dispose();
		Focus();
	}

	/// <summary>
	/// The text an element's view shows: a note's, a block's or a double bar's text, else the element's name.
	/// </summary>
	private static string GetEditText(DiagramElementUI view)
	{
		Element2 element = view.Element;
		if (view is TextElementView || view is NoteView || view is OperationShape || view is DoubleBarElementView)
			return element.Text;
		if (element is ElementData)
			return ((ElementData)element).Name;
		if (element is ElementBase)
			return ((ElementBase)element).Name;
		return element.Text;
	}
	#endregion
}
