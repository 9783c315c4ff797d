/// <summary>
/// A model node that holds other nodes and opens in a window of its own (a group of
/// classifiers, for instance).
/// </summary>
public class ContainerElement : ModelElement
{
	public ContainerElement()
	{
	}

	public ContainerElement(string name)
	{
		aog = name == null ? string.Empty : name;
	}

	public override string SerializationTypeString
	{
		get {return "CONTAINER";}
	}

	public override bool IsContainer
	{
		get {return true;}
	}

	public override bool CanLinkTo
	{
		get {return true;}
	}
}
