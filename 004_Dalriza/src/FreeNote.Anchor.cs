using System;
using System.Drawing;
using Dalriza.SDB;
using Dalriza.SDB.Sequence;

/// <summary>
/// The stored id of the element a note is anchored to, looked up again after loading, and where a note
/// placed by hand stands.
/// </summary>
public partial class FreeNote
{
	private Guid m_anchor_id = Guid.Empty;
	private int m_place_x;
	private int m_place_y;
	private Point m_laid_out_at;

	/// <summary>
	/// The id of the anchor element (kept when the note is written and read back).
	/// </summary>
	public Guid AnchorId
	{
		get {return m_anchor != null ? m_anchor.ElementId : m_anchor_id;}
		set {m_anchor_id = value;}
	}

	/// <summary>
	/// Where the note stands by hand: its left and top in the diagram (FixedAbsolute), or how far it stands
	/// from its place beside its anchor (FixedRelative).
	/// </summary>
	public int PlaceX
	{
		get {return m_place_x;}
		set
		{
			if (value != m_place_x)
			{
				m_place_x = value;
				SetDirty(ModelUpdateEventType.ContentChange);
			}
		}
	}

	public int PlaceY
	{
		get {return m_place_y;}
		set
		{
			if (value != m_place_y)
			{
				m_place_y = value;
				SetDirty(ModelUpdateEventType.ContentChange);
			}
		}
	}

	/// <summary>
	/// Lays the note out as the mode says, at the place (see PlaceX and PlaceY).
	/// </summary>
	public void Place(FreeNoteLayout mode, Point place)
	{
		LayoutMode = mode;
		PlaceX = place.X;
		PlaceY = place.Y;
	}

	/// <summary>
	/// Where the note's view last laid it out beside its anchor (its left and top in the diagram): where it
	/// stays when it loses its anchor and becomes FixedAbsolute.
	/// </summary>
	public Point LaidOutAt
	{
		get {return m_laid_out_at;}
		set {m_laid_out_at = value;}
	}
}
