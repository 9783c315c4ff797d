using System;
using System.Collections;

/// <summary>
/// A classifier's model file entry holds its lists, one name a line: the message names and
/// message attributes per target classifier (as MessageGroups), the states, actions, block texts
/// and timers.
/// </summary>
public abstract partial class Classifier
{
	protected override void WriteContent(IModelWriter writer)
	{
		writer.Write("Messages", "Group", GetGroups(m_messageNames));
		writer.Write("MessageAttributes", "Group", GetGroups(m_attributeNames));
		writer.Write("States", ElementView2.GetTextFromArrayList(m_states));
		writer.Write("Actions", ElementView2.GetTextFromArrayList(m_actions));
		writer.Write("BlockTexts", ElementView2.GetTextFromArrayList(m_blockTexts));
		writer.Write("Timers", ElementView2.GetTextFromArrayList(m_timers));
	}

	protected override void ReadContent(IXmlReader reader, IModelNode node)
	{
		SetGroups(m_messageNames, reader, reader.GetElement(node, "Messages"));
		SetGroups(m_attributeNames, reader, reader.GetElement(node, "MessageAttributes"));
		m_states = ElementView2.GetArrayListFromText(reader.String("States", node));
		m_actions = ElementView2.GetArrayListFromText(reader.String("Actions", node));
		m_blockTexts = ElementView2.GetArrayListFromText(reader.String("BlockTexts", node));
		m_timers = ElementView2.GetArrayListFromText(reader.String("Timers", node));
	}

	private static ArrayList GetGroups(Hashtable table)
	{
		ArrayList groups = new ArrayList();
		foreach (DictionaryEntry entry in table)
		{
			ClassDefinition.MessageGroup group = new ClassDefinition.MessageGroup();
			group.Target = (Guid)entry.Key;
			group.Names = ElementView2.GetTextFromArrayList((ArrayList)entry.Value);
			groups.Add(group);
		}
		return groups;
	}

	private static void SetGroups(Hashtable table, IXmlReader reader, IModelNode groups)
	{
		table.Clear();
		for (IModelNode child = reader.GetFirstChild(groups); child != null; child = reader.GetNextChild(groups, child))
		{
			ClassDefinition.MessageGroup group = (ClassDefinition.MessageGroup)reader.ExtractElement(child);
			table[group.Target] = ElementView2.GetArrayListFromText(group.Names);
		}
	}
}
