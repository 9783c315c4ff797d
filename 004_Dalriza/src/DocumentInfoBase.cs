using System;
using System.Drawing;
using Dalriza.SDB;

/// <summary>
/// What every diagram holds for its views and printers: its owner node, page size, default
/// font, styles (the appearance resolver), and its change state.
/// </summary>
public abstract class DocumentInfoBase
{
	private ModelNode m_owner;
	private Size m_size = Size.Empty;
	private string m_defaultFontName = StringDecoder.DecodeString("\u001B(3;6");
	private float m_defaultFontSize = 8.25f;
	private bool m_modified;
	private IAppearanceResolver m_appearanceResolver;
	private int m_updateSuspended;

	public event EventHandler Updated;

	protected DocumentInfoBase(ModelNode owner)
	{
		m_owner = owner;
	}

	public ModelNode GetOwner()
	{
		return m_owner;
	}

	public void SetOwner(ModelNode owner)
	{
		m_owner = owner;
	}

	public string GetName()
	{
		return m_owner == null ? string.Empty : m_owner.Name;
	}

	public Guid GetId()
	{
		return m_owner == null ? Guid.Empty : m_owner.Id;
	}

	/// <summary>
	/// The size the diagram asks of a printed page, in hundredths of an inch: the printers narrow
	/// the page setup's margins toward it (FitMarginsToPage). None (empty) keeps the margins.
	/// </summary>
	public Size Size
	{
		get {return m_size;}
		set {m_size = value;}
	}

	public string DefaultFontName
	{
		get {return m_defaultFontName;}
		set {m_defaultFontName = value;}
	}

	public float DefaultFontSize
	{
		get {return m_defaultFontSize;}
		set {m_defaultFontSize = value;}
	}

	public IAppearanceResolver AppearanceResolver
	{
		get {return m_appearanceResolver;}
		set {m_appearanceResolver = value;}
	}

	public bool IsModified
	{
		get {return m_modified;}
		set {m_modified = value;}
	}

	/// <summary>
	/// Marks the diagram changed, tells its owner node and raises Updated for its views.
	/// </summary>
	public virtual void SetDirty(ModelUpdateEventType eventType)
	{
		if (eventType == ModelUpdateEventType.None)
			return;
		m_modified = true;
		if (m_owner != null)
			m_owner.SetDirty(eventType);
		GenerateUpdateEvent(eventType);
	}

	public void GenerateUpdateEvent()
	{
		GenerateUpdateEvent(ModelUpdateEventType.ContentChange);
	}

	public void GenerateUpdateEvent(ModelUpdateEventType eventType)
	{
		if (m_updateSuspended == 0 && Updated != null)
			Updated(this, new ModelUpdateEventArgs(eventType));
	}

	public void SuspendUpdates()
	{
		m_updateSuspended++;
	}

	public void ResumeUpdates()
	{
		if (m_updateSuspended > 0)
			m_updateSuspended--;
	}

	public virtual string GetPageNumberDisplay(int page, int totalPages)
	{
		return string.Format("{0} / {1}", page, totalPages);
	}

	public virtual string GetVersionDisplay(int page, int totalPages)
	{
		return GetName();
	}

	public virtual string GetDateDisplay(int page, int totalPages)
	{
		return DateTime.Now.ToShortDateString();
	}
}
