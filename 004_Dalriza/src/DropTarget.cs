using Dalriza.SDB.Sequence;

/// <summary>
/// Where an element goes in: an insertion position in an area of the diagram. Positions compare by their
/// location (the diagram view's insertion point is one).
/// </summary>
public sealed class DropTarget : IComparableMatch
{
	public static readonly DropTarget None = new DropTarget(-1, InsertionPositionArea.Body);

	private int m_location;
	private InsertionPositionArea m_area;

	public DropTarget(int location, InsertionPositionArea area)
	{
		m_location = location;
		m_area = area;
	}

	public int Location
	{
		get {return m_location;}
	}

	public InsertionPositionArea Area
	{
		get {return m_area;}
	}

	public bool IsNone
	{
		get {return m_location < 0;}
	}

	public int CompareTo(object obj)
	{
		return m_location.CompareTo(((DropTarget)obj).m_location);
	}

	public bool Matches(IComparableMatch other)
	{
		return Equals(other);
	}

	public override bool Equals(object obj)
	{
		DropTarget other = obj as DropTarget;
		return other != null && other.m_location == m_location && other.m_area == m_area;
	}

	public override int GetHashCode()
	{
		return m_location ^ ((int)m_area << 24);
	}

	public static bool operator ==(DropTarget a, DropTarget b)
	{
		return ReferenceEquals(a, null) ? ReferenceEquals(b, null) : a.Equals(b);
	}

	public static bool operator !=(DropTarget a, DropTarget b)
	{
		return !(a == b);
	}
}
