/*
 * Free note element that can be tied to an anchor element and placed either relative to it or at
 * an absolute spot. It has its own text, detail level, size lock and colours. Save and Restore
 * copy all of these through the properties, so a restore marks the note dirty wherever a value
 * changes. ResolveDependencies rebuilds the anchor link, and the link follows template copies and
 * element replacements. Deleting the anchor detaches the note and fixes it in place; the snapshot
 * returned then lets RestoreDeleteDependencies bring the link back on undo.
 */
using System;
using Dalriza.SDB;
using Dalriza.SDB.Diagram;
using Dalriza.SDB.Sequence;

/// <summary>
/// Freely placed note, optionally anchored to another element.
/// </summary>
[ElementKind(39)]
public partial class FreeNote : ElementBase
{
	private string m_name;
	private NoteDetailLevel m_detail_level;
	private DiagramElement m_anchor;
	private FreeNoteLayout m_layout;
	private bool m_size_locked;
	private Colour m_line_color;
	private Colour m_fill_color;
	private Colour m_text_color;
	private Colour m_shadow_color;

	public override void InitializeFromTemplate(DiagramElement dm, ElementMapper mgr)
	{
		base.InitializeFromTemplate (dm, mgr);
		FreeNote n = dm as FreeNote;
		// Only a relative note with an anchor has that anchor remapped through the mapper. If the
		// anchor has no copy, the note is pinned at the template's laid-out spot so it does not
		// stay relative to nothing.
		if (n != null && n.LayoutMode == FreeNoteLayout.FixedRelative && n.Anchor != null)
		{
			m_anchor = mgr.GetMatchingElement(n.Anchor);
			if (m_anchor == null)
			{
				Place(FreeNoteLayout.FixedAbsolute, n.LaidOutAt);
			}
		}
	}
	# region Persistable Implementation

	public override void Save(Element2 serializer)
	{
		base.Save (serializer);

		// Serialize ME as well as my subclasses
		FreeNote n = serializer as FreeNote;
		if (n != null)
		{
			n.Text = Text;
			n.DetailLevel = DetailLevel;
			n.Anchor = Anchor;
			n.LayoutMode = LayoutMode;
			n.PlaceX = PlaceX;
			n.PlaceY = PlaceY;
			n.SizeLocked = SizeLocked;
			n.LineColor = LineColor;
			n.FillColor = FillColor;
			n.TextColor = TextColor;
			n.ShadowColor = ShadowColor;
		}
	}
	
	public override void Restore(Element2 serializer)
	{
		base.Restore (serializer);

		// Deserialize ME as well as my subclasses
		FreeNote n = serializer as FreeNote;
		if (n != null)
		{
			this.Text = n.Text;
			DetailLevel = n.DetailLevel;
			Anchor = n.Anchor;
			LayoutMode = n.LayoutMode;
			PlaceX = n.PlaceX;
			PlaceY = n.PlaceY;
			SizeLocked = n.SizeLocked;
			LineColor = n.LineColor;
			FillColor = n.FillColor;
			TextColor = n.TextColor;
			ShadowColor = n.ShadowColor;
		}
	}

	public override string SerializationTypeString
	{
		get {return StringDecoder.DecodeString("\t?+/?49?\u001C(??\u00145.?");}	
	}

	#endregion

	public override void ResolveDependencies()
	{
		// With no owning element the anchor is left as it is; otherwise it is looked up by its
		// stored id in the owner's document.
		if (OwningElement != null)
		{
			m_anchor = ((DiagramElement)OwningElement).OwningDocument.FindElement(m_anchor_id);
		}
	}

	public override object BreakDeleteDependencies(DiagramElement de)
	{
		if (de == m_anchor)
		{
			// The snapshot is taken before the anchor is dropped and carries this note's id, so
			// RestoreDeleteDependencies can recognise it and restore the anchor and layout from
			// it.
			FreeNote saved = (FreeNote)SaveContents();
			saved.SetElementId(ElementId);
			Anchor = null;
			// A relative note is switched to absolute at its current laid-out position, so it
			// stays where it is without its anchor.
			if (m_layout == FreeNoteLayout.FixedRelative)
			{
				Place(FreeNoteLayout.FixedAbsolute, m_laid_out_at);
			}
			return saved;
		}
		// Deleting any other element needs no undo state from this note.
		return null;
	}

