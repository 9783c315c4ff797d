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

	/// <summary>
	/// A free note stands beside its anchor's view (at the body's top right without one).
	/// </summary>
	public override void PerformFixedLayout(Rectangle parent, Point location)
	{
		Rectangle content = ComputeContentRectangle(parent);
		FreeNote note = Element as FreeNote;
		int top = parent.Top + DefaultMargin;
		if (note != null && note.Anchor != null && DiagramUI != null)
		{
			DiagramElementUI anchor = DiagramUI.GetMatchingElementUI(note.Anchor);
			if (anchor != null)
				top = anchor.DiagramRectangle.Top;
		}
		content.Offset(0, top);
		DiagramRectangle = content;
	}

	/// <summary>
	/// At the note's right or bottom edge the pointer resizes its box (BoxResizer); elsewhere it moves the note.
	/// </summary>
	public override IDragDropHandler GetDragEffect(DragContext info, Point p, bool copy)
	{
		Rectangle box = DiagramRectangle;
		bool east = p.X >= box.Right - DefaultMargin;
		bool south = p.Y >= box.Bottom - DefaultMargin;
		FreeNote note = Element as FreeNote;
		if ((!east && !south) || note == null)
			return base.GetDragEffect(info, p, copy);
		BoxConnector edge = !south ? BoxConnector.East : (east ? BoxConnector.SouthEast : BoxConnector.South);
		return new BoxResizer((DiagramView2)info, note, note.AppearanceStyle.TextAppearance, box.Size, edge);
	}
}
