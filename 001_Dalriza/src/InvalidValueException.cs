/*
 * Exception for a node member whose value was rejected. It stores the tag text and the value text.
 * Message appends both to the base message through a format string taken from the string table.
 */
using System;

public class InvalidValueException : NodePathException
{
		private string tagText;
		private string valueText;

		public InvalidValueException(IModelNode node, string member, string tag, string value) : base(StringTable.GetString("\u000F4?\"*?9.?>z\u000E#*?"), node, member)
		{
			tagText = tag;
			valueText = value;
		}

		public override string Message
		{
			get
			{
				return base.Message + String.Format(StringTable.GetString(""), tagText, valueText);
			}
		}

		public string GetInnerException()
		{
			return tagText;
		}

		public string GetValueText()
		{
			return valueText;
		}
}
