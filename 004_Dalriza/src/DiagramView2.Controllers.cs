using System;
using System.Collections;
using System.Drawing;
using System.Windows.Forms;
using Dalriza.Controller;
using Dalriza.SDB;

/// <summary>
/// The diagram view as the host of the library's controllers (its element views are their items): a
/// CompositeController hands the keys to the in-place editor (InlineEditController: an element's text in a
/// text box), the wheel to the view (scrolling; with Ctrl, zooming) and the pointer's passing to the
/// HoverController (an element's documentation in a tip, View > Element Documentation Tips). The press, the
/// release and the drags stay the view's own.
/// </summary>
public partial class DiagramView2 : ControllerHost, IScrollHandler, IWheelHost, cR
{
	private CompositeController m_controller;
	private InlineEditController m_editController;
	private HoverController m_hoverController;
	private ToolTip m_dataTip = new ToolTip();
	private string m_dataTipText;
	private Point m_pointer;

	private void CreateControllers()
	{
		m_controller = new CompositeController(this);
		m_editController = new InlineEditController(this, false);
		m_hoverController = new HoverController(this);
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
	/// Shows the element's data tip (its documentation) under the pointer where the element's view says it needs one.
	/// </summary>
	public void MouseEnterItem(IControllerItem item)
	{
		IDataTipProvider provider = item as IDataTipProvider;
		Point logical = ConvertClientToLogical(m_pointer);
		if (provider == null || !provider.NeedsDataTip(logical, null))
			return;
		m_dataTipText = provider.GetDataTipText(logical, null);
		m_dataTip.Show(m_dataTipText, this, m_pointer.X, m_pointer.Y + Cursor.Size.Height);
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

	public ArrayList GetMouseControllers(IControllerItem item, ref ControllerMouseEvent mouseEvent)
	{
		return new ArrayList(new object[] {m_hoverController});
	}

	public ArrayList GetKeyboardControllers()
	{
		return new ArrayList(new object[] {m_editController});
	}

	public ArrayList GetAllControllers()
	{
		return new ArrayList(new object[] {m_editController, m_hoverController});
	}

	void ControllerHost.OnMouseUp(ref ControllerMouseEvent mouseEvent)
	{
	}

	public void ClearSelection()
	{
		m_selection.Clear();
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
		if (view is TextElementView || view is NoteView)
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
	/// The text an element's view shows: a note's text, else the element's name.
	/// </summary>
	private static string GetEditText(DiagramElementUI view)
	{
		Element2 element = view.Element;
		if (view is TextElementView || view is NoteView)
			return element.Text;
		if (element is ElementData)
			return ((ElementData)element).Name;
		if (element is ElementBase)
			return ((ElementBase)element).Name;
		return element.Text;
	}
	#endregion
}
