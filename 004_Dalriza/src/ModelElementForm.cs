using System;
using System.Collections;
using System.Text;
using System.Windows.Forms;
using Infragistics.Win.UltraWinEditors;
using Infragistics.Win.UltraWinTabControl;
using Infragistics.Win.UltraWinToolbars;
using Dalriza.Common;
using Dalriza.Model;
using Dalriza.SDB;



public partial class ModelElementForm : EditorFormBase
{
	/// <summary> Carry the diagram state of the edited classifier into the context </summary>
	public static void RestoreDiagramState( object sender, EditorContext context )
	{
		if ( context.DiagramState )
		{
			context.DiagramState = false;
			Classifier classifier = context.Entity as Classifier;
			if ( classifier != null )
			{
				context.DiagramState = classifier.IsDiagram;
			}
		}
	}

	public override long GetCommandContextId()
	{
		return 3;
	}

	/// <summary>
	/// Take the string array and merge it into a single string seperated by \n
	/// </summary>
	/// <param name="messages">Array of strings</param>
	/// <returns>Merged strings with \n deliminator</returns>
	public static String JoinStrings( String[] messages )
	{
		StringBuilder sb = new StringBuilder();
		foreach ( string msg in messages )
		{
			sb.Append( msg + "\n" );
		}
		return sb.ToString();
	}

	/// <summary>
	/// Given classifier and message list return the associated message list
	/// </summary>
	/// <param name="messageList">Source message list</param>
	/// <param name="fromId">Classifier id</param>
	/// <returns>Associated messages</returns>
	public static String LookupText( Hashtable messageList, Guid fromId )
	{
		String id = (string)messageList[ fromId ];
		if ( id == null )
		{
			id = string.Empty;
		}
		return id;
	}

	protected override void OnClosed( EventArgs e )
	{
		base.OnClosed(e);
		if ( m_message != null && ((Classifier)m_message).Model != null )
		{
			((Classifier)m_message).Model.SetViewForNode( m_message, null );
		}
	}

	protected void PopulateClassifierCombo()
	{
		object tag = m_cboFrom.SelectedDataValue;
		m_disableMessageChange = true;
		try
		{
			m_cboFrom.Items.Clear();
			m_cboFrom.Items.Add( Guid.Empty, "<Use Class>" );
			ArrayList classifiers = ((Classifier)m_message).Model.GetClassifierList();
			foreach( Classifier classifier in classifiers )
			{
				m_cboFrom.Items.Add( classifier.Id, classifier.Name );
			}
		}
		finally
		{
			m_disableMessageChange = false;
		}
		m_cboFrom.SelectMatchingItem( tag, 0 );
		m_fmrMessageDescription.SetMessage( m_message );
	}

	protected override void InitializeFormControls()
	{
		base.InitializeFormControls();
		m_fmrOverviewTab.Form = this;
		m_fmrMessageDescription.Form = this;

		RegisterTab( 0, m_tabDefinition );
		RegisterTab( 1, m_tabDetails );
		RegisterTab( 2, m_tabColors );
		RegisterTab( 3, m_tabProperties );
		RegisterTab( 4, m_tabStates );
		RegisterTab( 5, m_fmrOverviewTab );
		RegisterTab( 6, m_fmrMessageDescription );

		PopulateClassifierCombo();	// initialize list
		RegisterNonModifyControl( m_cboFrom );
		SetActiveTab( 0 );
	}

	/// <summary> Return the layout for the form. </summary>
	/// <returns> The stored layout, or null if there is none </returns>
	protected override FormLayout GetFormLayout()
	{
		Preferences prefs = ErrorReporter.Instance.GetPreferences();
		if ( prefs.Contains( "Message Layout" ) )
		{
			FormLayout layout = (FormLayout)prefs.Get( "Message Layout" );
			return layout;
		}
		return null;
	}

	/// <summary> Preserve current form layout </summary>
	protected override void SaveFormLayout()
	{
		if ( m_form1DockingArea != null )
		{
			Preferences prefs = ErrorReporter.Instance.GetPreferences();
			FormLayout layout = new FormLayout( 0, this, false, Location, Size );
			prefs.Set( "Message Layout", layout, true );
		}
	}

	/// <summary> Fill the form from the edited class definition </summary>
	/// <returns> True if able to load form data </returns>
	protected override bool LoadFormData()
	{
		bool retval = true;
		BeginUpdateFormData( true );
		try
		{
			LoadControls();
			retval = base.LoadFormData();
		}
		finally
		{
			BeginUpdateFormData( false );
		}
		return retval;
	}

	/// <summary> Updates the contents from changes in the form </summary>
	protected override void SaveFormData()
	{
		if ( !IsDirty )
		{
			return;
		}

		BeginSaveFormData( true );
		try
		{
			try
			{
				ApplyControls();
				base.SaveFormData();
			}
			catch ( Exception ex )
			{
				ErrorReporter.Instance.ReportError( ex, false );
			}
		}
		finally
		{
			BeginSaveFormData( false );
		}
		if ( ((Classifier)m_message).Model != null )
		{
			((Classifier)m_message).Model.FireUpdateEvent( null, ModelUpdateEventType.ContentChange, 0 );
		}
	}

