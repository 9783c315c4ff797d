using System.Collections;

/// <summary>
/// The child nodes of a model node, in order.
/// </summary>
public class ModelNodeCollection : ArrayList
{
	public new ModelNode this[int index]
	{
		get {return (ModelNode)base[index];}
		set {base[index] = value;}
	}
}
