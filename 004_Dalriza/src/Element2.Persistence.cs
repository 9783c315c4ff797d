using System;
using System.Collections;
using System.ComponentModel;
using System.Reflection;

/// <summary>
/// A diagram element in a model file: its id, then the values of its public read/write properties
/// (texts, numbers, flags, enumerations, colours) under their names, and the elements it refers
/// to (a message's lifelines, a note's anchor...) by id, set again once the whole diagram is read;
/// a lifeline's classifier by its id, set once the whole model is read.
/// </summary>
public abstract partial class Element2 : IModelElement
{
	[ThreadStatic]
	private static ArrayList s_references;
	[ThreadStatic]
	private static ArrayList s_classifierReferences;

	public virtual void Write(IModelWriter writer, bool containing)
	{
		writer.StartModelElement(this, containing);
		writer.Write("Id", m_elementId.ToString());
		foreach (PropertyInfo property in GetStoredProperties(GetType()))
		{
			object value = property.GetValue(this, null);
			if (typeof(Element2).IsAssignableFrom(property.PropertyType))
			{
				if (value != null)
					writer.Write(property.Name, ((Element2)value).ElementId.ToString());
			}
			else if (property.PropertyType == typeof(IClassifier))
			{
				if (value != null)
					writer.Write(property.Name, ((IClassifier)value).ClassifierId.ToString());
			}
			else if (value != null)
			{
				writer.Write(property.Name, TypeDescriptor.GetConverter(property.PropertyType).ConvertToInvariantString(value));
			}
		}
		writer.EndModelElement(containing);
	}

	public virtual void Read(IXmlReader reader, IModelNode node)
	{
		SetElementId(new Guid(reader.String("Id", node)));
		for (IModelNode child = reader.GetFirstChild(node); child != null; child = reader.GetNextChild(node, child))
		{
			PropertyInfo property = GetType().GetProperty(child.Name, BindingFlags.Public | BindingFlags.Instance);
			if (property == null || !IsStored(property))
				continue;
			string text = reader.String(child.Name, node);
			if (text == null)
				text = string.Empty;
			if (typeof(Element2).IsAssignableFrom(property.PropertyType))
			{
				if (s_references == null)
					s_references = new ArrayList();
				s_references.Add(new object[] {this, property, new Guid(text)});
			}
			else if (property.PropertyType == typeof(IClassifier))
			{
				if (s_classifierReferences == null)
					s_classifierReferences = new ArrayList();
				s_classifierReferences.Add(new object[] {this, property, new Guid(text)});
			}
			else
			{
				property.SetValue(this, TypeDescriptor.GetConverter(property.PropertyType).ConvertFromInvariantString(text), null);
			}
		}
	}

	/// <summary>
	/// Sets the references read since the last call to the elements of the diagram they name.
	/// </summary>
	public static void ResolveReferences(EditContext diagram)
	{
		if (s_references == null)
			return;
		foreach (object[] reference in s_references)
			((PropertyInfo)reference[1]).SetValue(reference[0], diagram.FindElement((Guid)reference[2]), null);
		s_references = null;
	}

	/// <summary>
	/// Sets the classifiers read since the last call to the model's classifiers they name.
	/// </summary>
	public static void ResolveClassifiers(ModelNode model)
	{
		if (s_classifierReferences == null)
			return;
		foreach (object[] reference in s_classifierReferences)
			((PropertyInfo)reference[1]).SetValue(reference[0], model.FindNode((Guid)reference[2]) as IClassifier, null);
		s_classifierReferences = null;
	}

	/// <summary>
	/// The public read/write properties of a type that a model file holds.
	/// </summary>
	internal static ArrayList GetStoredProperties(Type type)
	{
		ArrayList properties = new ArrayList();
		foreach (PropertyInfo property in type.GetProperties(BindingFlags.Public | BindingFlags.Instance))
		{
			if (IsStored(property))
				properties.Add(property);
		}
		return properties;
	}

	internal static bool IsStored(PropertyInfo property)
	{
		if (!property.CanRead || !property.CanWrite || property.GetSetMethod() == null || property.GetIndexParameters().Length > 0)
			return false;
		if (property.Name == "Parent")
			return false;
		Type type = property.PropertyType;
		if (typeof(Element2).IsAssignableFrom(type) || type == typeof(IClassifier))
			return true;
		return type == typeof(string) || type.IsPrimitive || type.IsEnum || type == typeof(System.Drawing.Color) || type == typeof(Guid);
	}
}
