using System;
using System.Collections;
using System.Drawing;
using System.Text;
using System.Windows.Forms;
using Infragistics.Win.UltraWinToolbars;
using Dalriza.SDB;
using Dalriza.SDB.Sequence;

/// <summary>
/// The window (an MDI child tab of the main window) that shows a diagram node: its diagram in a
/// DiagramView2.
/// </summary>
public class ElementView2 : Form, IViewContainerHost, IFindTarget
{
	private ActionItem m_node;
	private DiagramView2 m_view;

	/// <summary>
	/// Prepares what every diagram window shares (the drawing resources).
	/// </summary>
	public static void Initialize()
	{
		DrawingHelpers.Initialize();
	}

	public ElementView2() : this(null)
	{
	}

	public ElementView2(ActionItem node)
	{
		m_view = new DiagramView2();
		ScrollHost host = new ScrollHost(m_view);
		host.Dock = DockStyle.Fill;
		Controls.Add(host);
		m_view.MouseDoubleClick += new MouseEventHandler(View_MouseDoubleClick);
		// the Delete key deletes the selection: the command router takes no key without Ctrl or Alt
		m_view.KeyDown += delegate(object sender, KeyEventArgs e) { if (e.KeyData == Keys.Delete) e.Handled = HandleCommand(Commands.EditDelete); };
		SetNode(node);
	}

	private void View_MouseDoubleClick(object sender, MouseEventArgs e)
	{
		DiagramElementUI hit = m_view.GetElementUIAtPoint(m_view.ConvertClientToLogical(e.Location));
		if (hit != null)
			EditElement(hit);
	}

	/// <summary>
	/// Opens the element's edit page (the blank page when no page edits it).
	/// </summary>
	public bool EditElement(DiagramElementUI element)
	{
		if (m_node == null || element == null)
			return false;
		ElementEditorBase page = ElementEditForm.CreatePage(m_view, element);
		if (page == null)
			page = new BlankEditorPanel();
		using (ElementEditForm form = new ElementEditForm(page, m_node.Diagram, element))
			form.ShowDialog(this);
		return true;
	}

	/// <summary>
	/// Offers the other kinds that the element's page makes; the page, opened for the kind chosen, puts a new
	/// element of that kind in the element's place (undoably).
	/// </summary>
	public bool ChangeElementType(DiagramElementUI element)
	{
		ElementEditorBase page = (m_node == null || element == null) ? null : ElementEditForm.CreatePage(m_view, element);
		if (page == null)
			return false;
		ArrayList itemTypes = new ArrayList();
		ArrayList kinds = new ArrayList();
		for (long itemType = 1; itemType <= LastItemType; itemType++)
		{
			Element2 kind = page.CreateElement(itemType);
			if (kind != null && kind.GetType() != element.Element.GetType() && !kinds.Contains(GetKindName(kind)))
			{
				itemTypes.Add(itemType);
				kinds.Add(GetKindName(kind));
			}
		}
		if (kinds.Count == 0)
		{
			page.Dispose();
			return false;
		}
		int chosen = ListChooser.Choose(this, "Change Element Type", kinds.ToArray(), null, 0);
		if (chosen < 0)
		{
			page.Dispose();
			return true;
		}
		using (ElementEditForm form = new ElementEditForm(page, m_node.Diagram, element, (long)itemTypes[chosen]))
			form.ShowDialog(this);
		return true;
	}

	// The highest item type a page makes an element of (the views' ItemType numbers).
	private const long LastItemType = 26;

	/// <summary>
	/// The name the program shows a kind under: the caption of the main window's Diagram menu tool that adds it,
	/// else its type's name.
	/// </summary>
	private string GetKindName(Element2 kind)
	{
		UltraToolbarsManager toolbars = MdiParent == null ? null : UltraToolbarsManager.FromForm(MdiParent);
		foreach (Commands command in Enum.GetValues(typeof(Commands)))
		{
			ElementBase made = CreateElement(command);
			if (toolbars != null && made != null && made.GetType() == kind.GetType() && toolbars.Tools.Exists(command.ToString()))
				return toolbars.Tools[command.ToString()].CaptionResolved.Replace("&", string.Empty);
		}
		return kind.GetType().Name;
	}

