/*
 * XmlModelReader.CreateElement raises this when the type registry rejects a node's serialization
 * type; Message appends that type string to the base message.
 */
using System;

public class UnknownTypeException : NodePathException
{
		private string typeName = string.Empty;

		public UnknownTypeException(IModelNode node, string member, string tag) : base(StringTable.GetString(""), node, member)
		{
			typeName = tag;
		}

		public override string Message
		{
			get
			{
				return base.Message + String.Format(StringTable.GetString("P\u000F4145-4z\u000E#*?`!j'"), typeName);
			}
		}

		public string GetInnerException()
		{
			return typeName;
		}

}
