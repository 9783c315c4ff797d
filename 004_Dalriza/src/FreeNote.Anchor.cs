using System;

/// <summary>
/// The stored id of the element a note is anchored to, looked up again after loading.
/// </summary>
public partial class FreeNote
{
	private Guid m_anchor_id = Guid.Empty;

	/// <summary>
	/// The id of the anchor element (kept when the note is written and read back).
	/// </summary>
	public Guid AnchorId
	{
		get {return m_anchor != null ? m_anchor.ElementId : m_anchor_id;}
		set {m_anchor_id = value;}
	}
}
