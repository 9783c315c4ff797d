/*
 * Edits the main diagram's timer names, as multi-line text, and its NameTimersEvents flag for the
 * module given through Model. LoadFromModel and SaveToModel copy both values between the diagram
 * and the controls, and throw if Model is unset. ApplyTimersText and DisplayTimersText move only
 * the text, and they work on a diagram passed in by the caller.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

/// <summary>
/// Timer configuration user control.
/// </summary>
public partial class TimersControl : System.Windows.Forms.UserControl
{
	private System.Windows.Forms.CheckBox m_CheckBoxNameTimersAsCommands;
	private System.Windows.Forms.Label m_LabelTimerList;
	private System.Windows.Forms.TextBox m_TextTimerList;
	/// <summary>
	/// Required designer variable.
	/// </summary>
	private System.ComponentModel.Container components = null;

	public TimersControl()
	{
		// This call is required by the Windows.Forms Designer.
		InitializeComponent();
	}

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
        this.m_CheckBoxNameTimersAsCommands = new System.Windows.Forms.CheckBox();
        this.m_LabelTimerList = new System.Windows.Forms.Label();
        this.m_TextTimerList = new System.Windows.Forms.TextBox();
        this.SuspendLayout();
        // 
        // m_CheckBoxNameTimersAsCommands
        // 
        this.m_CheckBoxNameTimersAsCommands.FlatStyle = System.Windows.Forms.FlatStyle.System;
        this.m_CheckBoxNameTimersAsCommands.Location = new System.Drawing.Point(8, 8);
        this.m_CheckBoxNameTimersAsCommands.Name = StringDecoder.DecodeString("7\u000E37?()\u0016591?>\u00185\"");
        this.m_CheckBoxNameTimersAsCommands.Size = new System.Drawing.Size(112, 24);
        this.m_CheckBoxNameTimersAsCommands.TabIndex = 0;
        this.m_CheckBoxNameTimersAsCommands.Text = StringDecoder.DecodeString("\u000E37?()z|\u0016591?>");
        // 
        // m_LabelTimerList
        // 
        this.m_LabelTimerList.Location = new System.Drawing.Point(8, 40);
        this.m_LabelTimerList.Name = "m_LabelTimerList";
        this.m_LabelTimerList.Size = new System.Drawing.Size(112, 23);
        this.m_LabelTimerList.TabIndex = 1;
        this.m_LabelTimerList.Text = "Timer list:";
        this.m_LabelTimerList.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
        // 
        // m_TextTimerList
        // 
        this.m_TextTimerList.AcceptsReturn = true;
        this.m_TextTimerList.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
        | System.Windows.Forms.AnchorStyles.Left) 
        | System.Windows.Forms.AnchorStyles.Right)));
        this.m_TextTimerList.Location = new System.Drawing.Point(8, 64);
        this.m_TextTimerList.Multiline = true;
        this.m_TextTimerList.Name = StringDecoder.DecodeString("7\u000E37?()\u001F>3.5(");
        this.m_TextTimerList.ScrollBars = System.Windows.Forms.ScrollBars.Both;
        this.m_TextTimerList.Size = new System.Drawing.Size(384, 120);
        this.m_TextTimerList.TabIndex = 2;
        this.m_TextTimerList.Text = "";
        this.m_TextTimerList.WordWrap = false;
        // 
        // TimersControl
        // 
        this.Controls.Add(this.m_TextTimerList);
        this.Controls.Add(this.m_LabelTimerList);
        this.Controls.Add(this.m_CheckBoxNameTimersAsCommands);
        this.Name = StringDecoder.DecodeString("\u000E37?()\n;=?");
        this.Size = new System.Drawing.Size(400, 192);
        this.ResumeLayout(false);

	}
	#endregion

	public void LoadFromModel()
	{
        if (m_Module == null)
            throw new InvalidOperationException("Attempt to load display without setting object first.");

        m_CheckBoxNameTimersAsCommands.Checked = m_Module.MainDiagram.NameTimersEvents;
        m_TextTimerList.Text = ElementView2.GetTextFromArrayList(m_Module.MainDiagram.GetTimerNames());
	}

	public void SaveToModel()
	{
        if (m_Module == null)
            throw new InvalidOperationException("Attempt to store display without setting object first.");

        m_Module.MainDiagram.NameTimersEvents = m_CheckBoxNameTimersAsCommands.Checked;
        // The raw text box contents are handed to SetTimersFromText, which is left to split them
        // into names.
        m_Module.MainDiagram.SetTimersFromText(m_TextTimerList.Text);
	}
    /// <summary>
    /// Needs no Model; it works on the given diagram, which is dereferenced and so cannot be null.
    /// </summary>
    public void ApplyTimersText(ActionItem mainDiagram)
    {
        mainDiagram.SetTimersFromText(m_TextTimerList.Text);
    }
    public void DisplayTimersText(ActionItem mainDiagram)
    {
        m_TextTimerList.Text = ElementView2.GetTextFromArrayList(mainDiagram.GetTimerNames());
    }
    #region Properties

    public ElementView2 Model
    {
		get { return m_Module; }
		set { m_Module = value; }
	}

	/// <summary>
	/// Reads and writes only the check box; the model changes only when SaveToModel runs.
	/// </summary>
	public bool EnableTimers
	{
		get { return m_CheckBoxNameTimersAsCommands.Checked; }
		set { m_CheckBoxNameTimersAsCommands.Checked = value; }
	}

    #endregion Properties
}
