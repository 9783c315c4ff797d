using System;
using System.Collections;
using Dalriza.SDB;

/// <summary>
/// What the classifier's editor window (ModelElementForm) reads and writes besides the lists:
/// the message attributes and timers as text, and the events it follows.
/// </summary>
public abstract partial class Classifier
{
	/// <summary>
	/// The classifiers of the model changed (the editor's list of senders follows).
	/// </summary>
	public event EventHandler ModelChanged;

	/// <summary>
	/// The classifier is being deleted (its editor closes).
	/// </summary>
	public event ModelEventHandler ElementDeleting;

	/// <summary>
	/// A classifier stands for lifelines, not for a diagram.
	/// </summary>
	public bool IsDiagram
	{
		get {return false;}
	}

	public ArrayList GetMessageAttributeNames(Guid targetId)
	{
		return new ArrayList(ListOf(m_attributeNames, targetId));
	}

	public void SetMessageAttributesFromText(string text, Guid targetId)
	{
		m_attributeNames[targetId] = ElementView2.GetArrayListFromText(text);
		SetDirty(ModelUpdateEventType.ContentChange);
	}

	public void SetTimersFromText(string text)
	{
		m_timers = ElementView2.GetArrayListFromText(text);
		SetDirty(ModelUpdateEventType.ContentChange);
	}
}