	/// <summary>
	/// Puts the body's elements back in an order (undo and redo of bring to front / send to back).
	/// </summary>
	private void SetOrder(SequenceBody body, ArrayList order)
	{
		body.SubElements.Clear();
		body.SubElements.AddRange(order);
		body.SetDirty(ModelUpdateEventType.StructuralChange);
		m_node.Diagram.GenerateUpdateEvent();
	}

	/// <summary>
	/// Opens the lifeline page with no lifeline: OK adds an object lifeline with what was typed to the diagram's header.
	/// </summary>
	public bool AddLifeline()
	{
		if (m_node == null)
			return false;
		ElementEditorPage page = new ElementEditorPage();
		page.DiagramView = m_view;
		page.GetFirstTabStop();
		page.ResetPage();
		using (ElementEditForm form = new ElementEditForm(page, m_node.Diagram, null, new LifelineUI2().ItemType))
			form.ShowDialog(this);
		return true;
	}

	public void SetNode(ActionItem node)
	{
		m_node = node;
		Text = node == null ? string.Empty : node.Name;
		m_view.Diagram = node == null ? null : node.Diagram;
	}

	/// <summary>
	/// The diagram node the window shows.
	/// </summary>
	public ActionItem MainDiagram
	{
		get {return m_node;}
	}

	public DiagramView2 DiagramView
	{
		get {return m_view;}
	}

	private ArrayList m_nonModifyControls = new ArrayList();

	/// <summary>
	/// A control of the window whose changes do not change the diagram (a selector).
	/// </summary>
	public void RegisterNonModifyControl(Control control)
	{
		if (control != null && !m_nonModifyControls.Contains(control))
			m_nonModifyControls.Add(control);
	}

	public bool IsNonModifyControl(Control control)
	{
		return m_nonModifyControls.Contains(control);
	}

	/// <summary>
	/// Holds back the diagram view's updates while settings are loaded into the diagram.
	/// </summary>
	public void BeginLoadData()
	{
		if (m_node != null)
			m_node.Diagram.SuspendUpdates();
	}

	/// <summary>
	/// Lets the diagram view follow the diagram again, and updates it.
	/// </summary>
	public void EndLoadData()
	{
		if (m_node != null)
		{
			m_node.Diagram.ResumeUpdates();
			m_view.UpdateDiagram(Dalriza.SDB.ModelUpdateEventType.ContentChange);
		}
	}

	/// <summary>
	/// Follows the links the diagram's elements show (clicks and pointer passing).
	/// </summary>
	public void RegisterDiagramLinkActionClientHandler(ElementEventHandler handler)
	{
		m_view.LinkStatus += handler;
	}

	/// <summary>
	/// Selects the view of a diagram element that find found and scrolls it into sight.
	/// </summary>
	public void SelectFindObject(ModelNode node, object findObject)
	{
		DiagramElement element = findObject as DiagramElement;
		DiagramElementUI view = element == null ? null : m_view.GetMatchingElementUI(element);
		m_view.DiagramView.Select(view);
		if (view != null)
			m_view.ScrollTo(new Point((int)(view.Bounds.Left * m_view.Zoom), (int)(view.Bounds.Top * m_view.Zoom)));
		Activate();
	}

