/*
 * A model node that marks itself as a folder, is written out under the type string FOLDER, and
 * shows one small image collapsed and another expanded.
 */
using Dalriza.Common;
using Dalriza.SDB;
using Dalriza.InfragisticsActipro;

[ElementKind(19)]
public class FolderNode : ModelNode
{
	public FolderNode()
	{
		// Starts aog as an empty string rather than null.
		aog =string.Empty;
	}


	public FolderNode(string name)

	{

		aog =name;
	}


	public override string SerializationTypeString
	{
		get
		{
			return "FOLDER";
		}
	}

	public override bool IsFolder
	{
		get
		{
			return true;
		}
	}

	public override int SmallImageIndex
	{
		get
		{
			return 2;
		}
	}


	public override int SmallExpandedImageIndex
	{
		get
		{
			return 1;
		}
	}
}
