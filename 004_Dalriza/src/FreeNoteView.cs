using System;
using System.Drawing;
using Dalriza.SDB;
using Dalriza.SDB.Diagram;
using Dalriza.SDB.Sequence;

/// <summary>
/// The view of a freely placed note: its text in a box at the right of the body.
/// </summary>
public class FreeNoteView : TextElementView
{
	public FreeNoteView()
	{
	}

	/// <summary>
	/// The text's format: in a box with a border and a light fill.
	/// </summary>
	protected override ContentLayout TextLayout
	{
		get
		{
			ContentLayout layout = base.TextLayout;
			layout.BoxStyle = TextBoxStyle.Rectangle;
			if (layout.Border.IsNull)
				layout.Border = new LineStyle(Color.Black, 1f);
			if (layout.Fill.IsEmpty)
				layout.Fill = new DiagramColor(Color.LightYellow);
			return layout;
		}
	}

	protected override Rectangle PlaceText(Rectangle parent, Rectangle text)
	{
		return new Rectangle(parent.Right - text.Width - DefaultMargin, 0, text.Width, text.Height);
	}

	public override void LoadInputForm(ControlPage inputForm, long mask)
	{
		NoteInputForm page = inputForm as NoteInputForm;
		if (page != null)
			page.SetData(Element as FreeNote);
	}

	private Point m_spot;
	private bool m_stacked;

	/// <summary>
	/// A free note stands as its layout mode says: FixedAbsolute at its place in the diagram; FixedRelative that far
	/// from its spot; Automatic at its spot. Its spot is at the body's right beside its anchor's view, or without
	/// one under the Automatic notes without one before it (the first at the body's top).
	/// </summary>
	public override void PerformFixedLayout(Rectangle parent, Point location)
	{
		Rectangle content = ComputeContentRectangle(parent);
		FreeNote note = Element as FreeNote;
		FreeNoteLayout mode = note == null ? FreeNoteLayout.Automatic : note.LayoutMode;
		DiagramElementUI anchor = (note == null || note.Anchor == null || DiagramUI == null) ? null : DiagramUI.GetMatchingElementUI(note.Anchor);
		int top = parent.Top + DefaultMargin;
		DiagramElementUI before = (anchor == null && BodyUI != null) ? BodyUI.FindElementUIBackward(this, typeof(FreeNoteView), true) : null;
		while (before != null && !((FreeNoteView)before).m_stacked)
			before = BodyUI.FindElementUIBackward(before, typeof(FreeNoteView), true);
		if (before != null)
			top = before.DiagramRectangle.Bottom + DefaultMargin;
		m_stacked = anchor == null && mode == FreeNoteLayout.Automatic;
		m_spot = new Point(content.Left, anchor != null ? anchor.DiagramRectangle.Top : top);
		content.Location = m_spot;
		if (mode == FreeNoteLayout.FixedAbsolute)
			content.Location = new Point(note.PlaceX, note.PlaceY);
		else if (mode == FreeNoteLayout.FixedRelative)
			content.Offset(note.PlaceX, note.PlaceY);
		if (anchor != null)
			note.LaidOutAt = content.Location;
		DiagramRectangle = content;
	}

	/// <summary>
	/// Puts the note where it was dropped: a FixedRelative note that far from its spot, any other fixed there
	/// (FixedAbsolute); with copy, a copy of it (inserted after the body's elements) goes there and the note
	/// stays; returns the action that undoes and redoes it.
	/// </summary>
	public ActionBase MoveTo(Point location, bool copy)
	{
		FreeNote note = (FreeNote)Element;
		FreeNoteLayout oldMode = note.LayoutMode;
		Point oldPlace = new Point(note.PlaceX, note.PlaceY);
		FreeNoteLayout mode = oldMode == FreeNoteLayout.FixedRelative ? oldMode : FreeNoteLayout.FixedAbsolute;
		Point place = mode == FreeNoteLayout.FixedRelative ? new Point(location.X - m_spot.X, location.Y - m_spot.Y) : location;
		if (copy)
		{
			EditContext diagram = ((DiagramView2)DiagramUI).SequenceDiagram;
			SequenceElementList copies = new SequenceElementList(diagram);
			copies.AddElement(note.Copy(new ElementMapper(true)));
			((FreeNote)copies.Elements[0]).Place(mode, place);
			ActionBase insert = new InsertCommand(diagram, diagram.GetOwner(), copies, new DropTarget(diagram.Body.GetInsertionPositions(), InsertionPositionArea.Body), 10, "Copy");
			insert.Redo();
			return insert;
		}
		note.Place(mode, place);
		return new Dalriza.Command.DelegateCommandAction("Move", delegate { note.Place(oldMode, oldPlace); return false; },
			delegate { note.Place(mode, place); return false; });
	}

	/// <summary>
	/// At the note's right or bottom edge (at most a third of a small note) the pointer resizes its box
	/// (BoxResizer); elsewhere it moves the note.
	/// </summary>
	public override IDragDropHandler GetDragEffect(DragContext info, Point p, bool copy)
	{
		Rectangle box = DiagramRectangle;
		bool east = p.X >= box.Right - Math.Min(DefaultMargin, box.Width / 3);
		bool south = p.Y >= box.Bottom - Math.Min(DefaultMargin, box.Height / 3);
		FreeNote note = Element as FreeNote;
		if ((!east && !south) || note == null)
			return base.GetDragEffect(info, p, copy);
		BoxConnector edge = !south ? BoxConnector.East : (east ? BoxConnector.SouthEast : BoxConnector.South);
		return new BoxResizer((DiagramView2)info, note, note.AppearanceStyle.TextAppearance, box.Size, edge);
	}
}
