using Dalriza.SDB.Sequence;

/// <summary>
/// The environment at the left or right edge of a diagram's header: messages from or to the
/// outside of the diagram run to it.
/// </summary>
public class EnvironmentElement : ElementData
{
	private HeaderEnvironment m_side;

	public EnvironmentElement()
	{
	}

	public EnvironmentElement(HeaderEnvironment side)
	{
		m_side = side;
	}

	public HeaderEnvironment Side
	{
		get {return m_side;}
	}

	public override bool IsInsertionPositionElement
	{
		get {return false;}
	}

	public override void Save(Element2 other)
	{
		base.Save(other);
		EnvironmentElement environment = other as EnvironmentElement;
		if (environment != null)
			environment.m_side = m_side;
	}
}