	/// <summary>
	/// A note follows its anchor into the element of another kind that replaces it (and back, on undo).
	/// </summary>
	public override void ElementReplaced(DiagramElement oldElement, DiagramElement newElement)
	{
		base.ElementReplaced(oldElement, newElement);
		if (m_anchor == oldElement)
			Anchor = newElement;
	}

	public override void RestoreDeleteDependencies(DiagramElement de, object state)
	{
		Element2 saved = state as Element2;
		if (saved != null)
		{
			// Only a snapshot that carries this note's own id is restored; any other state is
			// ignored.
			if (saved.ElementId.Equals(ElementId))
			{
				Restore(saved);
				SetDirty(ModelUpdateEventType.StructuralChange);
			}
		}
	}

	protected override void ResolveAppearance(AppearanceValues values)
	{
		if (AppearanceResolver != null)
		{
			// The detail-level key is resolved first, then the general note key, then the base. An
			// unlisted level goes straight to the general key, and with no resolver nothing is
			// resolved at all.
			switch (m_detail_level)
			{
				case NoteDetailLevel.Summary:
					AppearanceResolver.ResolveAppearance(StringDecoder.DecodeString("\t/77;(#\u001C(??\u00145.?\u001B**?;(;49?"), values);
					break;
				case NoteDetailLevel.Information:
					AppearanceResolver.ResolveAppearance(StringDecoder.DecodeString("\u00134<5\u001C(??\u00145.?\u001B**?;(;49?"), values);
					break;
				case NoteDetailLevel.Detailed:
					AppearanceResolver.ResolveAppearance(StringDecoder.DecodeString("\u001E?.;36?>\u001C(??\u00145.?\u001B**?;(;49?"), values);
					break;
			}
			AppearanceResolver.ResolveAppearance(StringDecoder.DecodeString("\u001C(??\u00145.?\u001B**?;(;49?"), values);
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

	public DiagramElement Anchor
	{
		get {return m_anchor;}
		set
		{
			// Anchor changes count as structural, while the other settings in this class signal
			// content changes.
			if (value != m_anchor)
			{
				m_anchor = value;
				SetDirty(ModelUpdateEventType.StructuralChange);
			}
		}
	}

	public FreeNoteLayout LayoutMode
	{
		get {return m_layout;}
		set
		{
			if (value != m_layout)
			{
				m_layout = value;
				SetDirty(ModelUpdateEventType.ContentChange);
			}
		}
	}

	public bool SizeLocked
	{
		get {return m_size_locked;}
		set
		{
			if (value != m_size_locked)
			{
				m_size_locked = value;
				SetDirty(ModelUpdateEventType.ContentChange);
			}
		}
	}

	public Colour LineColor
	{
		get {return m_line_color;}
		set
		{
			// Colours are compared with Colour.AreDifferent, and only a difference marks the note
			// dirty.
			if (Colour.AreDifferent(value, m_line_color))
			{
				m_line_color = value;
				SetDirty(ModelUpdateEventType.ContentChange);
			}
		}
	}

	public Colour FillColor
	{
		get {return m_fill_color;}
		set
		{
			if (Colour.AreDifferent(value, m_fill_color))
			{
				m_fill_color = value;
				SetDirty(ModelUpdateEventType.ContentChange);
			}
		}
	}

	public Colour TextColor
	{
		get {return m_text_color;}
		set
		{
			if (Colour.AreDifferent(value, m_text_color))
			{
				m_text_color = value;
				SetDirty(ModelUpdateEventType.ContentChange);
			}
		}
	}

	public Colour ShadowColor
	{
		get {return m_shadow_color;}
		set
		{
			if (Colour.AreDifferent(value, m_shadow_color))
			{
				m_shadow_color = value;
				SetDirty(ModelUpdateEventType.ContentChange);
			}
		}
	}

	public override ElementLayout Layout
	{
		get {return ElementLayout.Free;}
	}

	public override string Label 
	{
		// The label is the name followed by the base label.
		get {return string.Concat(m_name, base.Label);}
	}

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

	// Appearance Behavior
	public override string AppearanceKey
	{
		get
		{
			return null;
		}
	}

	public override string ElementName
	{
		get {return m_name;}
	}
}
