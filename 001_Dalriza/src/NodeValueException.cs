/*
 * Reports a node value that failed to convert. XmlModelReader passes in the parse exception and
 * the raw text. Message joins the base message, that exception's message (or a string-table
 * fallback when it is null) and the text. The shorter constructor uses node.Name as the member.
 */
using System;

public class NodeValueException : NodePathException
{
		private Exception innerException;
		private string valueText;

		public NodeValueException(IModelNode node, Exception e, string tag) : base(StringTable.GetString(""), node, node.Name)
		{
			innerException = e;
			valueText = tag;
		}

		public NodeValueException(IModelNode node, string member, Exception e, string tag) : base(StringTable.GetString(""), node, member)
		{
			innerException = e;
			valueText = tag;
		}

		public override string Message
		{
			get
			{
				return base.Message + StringTable.GetString("") + (innerException != null ? innerException.Message : StringTable.GetString("")) + StringTable.GetString("P\t.(34=`z") + valueText;
			}
		}

		public Exception GetInnerException()
		{
			return innerException;
		}
}
