using System;
using System.ComponentModel;
using System.Reflection;

/// <summary>
/// A model node writes itself to a model file and reads itself back (001's XmlModelWriter and
/// XmlModelReader): its id, its name, the values of its other public read/write properties (as a
/// diagram element's, see Element2), what the node holds, then its child nodes in order, each
/// under the type key it is registered with (SerializationTypeString, see TypeRegistry).
/// </summary>
public abstract partial class ModelNode : IModelElement
{
	public virtual void Write(IModelWriter writer, bool containing)
	{
		writer.StartModelElement(this, containing);
		writer.Write("Id", m_id.ToString());
		writer.Write("Name", aog);
		foreach (PropertyInfo property in Element2.GetStoredProperties(GetType()))
		{
			object value = property.GetValue(this, null);
			if (property.Name != "Name" && value != null && !typeof(Element2).IsAssignableFrom(property.PropertyType))
				writer.Write(property.Name, TypeDescriptor.GetConverter(property.PropertyType).ConvertToInvariantString(value));
		}
		WriteContent(writer);
		writer.Write("Nodes", "Node", m_children);
		writer.EndModelElement(containing);
	}

	public virtual void Read(IXmlReader reader, IModelNode node)
	{
		SetId(new Guid(reader.String("Id", node)));
		string name = reader.String("Name", node);
		aog = name == null ? string.Empty : name;
		for (IModelNode child = reader.GetFirstChild(node); child != null; child = reader.GetNextChild(node, child))
		{
			PropertyInfo property = GetType().GetProperty(child.Name, BindingFlags.Public | BindingFlags.Instance);
			if (property != null && property.Name != "Name" && Element2.IsStored(property) && !typeof(Element2).IsAssignableFrom(property.PropertyType))
			{
				string text = reader.String(child.Name, node);
				property.SetValue(this, TypeDescriptor.GetConverter(property.PropertyType).ConvertFromInvariantString(text == null ? string.Empty : text), null);
			}
		}
		while (m_children.Count > 0)
			RemoveChildNode(m_children[0]);
		ReadContent(reader, node);

		IModelNode nodes = reader.GetElement(node, "Nodes");
		for (IModelNode child = reader.GetFirstChild(nodes); child != null; child = reader.GetNextChild(nodes, child))
			AddChildNode((ModelNode)reader.ExtractElement(child));
	}

	/// <summary>
	/// Writes what the node holds besides its children (a diagram node: its diagram).
	/// </summary>
	protected virtual void WriteContent(IModelWriter writer)
	{
	}

	protected virtual void ReadContent(IXmlReader reader, IModelNode node)
	{
	}
}