	/// <summary>
	/// Runs a command of the main window on the diagram; true when the window ran it.
	/// </summary>
	public bool HandleCommand(Commands command)
	{
		switch (command)
		{
			case Commands.ViewZoom50: m_view.Zoom = 0.5f; return true;
			case Commands.ViewZoom75: m_view.Zoom = 0.75f; return true;
			case Commands.ViewZoom100: m_view.Zoom = 1f; return true;
			case Commands.ViewZoom125: m_view.Zoom = 1.25f; return true;
			case Commands.ViewZoom150: m_view.Zoom = 1.5f; return true;
			case Commands.ViewZoom200: m_view.Zoom = 2f; return true;
			case Commands.ViewZoom400: m_view.Zoom = 4f; return true;
			case Commands.ViewZoomIn: m_view.Zoom = m_view.Zoom * 1.25f; return true;
			case Commands.ViewZoomOut: m_view.Zoom = m_view.Zoom / 1.25f; return true;
			case Commands.EditSelectAll:
				m_view.DiagramView.Clear();
				if (m_view.BodyUI != null)
				{
					foreach (DiagramElementUI view in m_view.BodyUI.SubElementUIs)
					{
						if (view.IsSelectable)
							m_view.DiagramView.Add(view);
					}
				}
				return true;
			case Commands.EditDelete:
			case Commands.EditClear:
				return DeleteSelection();
			case Commands.EditCut:
			case Commands.EditCopy:
				return CopySelection(command == Commands.EditCut);
			case Commands.EditPaste:
				return PasteClipboard();
			case Commands.EditRename:
				return m_view.RenameSelection();
			case Commands.ViewElementDocumentationTips:
				if (m_node == null)
					return false;
				m_node.Diagram.ShowDocumentationTips = !m_node.Diagram.ShowDocumentationTips;
				return true;
			case Commands.ViewInputForm:
				ArrayList selected = m_view.DiagramView.GetElements();
				if (selected.Count == 0)
					return AddLifeline();
				return selected.Count == 1 && EditElement(m_view.GetMatchingElementUI((DiagramElement)selected[0]));
			case Commands.SequenceDiagramNextFreeNote:
			case Commands.SequenceDiagramPreviousFreeNote:
				return SelectFreeNote(command == Commands.SequenceDiagramNextFreeNote);
			case Commands.SequenceDiagramFreeNoteSetAnchor:
				return SetFreeNoteAnchor();
			case Commands.DiagramChangeElementType:
				ArrayList chosen = m_view.DiagramView.GetElements();
				return chosen.Count == 1 && ChangeElementType(m_view.GetMatchingElementUI((DiagramElement)chosen[0]));
			case Commands.DiagramBringToFront:
			case Commands.DiagramSendToBack:
				if (m_node == null)
					return false;
				SequenceBody body = m_node.Diagram.Body;
				ArrayList before = new ArrayList(body.SubElements);
				foreach (DiagramElement element in m_view.DiagramView.GetElements())
				{
					if (command == Commands.DiagramBringToFront)
						body.BringToFront(element);
					else
						body.SendToBack(element);
				}
				ArrayList after = new ArrayList(body.SubElements);
				m_node.Diagram.AddCommandAction(new Dalriza.Command.DelegateCommandAction(command.ToString(),
					delegate { SetOrder(body, before); return false; }, delegate { SetOrder(body, after); return false; }), true);
				return true;
		}
		Keys key = GetInsertionPointKey(command);
		if (key != Keys.None)
			return m_view.MoveInsertionPoint(key);
		ElementBase newElement = CreateElement(command);
		if (newElement == null || m_node == null)
			return false;
		InsertAtSelection(newElement);
		return true;
	}

	/// <summary>
	/// Selects the free note after (or before) the last selected element's view, the first (last) one when
	/// nothing is selected, and scrolls it into sight; the selection stays when there is none.
	/// </summary>
	private bool SelectFreeNote(bool next)
	{
		if (m_view.BodyUI == null)
			return false;
		ArrayList selected = m_view.DiagramView.GetElements();
		DiagramElementUI from = selected.Count == 0 ? null : m_view.GetMatchingElementUI((DiagramElement)selected[selected.Count - 1]);
		DiagramElementUI note = next ? m_view.BodyUI.FindElementUI(from, typeof(FreeNoteView), true)
			: m_view.BodyUI.FindElementUIBackward(from, typeof(FreeNoteView), true);
		if (note != null)
			SelectFindObject(m_node, note.Element);
		return true;
	}

