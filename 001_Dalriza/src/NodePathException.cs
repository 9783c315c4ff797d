using System;
using System.Xml;
using System.Text;

/// <summary>
/// Exception class when we are dealing with properties of XML Documents...
/// </summary>
public class NodePathException : FlaggableException
{
	/// <summary>
	/// Node being examined when exception is thrown.
	/// </summary>
	private IModelNode node = null;

	/// <summary>
	/// The property name of the XML Node being examined...
	/// </summary>
	private string propertyName = null;

	/// <summary>
	/// Constructs an exception with no node
	/// </summary>
	public NodePathException()
	{
	}

	/// <summary>
	/// Constructs an exception with no node
	/// </summary>
	/// <param name="message"></param>
	public NodePathException(string message) : base(message)
	{
	}

	/// <summary>
	/// Constructs an exception with no node
	/// </summary>
	/// <param name="message"></param>
	/// <param name="inner"></param>
	public NodePathException(string message, System.Exception inner) : base(message,inner)
	{
	}

	/// <summary>
	/// Constructs an exception with a given node
	/// </summary>
	/// <param name="message"></param>
	/// <param name="item"></param>
	/// <param name="sProperty"></param>
	public NodePathException(string message, IModelNode item, string sProperty) : base(message)
	{
		node = item;
		propertyName = sProperty;
	}

	/// <summary>
	/// Returns a string giving the path of the XML node which parsed the property inside the value type...
	/// </summary>
	/// <param name="sPropertyItem"></param>
	/// <returns></returns>
	protected virtual string GetNodePath(IModelNode sPropertyItem)
	{
		// Builds a path using the property nodes...
		StringBuilder buildPath = new StringBuilder();
		XmlNode oNode;

		if (sPropertyItem is XmlNodeWrapper)
			oNode = ((XmlNodeWrapper)sPropertyItem).GetNode();
		else
			//May be a binary node which cannot be worked with at the moment...
			return string.Empty;

		int prev = GetPreviousSiblingCount(oNode);
		while (oNode != null)
		{				
			// If we have previous siblings, put an index in...
			if (prev == 0)
				buildPath.Append(oNode.Name);
			else
				buildPath.Append(string.Format(StringTable.GetString("ؗؔܙٳ[ݽף1ۜ%44"),oNode.Name,prev+1));
			prev = 0;

			oNode = oNode.ParentNode;

			//Insert all the parent node tags
			while (oNode != null)
			{
				// If we have previous siblings, put an index in...
				prev = GetPreviousSiblingCount(oNode);
				if (prev == 0)
					buildPath.Insert(0, oNode.Name + StringTable.GetString("ؗؔܙٳ"));
				else
					buildPath.Insert(0, string.Format(StringTable.GetString("ؗؔܙٳ[ݽ1ۜ%44"),oNode.Name,prev+1));
				prev = 0;
				oNode = oNode.ParentNode;
			}
		}
		return buildPath.ToString();
	}

	/// <summary>
	/// Returns the number of same-named previous siblings of the given xml node.
	/// </summary>
	/// <param name="iNode"></param>
	/// <returns></returns>
	protected virtual int GetPreviousSiblingCount(XmlNode iNode)
	{
		string sName = iNode.Name;
		int nCount = 0;
		while (iNode.PreviousSibling != null)
		{
			if (iNode.PreviousSibling.Name == sName)
				nCount++;
			iNode = iNode.PreviousSibling;
		}
		return nCount;
	}

	/// <summary>
	/// Gets a string representation of the exception..
	/// </summary>
	public override string Message
	{
		get
		{
			string sPath = GetNodePath(node);
			return base.Message + StringTable.GetString("ՆؘڜڞђظٹכܵIڜԵ5܃1%֗֌") + propertyName + StringTable.GetString("") + sPath;
		}
	}
}