	/// <summary>
	/// Take data from the class definition and put it into the controls
	/// </summary>
	protected void LoadControls()
	{
		m_txtName.Text = m_message.Name;
		m_txtNamespace.Text = m_message.Namespace;
		m_chkList.Checked = m_message.IgnoreCase;
		m_chkDiagram.Checked = m_message.StripParameters;
		m_txtDescription.Text = m_message.Description;
		m_chkApplyToAll.Checked = m_message.MessageUpdatesSuspended;
		m_optNonVirtual.Checked = m_message.MessagesGlobal;
		m_optVirtual.Checked = !m_message.MessagesGlobal;
		m_msgFromId = Guid.Empty;
		LoadMessages( m_message );
		m_fmrMessageDescription.UpdateFormControls();
		m_cblReturn.Checked = m_message.StateUpdatesSuspended;
		m_txtReturnText.Text = JoinStrings( m_message.GetStateNames() );
		m_cblOption.Checked = m_message.ActionUpdatesSuspended;
		m_txtOptionText.Text = JoinStrings( m_message.GetActionNames() );
		m_cblModal.Checked = m_message.BlockUpdatesSuspended;
		m_txtModalText.Text = JoinStrings( m_message.GetBlockTexts() );
		m_fmrOverviewTab.UpdateFormControls();
	}

	/// <summary> Handle the from combo-box selected tag </summary>
	/// <param name="sender">The combo box</param>
	/// <param name="e">Ignored</param>
	private void HandleBoxChange( object sender, EventArgs e )
	{
		if ( m_disableMessageChange )
		{
			return;
		}
		m_detailsMessageHash[ m_msgFromId ] = m_txtDetailsMessage.Text;
		if ( m_cboFrom.SelectedDataValue != null )
		{
			Guid itemId = (Guid)m_cboFrom.SelectedDataValue;
			BeginUpdateFormData( true );
			try
			{
				m_txtDetailsMessage.Text = LookupText( m_detailsMessageHash, itemId );
				m_msgFromId = itemId;
			}
			finally
			{
				BeginUpdateFormData( false );
			}
		}
	}

	/// <summary> Enables or disables the classifier selection when the messages apply to all classifiers </summary>
	/// <param name="sender">Ignored</param>
	/// <param name="e">Ignored</param>
	private void HandleApplyToAll( object sender, EventArgs e )
	{
		if ( m_optNonVirtual.Checked )
		{
			m_cboFrom.SelectMatchingItem( Guid.Empty, 0);
			m_msgFromId = Guid.Empty;
			m_cboFrom.Enabled = false;
			m_fmrMessageDescription.SetNoClassifier( true );
		}
		else
		{
			m_cboFrom.Enabled = true;
			m_fmrMessageDescription.SetNoClassifier( false );
		}
	}

	/// <summary> Releases the resources of the form </summary>
	/// <param name="disposing">true to <code>dispose</code> service</param>
	protected override void Dispose( bool disposing )
	{
		if ( disposing )
		{
			// Unregister from messages
			if ( m_message != null )
			{
				m_message.Modified -= new EventHandler( Message_Modified );
			}
			m_message = null;
			if ( m_model != null )
			{
				m_model.ElementDeleting -= new ModelEventHandler( elementDeletingHandler );
				((Classifier)m_model).ModelChanged -= new EventHandler( HandleModelChanged );
			}
			m_model = null;
			if ( m_disposableComponents != null )
			{
				m_disposableComponents.Dispose();
			}
		}
		base.Dispose(disposing);
	}

	/// <summary> This handles accepting updates if the editor was not the one who made the change. </summary>
	/// <param name="message">A reference to the edited class definition</param>
	protected void SyncControlsFromModel( ClassDefinition message )
	{
		if ( !m_chkApplyToAll.Checked )
		{
			LoadMessages( message );
			SetDirty( true );
		}
		if ( !m_fmrMessageDescription.IsUpdate() )
		{
			m_fmrMessageDescription.UpdateFormControlsFromMessage( message );
			SetDirty( true );
		}
		if ( !m_cblOption.Checked )
		{
			m_txtOptionText.Text = JoinStrings( message.GetActionNames() ) ;
			SetDirty( true );
		}
		if ( !m_cblModal.Checked )
		{
			m_txtModalText.Text = JoinStrings( message.GetBlockTexts() ) ;
			SetDirty( true );
		}
		if ( !m_cblReturn.Checked )
		{
			m_txtReturnText.Text = JoinStrings( message.GetStateNames() );
			SetDirty( true );
		}
		if ( !m_fmrOverviewTab.UpdateSetByForm() )
		{
			m_fmrOverviewTab.SetFormControlsTo( message );
			SetDirty( true );
		}
	}

	/// <summary> Compute a combined title for window </summary>
	protected override void UpdateCaption()
	{
		string currentCaption = CurrentCaption;
		string captionText = m_txtName.Text;
		captionText += " - Message Editor";
		if ( currentCaption != captionText )
		{
			this.Text = captionText;
		}
		base.UpdateCaption();
	}

