/*
 * Edits the message argument texts of the main diagram of the module given through Model, one text
 * per classifier. LoadFromModel reads the diagram's attribute names into a Hashtable keyed by
 * classifier Guid, with Guid.Empty for the entry that applies to all, and then fills the
 * classifier combo. Choosing another classifier stores the text box under the previous key and
 * shows the text for the new one. SaveToModel writes the text box back under the current key,
 * clears the diagram's attributes and sets them again from each non-empty entry. Both load and
 * save throw if Model was never set.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using Infragistics.Win;
using Infragistics.Win.UltraWinEditors;

/// <summary>
/// Message attributes configuration user control.
/// </summary>
public partial class MessageAttributesControl : System.Windows.Forms.UserControl
{
	#region Member Variables

	private System.Windows.Forms.CheckBox m_CheckBoxShowMessageArguments;
	private System.Windows.Forms.Label m_LabelClassifier;
	private OptionComboEditor m_ComboBoxClassifierName;
	private TextBox m_TextMessageArguments;
	private Label m_LabelMode;
	// True if we want to ignore notifications from the UI.
	bool ignoreNotifications = false;
	/// <summary>
	/// Working copy of the argument texts, keyed by classifier Guid, between LoadAttributeTexts and
	/// SaveAttributeTexts; Guid.Empty holds the text for all classifiers.
	/// </summary>
	Hashtable messageAttributesList = new Hashtable();
	// Currently selected classifier.
	Guid currentMessageAttributeClassifierGUID = Guid.Empty;
	/// <summary>
	/// Required designer variable.
	/// </summary>
	private System.ComponentModel.Container components = null;

	#endregion // Member Variables

	#region Constructors and Destructor

	public MessageAttributesControl()
	{
		// This call is required by the Windows.Forms Designer.
		InitializeComponent();
	}

	#endregion // Constructors and Destructor

	#region Public Methods and Properties

	/// <summary>
	/// The current key is reset to Guid.Empty before LoadAttributeTexts so that the all-classifier
	/// text is shown. PopulateClassifiers runs last, and it restores the combo's earlier selection
	/// after rebuilding the list.
	/// </summary>
	public void LoadFromModel()
	{
		if (m_Module == null)
			throw new InvalidOperationException("Attempt to load display without setting module first.");

		ActionItem mainDiagram = m_Module.MainDiagram;

		// Load Show Message Arguments values
		m_CheckBoxShowMessageArguments.Checked = mainDiagram.ShowMessageArguments;

		// Load all message attributes
		currentMessageAttributeClassifierGUID = Guid.Empty;
		LoadAttributeTexts(mainDiagram);

		PopulateClassifiers(mainDiagram);
	}

	/// <summary>
	/// Rebuilds the table from scratch, so any edits not yet saved are dropped. In combined mode
	/// only the Guid.Empty text is shown and the combo is disabled. Otherwise the text for the
	/// current key is shown and the combo is asked to select that key.
	/// </summary>
	public void LoadAttributeTexts(ActionItem mainDiagram)
	{
		messageAttributesList.Clear();

		// Do the main diagram first.  There is only one entry for it.
		messageAttributesList[Guid.Empty] = ElementView2.GetTextFromArrayList(mainDiagram.GetMessageAttributeNames(Guid.Empty, false));

		// Load the classifier specific ones.
		Guid[] GUIDList = mainDiagram.GetMessageAttributeFromClassifierList();
		// Each classifier with its own list gets one entry; a repeated Guid overwrites the earlier
		// one.
		foreach(Guid GUID in GUIDList)
		{
			messageAttributesList[GUID] = ElementView2.GetTextFromArrayList(mainDiagram.GetMessageAttributeNames(GUID, false));
		}

		if (mainDiagram.ShowCombinedArguments == true)
		{
			m_TextMessageArguments.Text = ElementView2.GetTextFromStringMapCollection(messageAttributesList, Guid.Empty);
			m_ComboBoxClassifierName.Enabled = false;
		}
		else
		{
			m_TextMessageArguments.Text = ElementView2.GetTextFromStringMapCollection(messageAttributesList, currentMessageAttributeClassifierGUID);
			m_ComboBoxClassifierName.Enabled = true;
			m_ComboBoxClassifierName.SelectMatchingItem(currentMessageAttributeClassifierGUID, 0);
		}
	}

	public void SaveToModel()
	{
		if (m_Module == null)
			throw new InvalidOperationException("Attempt to store display without setting module first.");

		ActionItem mainDiagram = m_Module.MainDiagram;

		// Store Show Message Arguments values
		mainDiagram.ShowMessageArguments = m_CheckBoxShowMessageArguments.Checked;

		SaveAttributeTexts(mainDiagram);
	}

	/// <summary>
	/// The text box holds only the current key's text, so it is copied into the table first;
	/// without this the last edit would be lost. ClearMessageAttributes then drops every stored
	/// set, which means an entry emptied by the user ends up with no attributes.
	/// </summary>
	public void SaveAttributeTexts(ActionItem mainDiagram)
	{
		// Store message attributes
		// Make sure we store the current one entered into the text box.
		messageAttributesList[currentMessageAttributeClassifierGUID] = m_TextMessageArguments.Text;
		mainDiagram.ClearMessageAttributes();
		// Traverse the hashlist and store in the message attributes in the
		// Program's diagram instance.
		string MessageAttributes;
		foreach (Guid GUID in messageAttributesList.Keys)
		{
			MessageAttributes = ElementView2.GetTextFromStringMapCollection(messageAttributesList, GUID);
			if (MessageAttributes.Length > 0)
			{
				mainDiagram.SetMessageAttributesFromText(MessageAttributes, GUID);
			}
		}
	}

	/// <summary>
	/// When true, the current key becomes Guid.Empty and the combo is locked, because combined mode
	/// reads and writes only that entry. The text box is not reloaded here.
	/// </summary>
	public void SetClassifierEnabled(bool Value)
	{
		// See if we need to change anything.
		if (Value == true)
		{
			// Display combined case
			// Switch to the all classifier case, because this is where
			// the actual datastructures are maintained.
			m_ComboBoxClassifierName.SelectMatchingItem(Guid.Empty, 0);
			currentMessageAttributeClassifierGUID = Guid.Empty;
			m_ComboBoxClassifierName.Enabled = false;
		}
		else
		{
			// Display separated case
			m_ComboBoxClassifierName.Enabled = true;
		}
	}

	#region Load Classifier List

	/// <summary>
	/// Rebuilds the combo: a leading "* All *" item for Guid.Empty, then each classifier's Id and
	/// Name. ignoreNotifications stays raised while the list is cleared and refilled, so
	/// ClassifierListIndexChanged neither stores nor loads text during that time. The finally
	/// clears the flag even if GetClassifierList throws. The earlier selection is restored after
	/// the flag is cleared, so a change it causes is handled normally.
	/// </summary>
	public void PopulateClassifiers(ActionItem mainDiagram)
	{
		object oldSelectedGuid = m_ComboBoxClassifierName.SelectedItemValue;

		ignoreNotifications = true;
		try
		{
			// Clear out list.
			m_ComboBoxClassifierName.Items.Clear();

			// Set up special case for "* All *" instances.
			m_ComboBoxClassifierName.Items.Add(Guid.Empty, "* All *");

			ArrayList collection = mainDiagram.Document.GetClassifierList();
			// Now pick up the classifier list.
			foreach(ModelNode classifierItem in collection)
			{
				// Add URID, Name combination to the list for later access.
				m_ComboBoxClassifierName.Items.Add(classifierItem.Id, classifierItem.Name);
			}
		}
		finally
		{
			ignoreNotifications = false;
		}

		m_ComboBoxClassifierName.SelectMatchingItem(oldSelectedGuid, 0);
	}

	#endregion

	protected override void Dispose(bool disposing)
	{
		if( disposing )
		{
			if (components != null) 
			{
				components.Dispose();
			}
		}
		base.Dispose( disposing );
	}
	
	#region Component Designer generated code
	/// <summary> 
	/// Required method for Designer support - do not modify 
	/// the contents of this method with the code editor.
	/// </summary>
	private void InitializeComponent()
	{
        this.m_CheckBoxShowMessageArguments = new System.Windows.Forms.CheckBox();
        this.m_LabelClassifier = new System.Windows.Forms.Label();
        this.m_ComboBoxClassifierName = new OptionComboEditor();
        this.m_TextMessageArguments = new System.Windows.Forms.TextBox();
        this.m_LabelMode = new System.Windows.Forms.Label();
        ((System.ComponentModel.ISupportInitialize)(this.m_ComboBoxClassifierName)).BeginInit();
        this.SuspendLayout();
        // 
        // m_CheckBoxShowMessageArguments
        // 
        this.m_CheckBoxShowMessageArguments.FlatStyle = System.Windows.Forms.FlatStyle.System;
        this.m_CheckBoxShowMessageArguments.Location = new System.Drawing.Point(8, 8);
        this.m_CheckBoxShowMessageArguments.Name = StringDecoder.DecodeString("7\u0017?));=?\u001B..(38/.?)\u0016591?>\u00185\"");
        this.m_CheckBoxShowMessageArguments.Size = new System.Drawing.Size(168, 24);
        this.m_CheckBoxShowMessageArguments.TabIndex = 0;
        this.m_CheckBoxShowMessageArguments.Text = StringDecoder.DecodeString("\u0017?));=?z\u001B..(38/.?)z|\u0016591?>");
        // 
        // m_LabelClassifier
        // 
        this.m_LabelClassifier.Location = new System.Drawing.Point(8, 32);
        this.m_LabelClassifier.Name = "m_LabelClassifier";
        this.m_LabelClassifier.Size = new System.Drawing.Size(48, 23);
        this.m_LabelClassifier.TabIndex = 1;
        this.m_LabelClassifier.Text = StringDecoder.DecodeString("|\t5/(9?`");
        this.m_LabelClassifier.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
        // 
        // m_ComboBoxClassifierName
        // 
        this.m_ComboBoxClassifierName.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
        | System.Windows.Forms.AnchorStyles.Right)));
        this.m_ComboBoxClassifierName.AutoSelectFirstItem = true;
        this.m_ComboBoxClassifierName.DropDownStyle = Infragistics.Win.DropDownStyle.DropDown;
        this.m_ComboBoxClassifierName.Location = new System.Drawing.Point(56, 32);
        this.m_ComboBoxClassifierName.Name = StringDecoder.DecodeString("7\t5/(9?\u001F>3.5(");
        this.m_ComboBoxClassifierName.Size = new System.Drawing.Size(312, 21);
        this.m_ComboBoxClassifierName.SortStyle = Infragistics.Win.ValueListSortStyle.Ascending;
        this.m_ComboBoxClassifierName.TabIndex = 2;
        this.m_ComboBoxClassifierName.SelectionChanged += new System.EventHandler(this.ClassifierListIndexChanged);
        // 
        // m_TextMessageArguments
        // 
        this.m_TextMessageArguments.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
        | System.Windows.Forms.AnchorStyles.Left) 
        | System.Windows.Forms.AnchorStyles.Right)));
        this.m_TextMessageArguments.Location = new System.Drawing.Point(8, 80);
        this.m_TextMessageArguments.Multiline = true;
        this.m_TextMessageArguments.Name = StringDecoder.DecodeString("7\u001B..(38/.?)\u001F>3.5(");
        this.m_TextMessageArguments.ScrollBars = System.Windows.Forms.ScrollBars.Both;
        this.m_TextMessageArguments.Size = new System.Drawing.Size(360, 88);
        this.m_TextMessageArguments.TabIndex = 3;
        this.m_TextMessageArguments.Text = "";
        this.m_TextMessageArguments.WordWrap = false;
        // 
        // m_LabelMode
        // 
        this.m_LabelMode.Location = new System.Drawing.Point(8, 56);
        this.m_LabelMode.Name = "m_LabelMode";
        this.m_LabelMode.Size = new System.Drawing.Size(176, 23);
        this.m_LabelMode.TabIndex = 4;
        this.m_LabelMode.Text = "Mode: Set/Replace message arguments";
        this.m_LabelMode.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
        // 
        // MessageAttributesControl
        // 
        this.Controls.Add(this.m_LabelMode);
        this.Controls.Add(this.m_TextMessageArguments);
        this.Controls.Add(this.m_ComboBoxClassifierName);
        this.Controls.Add(this.m_LabelClassifier);
        this.Controls.Add(this.m_CheckBoxShowMessageArguments);
        this.Name = StringDecoder.DecodeString("\u0017?));=?\u001B..(38/.?)\n;=?");
        this.Size = new System.Drawing.Size(376, 176);
        ((System.ComponentModel.ISupportInitialize)(this.m_ComboBoxClassifierName)).EndInit();
        this.ResumeLayout(false);

	}
	#endregion

	#region Properties

    /// <summary>
    /// Setting a module also registers the classifier combo with it through
    /// RegisterNonModifyControl; a null value skips the registration.
    /// </summary>
    public ElementView2 Model
    {
        get { return m_Module; }
        set
        {
            m_Module = value;
            if (m_Module != null)
                m_Module.RegisterNonModifyControl(m_ComboBoxClassifierName);
        }
    }

	/// <summary>
	/// Reads and writes only the check box; the model is changed only when SaveToModel runs.
	/// </summary>
	public bool ApplyToAll
	{
		get { return m_CheckBoxShowMessageArguments.Checked; }
		set { m_CheckBoxShowMessageArguments.Checked = value; }
	}

	#endregion

	#endregion // Public Methods and Properties

	#region Event Handlers

	/// <summary>
	/// Saves the text box under the previous key before switching. If nothing is selected, it stops
	/// after that save. Otherwise the value is cast to Guid, which holds because
	/// PopulateClassifiers adds only Guid values. The new text is loaded between BeginLoadData and
	/// EndLoadData on Model, with EndLoadData in finally, and the current key moves only after the
	/// text is set.
	/// </summary>
	private void ClassifierListIndexChanged(object sender, System.EventArgs e)
	{
		// Don't process the event if we are loading
		if (!ignoreNotifications)
		{
			// Store previous into the list.
			messageAttributesList[currentMessageAttributeClassifierGUID] = m_TextMessageArguments.Text;
			if (m_ComboBoxClassifierName.SelectedItemValue != null)
			{
                Guid guid = (Guid)m_ComboBoxClassifierName.SelectedItemValue;

                this.Model.BeginLoadData();
				// Load apply the new container change.
				try
				{
                    m_TextMessageArguments.Text = ElementView2.GetTextFromStringMapCollection(messageAttributesList, guid);

                    currentMessageAttributeClassifierGUID = guid;
				}
				finally
				{
					this.Model.EndLoadData();
				}
			}
		}
	}

	#endregion // Event Handlers
}
