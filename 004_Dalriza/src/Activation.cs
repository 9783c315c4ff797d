/*
 * Lifeline activation element that holds one active flag, which starts true. Save and Restore run
 * the base step first, then copy the flag to or from another Activation.
 */
using Dalriza.SDB;

/// <summary>
/// Activation bar on a lifeline.
/// </summary>
[ElementKind(35)]
public class Activation : EndpointElement2
{
	private bool m_is_active;

	public Activation()
	{
		m_is_active = true;
	}

	public override void Save(Element2 serializer)
	{
		base.Save(serializer);

		// A serializer that is not an Activation receives only the base state.
		Activation a = serializer as Activation;
		if (a != null)
		{
			a.IsActive = IsActive;
		}
	}

	public override void Restore(Element2 serializer)
	{
		base.Restore(serializer);

		Activation a = serializer as Activation;
		if (a != null)
		{
			IsActive = a.IsActive;
		}
	}

	// 
	// Serialization key methods
	//
	public override string SerializationTypeString
	{
		get
		{
			return StringDecoder.DecodeString("\t?+/?49?\u001E?).(5#\u001F6?7?4.");
		}
	}
	public override string AppearanceKey
	{
		get
		{
			return StringDecoder.DecodeString("\u001E?).(5#\u001B**?;(;49?");
		}
	}

	public bool IsActive
	{
		get
		{
			return m_is_active;
		}
		set
		{
			// A structural change is signalled only when the value actually changes.
			if (m_is_active != value)
			{
				m_is_active = value;
				SetDirty(ModelUpdateEventType.StructuralChange);
			}
		}
	}
}