	/// <summary> Opens the help topic of this editor </summary>
	/// <returns>Always true</returns>
	protected override bool ShowHelp()
	{
		ErrorReporter.Instance.GetHelp( Resources.GetString( "\u00196;))3<3?(\n(5*?(.3?)" ) );
		return true;
	}

	/// <summary>
	/// Assign values from the form to the class definition
	/// </summary>
	protected void ApplyControls()
	{
		if ( m_message.Name != m_txtName.Text )
		{
			m_message.Rename( m_txtName.Text.Trim() );
		}
		m_message.Namespace = m_txtNamespace.Text.Trim();
		m_message.IgnoreCase = m_chkList.Checked;
		m_message.StripParameters = m_chkDiagram.Checked;
		m_message.Description = m_txtDescription.Text;
		m_message.MessageUpdatesSuspended = m_chkApplyToAll.Checked;
		if ( m_optNonVirtual.Checked )
		{
			m_message.MessagesGlobal = true;
		}
		else
		{
			m_message.MessagesGlobal = false;
		}
		SaveMessages( m_message );
		m_fmrMessageDescription.SaveFormControls();
		m_message.StateUpdatesSuspended = m_cblReturn.Checked;
		m_message.SetStatesFromText( m_txtReturnText.Text );
		m_message.ActionUpdatesSuspended = m_cblOption.Checked;
		m_message.SetActionsFromText( m_txtOptionText.Text );
		m_message.BlockUpdatesSuspended = m_cblModal.Checked;
		m_message.SetBlocksFromText( m_txtModalText.Text );
		m_fmrOverviewTab.SaveFormControls();
	}

	protected void SaveMessages( ClassDefinition message )
	{
		m_detailsMessageHash[ m_msgFromId ] = m_txtDetailsMessage.Text;
		message.ClearMessages();
		foreach( Guid classId in m_detailsMessageHash.Keys )
		{
			string messageText = LookupText( m_detailsMessageHash, classId );
			if ( messageText.Length > 0 )
			{
				message.SetMessagesFromText( messageText, classId );
			}
		}
	}

	/// <summary> Takes the class definition, collects its messages for
	/// each sending classifier and stores them into a hashtable </summary>
	/// <param name="message">Edited class definition</param>
	protected void LoadMessages( ClassDefinition message )
	{
		m_detailsMessageHash.Clear();
		m_detailsMessageHash[ Guid.Empty] = JoinStrings( message.GetMessageNames( Guid.Empty, false ) );
		Guid[] messageFromClasses = message.GetMessageFromClassifierList();
		foreach( Guid classId in messageFromClasses )
		{
			m_detailsMessageHash[ classId ] = JoinStrings( message.GetMessageNames( classId, false ) );
		}
		if ( message.MessagesGlobal )
		{
			m_txtDetailsMessage.Text = LookupText( m_detailsMessageHash, Guid.Empty );
			m_cboFrom.Enabled = false;
		}
		else
		{
			m_txtDetailsMessage.Text = LookupText( m_detailsMessageHash, m_msgFromId );
			m_cboFrom.Enabled = true;
			m_cboFrom.SelectMatchingItem( m_msgFromId, 0 );
		}
	}

	/// <summary> Returns the edited class definition </summary>
	/// <returns>The class definition</returns>
	public ClassDefinition GetModel()
	{
		return m_message;
	}

	/// <summary> return the toolbars manager to be used in resource </summary>
	/// <returns>"The toolbar" manager</returns>
	protected override UltraToolbarsManager ToolbarsManager
	{
		get
		{
			return this.m_envDataTypeToolbarsManager;
		}
	}

	/// <summary> Returns the editor status bar</summary>
	/// <returns>The global status bar</returns>
	protected override Infragistics.Win.UltraWinStatusBar.UltraStatusBar StatusBar
	{
		get
		{
			return m_globalStatusBar;
		}
	}

	/// <summary> Method returns the tab strip </summary>
	/// <returns>Tab control</returns>
	protected override ActiproSoftware.UIStudio.TabStrip.TabStrip TabStrip
	{
		get
		{
			return m_editorTabStrip;
		}
	}


	// ***************************** Event Handlers *************************


	/// <summary> Marks the form information as changed </summary>
	/// <param name="sender">Ignored</param>
	/// <param name="e">Ignored</param>
	private void Message_Modified( object sender, EventArgs e )
	{
		FormInformationChanged = true;
	}

	/// <summary> Executed when a model object is deleted. Close if it's the
	/// element on the editor </summary>
	/// <param name="sender">Sender of this event</param>
	/// <param name="args">Additional data for this event</param>
	private void elementDeletingHandler( Object sender, ModelDeletedEventArgs args )
	{
		if ( (object)args.Element == (object)m_message )
		{
			SetDirty( false );
			base.Close();
		}
	}

	private void HandleModelChanged( object sender, EventArgs e )
	{
		PopulateClassifierCombo();
	}
}