	/// <summary>
	/// Anchors the selected free note to the other selected element, undoably: the note then stands beside it
	/// (FixedRelative). False unless a free note and one other element are selected.
	/// </summary>
	private bool SetFreeNoteAnchor()
	{
		ArrayList selected = m_view.DiagramView.GetElements();
		if (m_node == null || selected.Count != 2)
			return false;
		int index = selected[0] is FreeNote ? 0 : 1;
		FreeNote note = selected[index] as FreeNote;
		DiagramElement anchor = (DiagramElement)selected[1 - index];
		if (note == null)
			return false;
		DiagramElement oldAnchor = note.Anchor;
		FreeNoteLayout oldLayout = note.LayoutMode;
		Point oldPlace = new Point(note.PlaceX, note.PlaceY);
		SetAnchor(note, anchor, FreeNoteLayout.FixedRelative, Point.Empty);
		m_node.Diagram.AddCommandAction(new Dalriza.Command.DelegateCommandAction(Commands.SequenceDiagramFreeNoteSetAnchor.ToString(),
			delegate { SetAnchor(note, oldAnchor, oldLayout, oldPlace); return false; },
			delegate { SetAnchor(note, anchor, FreeNoteLayout.FixedRelative, Point.Empty); return false; }), true);
		return true;
	}

	private void SetAnchor(FreeNote note, DiagramElement anchor, FreeNoteLayout layout, Point place)
	{
		note.Anchor = anchor;
		note.Place(layout, place);
		m_node.Diagram.GenerateUpdateEvent();
	}

	/// <summary>
	/// The key an insertion point command of the Edit menu stands for (with Shift for an Extend one), or None.
	/// </summary>
	private static Keys GetInsertionPointKey(Commands command)
	{
		switch (command)
		{
			case Commands.EditIPMoveLeft: return Keys.Left;
			case Commands.EditIPMoveRight: return Keys.Right;
			case Commands.EditIPMoveUp: return Keys.Up;
			case Commands.EditIPMoveDown: return Keys.Down;
			case Commands.EditIPMovePageUp: return Keys.PageUp;
			case Commands.EditIPMovePageDown: return Keys.PageDown;
			case Commands.EditIPMoveHome: return Keys.Home;
			case Commands.EditIPMoveEnd: return Keys.End;
			case Commands.EditIPMoveLeftExtend: return Keys.Left | Keys.Shift;
			case Commands.EditIPMoveRightExtend: return Keys.Right | Keys.Shift;
			case Commands.EditIPMoveUpExtend: return Keys.Up | Keys.Shift;
			case Commands.EditIPMoveDownExtend: return Keys.Down | Keys.Shift;
			case Commands.EditIPMovePageUpExtend: return Keys.PageUp | Keys.Shift;
			case Commands.EditIPMovePageDownExtend: return Keys.PageDown | Keys.Shift;
			case Commands.EditIPMoveHomeExtend: return Keys.Home | Keys.Shift;
			case Commands.EditIPMoveEndExtend: return Keys.End | Keys.Shift;
		}
		return Keys.None;
	}

