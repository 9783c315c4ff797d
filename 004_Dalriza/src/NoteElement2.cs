/*
 * Body note element with a name and a detail level. Save and Restore copy the text and the detail
 * level after the base state. Appearance is resolved in layers chosen by the detail level, and
 * Alignment is read from and written to the text appearance.
 */
using Dalriza.SDB;
using Dalriza.SDB.Diagram;

/// <summary>
/// Note attached to the diagram body.
/// </summary>
[ElementKind(38)]
public class NoteElement2 : ElementBase
{
	private string m_name = string.Empty;
	private NoteDetailLevel m_detail_level = NoteDetailLevel.Summary;

	public NoteElement2()
	{
	}

	public NoteElement2(string name)
	{
		m_name = name;
	}

	public override void Save(Element2 serializer)
	{
		base.Save (serializer);

		NoteElement2 n = serializer as NoteElement2;
		if (n != null)
		{
			n.Text = Text;
			n.DetailLevel = DetailLevel;
		}
	}

	public override void Restore(Element2 serializer)
	{
		base.Restore (serializer);

		NoteElement2 n = serializer as NoteElement2;
		if (n != null)
		{
			Text = n.Text;
			DetailLevel = n.DetailLevel;
		}
	}

	public override string SerializationTypeString
	{
		get {return StringDecoder.DecodeString("\t?+/?49?\u001C65-\u00145.?");}
	}

	protected override void ResolveAppearance(AppearanceValues values)
	{
		if (AppearanceResolver != null)
		{
			// The key for the current detail level is resolved before the general note key and the
			// base appearance; with no resolver nothing is resolved.
			switch (m_detail_level)
			{
				case NoteDetailLevel.Summary:
					AppearanceResolver.ResolveAppearance(StringDecoder.DecodeString("\t/77;(#\u001C65-\u00145.?\u001B**?;(;49?"), values);
					break;
				case NoteDetailLevel.Information:
					AppearanceResolver.ResolveAppearance(StringDecoder.DecodeString("\u00134<5\u001C65-\u00145.?\u001B**?;(;49?"), values);
					break;
				case NoteDetailLevel.Detailed:
					AppearanceResolver.ResolveAppearance(StringDecoder.DecodeString("\u001E?.;36?>\u001C65-\u00145.?\u001B**?;(;49?"), values);
					break;
			}
			AppearanceResolver.ResolveAppearance(StringDecoder.DecodeString("\u001C65-\u00145.?\u001B**?;(;49?"), values);
			base.ResolveAppearance(values);
		}
	}

	public NoteDetailLevel DetailLevel
	{
		get {return m_detail_level;}
		set
		{
			if (value != m_detail_level)
			{
				m_detail_level = value;
				SetDirty(ModelUpdateEventType.ContentChange);
			}
		}
	}

	public HAlign Alignment
	{
		get
		{
			// Without an appearance the getter reports Default.
			if (HasAppearance)
				return AppearanceStyle.TextAppearance.HorizontalAlignment;
			return HAlign.Default;
		}
		set
		{
			// Setting Default resets the stored alignment only when there is an appearance; any
			// other value is written to the text appearance.
			if (value == HAlign.Default)
			{
				if (HasAppearance)
				{
					AppearanceStyle.TextAppearance.ResetHorizontalAlignment();
					return;
				}
			}
			else
			{
				AppearanceStyle.TextAppearance.HorizontalAlignment = value;
			}
		}
	}

	public override string Label 
	{
		// With the default empty name the label equals the base label.
		get {return string.Concat(m_name, base.Label);}
	}

	//
	//	Appearance
	//
	#region Appearance
	public ElementBase.Appearance2 AppearanceStyle
	{
		get
		{
			return (ElementBase.Appearance2) Appearance;
		}
		set
		{
			Appearance=value;
		}
	}
	#endregion

	public override string AppearanceKey
	{
		get {return null;}
	}

	public override string ElementName
	{
		get {return m_name;}
	}
}
