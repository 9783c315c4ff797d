/*
 * A model node that reports itself as a container and is written out under the type string GROUP.
 */
using System.Collections;

using Dalriza.Common;
using Dalriza.SDB;
using Dalriza.InfragisticsActipro;

[ElementKind(18)]
public class ContainerNode : ModelNode
{

	private System.Collections.ArrayList m_groups = new ArrayList();

	public ContainerNode()
	{
	}

	public override string SerializationTypeString
	{
		get
		{
			return "GROUP";
		}
	}

	public override bool IsContainer
	{
		get
		{
			return true;
		}
	}
}