	/// <summary>
	/// A new element of the kind a SequenceDiagramAdd command names, or null for other commands.
	/// </summary>
	private static ElementBase CreateElement(Commands command)
	{
		switch (command)
		{
			case Commands.SequenceDiagramAddMessage: return new MessageDefinition();
			case Commands.SequenceDiagramAddCallMessage: return new CallMessage();
			case Commands.SequenceDiagramAddAsynchronousMessage:
				CallMessage message = new CallMessage();
				message.IsAsynchronous = true;
				return message;
			case Commands.SequenceDiagramAddReturnMessage: return new ReturnMessage();
			case Commands.SequenceDiagramAddCreateMessage: return new CreationMessage();
			case Commands.SequenceDiagramAddDestroyMessage: return new DestructionMessage();
			case Commands.SequenceDiagramAddDestroyElement: return new EndMessage();
			case Commands.SequenceDiagramAddAction: return new ActionElement();
			case Commands.SequenceDiagramAddState: return new Attribute2();
			case Commands.SequenceDiagramAddSteadyState: return new BarElement();
			case Commands.SequenceDiagramAddFlowNote: return new NoteElement2();
			case Commands.SequenceDiagramFreeNoteInsert: return new FreeNote();
			case Commands.SequenceDiagramAddSubDiagram: return new ReferenceMarkerModel();
			case Commands.SequenceDiagramAddBlock: return new BlockStart();
			case Commands.SequenceDiagramAddElseBlock: return new TextCaption();
			case Commands.SequenceDiagramAddBlockEnd: return new BlockEnd();
			case Commands.SequenceDiagramAddScenarioStart: return new DocumentedElement();
			case Commands.SequenceDiagramAddTimerStart: return new TimerSet();
			case Commands.SequenceDiagramAddTimerStop: return new TimerReset();
			case Commands.SequenceDiagramAddTimerExpiration: return new TimerSignal();
		}
		return null;
	}

	/// <summary>
	/// Puts a new element into the body at the insertion point (which then follows it) or after the selection
	/// (at the end when no body element is selected), undoably, on the selected lifeline (or the selected
	/// element's) and the one right of it, and selects its view.
	/// </summary>
	private void InsertAtSelection(ElementBase element)
	{
		EditContext diagram = m_node.Diagram;
		ArrayList lifelines = diagram.Header.SubElements;
		ElementData source = null;
		foreach (DiagramElement selected in m_view.DiagramView.GetElements())
		{
			if (selected is ElementData)
				source = (ElementData)selected;
			else if (selected is ElementBase && ((ElementBase)selected).Source != null)
				source = ((ElementBase)selected).Source;
		}
		if (source == null && lifelines.Count > 0)
			source = (ElementData)lifelines[0];
		if (source != null)
		{
			int index = lifelines.IndexOf(source);
			element.Source = source;
			element.Destination = (ElementData)lifelines[index + 1 < lifelines.Count ? index + 1 : Math.Max(0, index - 1)];
		}
		int location = SelectionEnd();
		diagram.InsertElement(element, location, true);
		if (element is BlockEnd || element is IBlockTerminator)
			diagram.Body.JoinInnermostBlock(element);
		m_view.DiagramView.Select(m_view.GetMatchingElementUI(element));
		if (m_view.InsertionPosition != null)
		{
			DropTarget after = new DropTarget(location + element.TotalInsertionPositions, InsertionPositionArea.Body);
			m_view.SetCurrentInsertionPosition(after);
			m_view.SetPivotInsertionPosition(after);
		}
	}

	/// <summary>
	/// The insertion point, else the insertion position right after the last selected body element, or -1 (the end).
	/// </summary>
	private int SelectionEnd()
	{
		if (m_view.InsertionPosition != null)
			return ((DropTarget)m_view.GetCurrentInsertionPosition()).Location;
		SequenceBody body = m_node.Diagram.Body;
		int location = -1;
		foreach (DiagramElement selected in m_view.DiagramView.GetElements())
		{
			if (body.Contains(selected))
				location = Math.Max(location, body.GetElementLocation(selected) + selected.TotalInsertionPositions);
		}
		return location;
	}

	private ArrayList m_clipboard = new ArrayList();
	private bool m_clipboardCut;

