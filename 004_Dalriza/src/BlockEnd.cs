/// <summary>
/// The body element that closes the block its BlockSource opened.
/// </summary>
public class BlockEnd : ElementBase, IBlockSourceProvider
{
	private BlockStart m_start;

	public BlockEnd()
	{
	}

	public BlockEnd(BlockStart start)
	{
		m_start = start;
	}

	public BlockStart Start
	{
		get {return m_start;}
		set {m_start = value;}
	}

	public object BlockSource
	{
		get {return m_start == null ? null : m_start.BlockSource;}
	}

	public override void Save(Element2 other)
	{
		base.Save(other);
		BlockEnd end = other as BlockEnd;
		if (end != null)
			end.m_start = m_start;
	}

	public override void Restore(Element2 other)
	{
		base.Restore(other);
		BlockEnd end = other as BlockEnd;
		if (end != null)
			m_start = end.m_start;
	}

	public override void InitializeFromTemplate(DiagramElement template, ElementMapper context)
	{
		base.InitializeFromTemplate(template, context);
		BlockEnd end = template as BlockEnd;
		if (end != null && end.m_start != null)
			m_start = context.GetMatchingElement(end.m_start) as BlockStart;
	}
}