	/// <summary>
	/// Keeps the selected body elements for a paste; a cut marks them (the view hatches them) and
	/// the paste moves them.
	/// </summary>
	private bool CopySelection(bool cut)
	{
		if (m_node == null)
			return false;
		m_clipboard.Clear();
		foreach (DiagramElement element in m_view.DiagramView.GetElements())
		{
			if (m_node.Diagram.Body.Contains(element))
				m_clipboard.Add(element);
		}
		m_clipboardCut = cut;
		m_view.CutElements.Clear();
		if (cut)
			m_view.CutElements.AddRange(m_clipboard);
		m_view.Invalidate();
		return m_clipboard.Count > 0;
	}

	/// <summary>
	/// Pastes the kept elements after the selection: copies of copied elements, the cut elements
	/// themselves (moved there; later pastes copy them).
	/// </summary>
	private bool PasteClipboard()
	{
		if (m_node == null || m_clipboard.Count == 0)
			return false;
		SequenceBody body = m_node.Diagram.Body;
		int location = SelectionEnd();
		if (location < 0)
			location = body.GetInsertionPositions();
		if (m_clipboardCut)
			m_view.MoveFlowElements(location, m_clipboard);
		else
			body.PasteElements(location, body, m_clipboard, true, true);
		m_clipboardCut = false;
		m_view.CutElements.Clear();
		m_view.Invalidate();
		return true;
	}

	/// <summary>
	/// Deletes the selected elements as one undoable action: body elements from the body,
	/// lifelines from the header with the body elements that run to them.
	/// </summary>
	private bool DeleteSelection()
	{
		if (m_node == null)
			return false;
		EditContext diagram = m_node.Diagram;
		SequenceBody body = diagram.Body;
		ArrayList elements = m_view.DiagramView.GetElements();
		if (elements.Count == 0)
			return false;
		CompositeAction action = new CompositeAction(StringDecoder.DecodeString("\u001E?6?.?"));
		ArrayList commands = new ArrayList();
		foreach (DiagramElement element in elements)
		{
			ElementData lifeline = element as ElementData;
			if (lifeline != null)
			{
				body.RemoveRelatedElements(lifeline, commands);
				int index = diagram.Header.SubElements.IndexOf(lifeline);
				if (index >= 0)
				{
					diagram.Header.RemoveElement(lifeline);
					commands.Add(new LifelineDeleteCommand(m_node, lifeline, index, StringDecoder.DecodeString("\u001E?6?.?")));
				}
				continue;
			}
			if (!body.Contains(element))
				continue;
			int location = body.GetElementLocation(element);
			bool deleted = false;
			object state = body.DeleteElement(element, ref deleted, true);
			if (deleted)
				commands.Add(new DeleteCommand(m_node, element, location, state, 10, StringDecoder.DecodeString("\u001E?6?.?")));
		}
		foreach (ActionBase command in commands)
			action.AddAction(command);
		if (commands.Count > 0)
			diagram.AddCommandAction(action, true);
		m_view.DiagramView.Clear();
		return true;
	}

	/// <summary>
	/// The items of a list, one a line.
	/// </summary>
	public static string GetTextFromArrayList(ArrayList items)
	{
		StringBuilder text = new StringBuilder();
		if (items != null)
		{
			foreach (object item in items)
			{
				if (text.Length > 0)
					text.Append(Environment.NewLine);
				text.Append(item);
			}
		}
		return text.ToString();
	}

	/// <summary>
	/// The text kept in a map under a key, or an empty text.
	/// </summary>
	public static string GetTextFromStringMapCollection(IDictionary map, object key)
	{
		if (map == null || key == null)
			return string.Empty;
		string text = map[key] as string;
		return text == null ? string.Empty : text;
	}

	/// <summary>
	/// The lines of a text, without empty ones.
	/// </summary>
	public static ArrayList GetArrayListFromText(string text)
	{
		ArrayList items = new ArrayList();
		if (text != null)
		{
			foreach (string line in text.Split(new char[] {'\r', '\n'}))
			{
				string item = line.Trim();
				if (item.Length > 0 && !items.Contains(item))
					items.Add(item);
			}
		}
		return items;
	}
}
