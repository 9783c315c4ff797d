/*
 * A fixed-size modal dialog that edits a name, an include flag and a choice between two exclusive
 * radio options. Callers fill the controls through the setters before showing it and read the
 * results back after it closes. OK and Cancel close it through their DialogResult values, and F1
 * opens a help topic.
 */
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using Dalriza.SDB;

public class MessageOptionsDialog : System.Windows.Forms.Form
{
	private System.Windows.Forms.CheckBox includeCheckBox;
	private System.Windows.Forms.GroupBox optionsGroupBox;
	private System.Windows.Forms.RadioButton firstOptionRadioButton;
	private System.Windows.Forms.RadioButton secondOptionRadioButton;
	private System.Windows.Forms.Label nameLabel;
	private System.Windows.Forms.TextBox nameTextBox;
	private System.Windows.Forms.Button okButton;
	private System.Windows.Forms.Button cancelButton;
	/// <summary>
	/// Required designer variable.
	/// </summary>
	private System.ComponentModel.Container components = null;

	public MessageOptionsDialog()
	{
		//
		// Required for Windows Form Designer support
		//
		InitializeComponent();
	}

	/// <summary>
	/// ControlHooks gets the first chance at each dialog key; only keys it leaves unhandled reach
	/// the standard form processing, such as Enter and Escape for the accept and cancel buttons.
	/// </summary>
	protected override bool ProcessDialogKey(Keys keyData)
	{
		if (ControlHooks.HandleDialogKey(this, keyData))
		{
			return true;
		}

		return base.ProcessDialogKey(keyData);
	}

	/// <summary> 
	/// Clean up any resources being used.
	/// </summary>
	protected override void Dispose( bool disposing )
	{
		if( disposing )
		{
			if(components != null)
			{
				components.Dispose();
			}
		}
		base.Dispose( disposing );
	}
	#region Designer Code

	public string GetName()
	{
		return nameTextBox.Text;
	}

	public void SetName(string value)
	{
		nameTextBox.Text = value;
	}

	public bool GetIncluded()
	{
		return includeCheckBox.Checked;
	}

	public void SetIncluded(bool value)
	{
		includeCheckBox.Checked = value;
	}

	public bool IsFirstOptionChecked()
	{
		return firstOptionRadioButton.Checked;
	}

	/// <summary>
	/// Both radio buttons are set explicitly so the pair stays consistent even when the call is
	/// made before the form is shown: true selects the first option, false selects the second.
	/// </summary>
	public void SelectFirstOption(bool value)
	{
		firstOptionRadioButton.Checked = value;
		secondOptionRadioButton.Checked = !value;
	}

	private void InitializeComponent()
	{
		this.includeCheckBox = new System.Windows.Forms.CheckBox();
		this.optionsGroupBox = new System.Windows.Forms.GroupBox();
		this.secondOptionRadioButton = new System.Windows.Forms.RadioButton();
		this.firstOptionRadioButton = new System.Windows.Forms.RadioButton();
		this.nameLabel = new System.Windows.Forms.Label();
		this.nameTextBox = new System.Windows.Forms.TextBox();
		this.okButton = new System.Windows.Forms.Button();
		this.cancelButton = new System.Windows.Forms.Button();
		this.optionsGroupBox.SuspendLayout();
		this.SuspendLayout();
		// 
		// includeCheckBox
		// 
		this.includeCheckBox.Checked = true;
		this.includeCheckBox.CheckState = System.Windows.Forms.CheckState.Checked;
		this.includeCheckBox.FlatStyle = System.Windows.Forms.FlatStyle.System;
		this.includeCheckBox.Location = new System.Drawing.Point(8, 40);
		this.includeCheckBox.Name = StringDecoder.DecodeString("7\u001343.3;63 ?\u001C(57\u001E3;=(;7\u00185\"");
		this.includeCheckBox.Size = new System.Drawing.Size(136, 24);
		this.includeCheckBox.TabIndex = 2;
		this.includeCheckBox.Text = StringDecoder.DecodeString("");
		// 
		// optionsGroupBox
		// 
		this.optionsGroupBox.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) | System.Windows.Forms.AnchorStyles.Right));
		this.optionsGroupBox.Controls.Add(this.secondOptionRadioButton);
		this.optionsGroupBox.Controls.Add(this.firstOptionRadioButton);
		this.optionsGroupBox.Location = new System.Drawing.Point(8, 72);
		this.optionsGroupBox.Name = StringDecoder.DecodeString("=(5/*\u00185\"k");
		this.optionsGroupBox.Size = new System.Drawing.Size(256, 56);
		this.optionsGroupBox.TabIndex = 3;
		this.optionsGroupBox.TabStop = false;
		this.optionsGroupBox.Text = StringDecoder.DecodeString("");
		// 
		// secondOptionRadioButton
		// 
		this.secondOptionRadioButton.Anchor = ((System.Windows.Forms.AnchorStyles)(System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right));
		this.secondOptionRadioButton.FlatStyle = System.Windows.Forms.FlatStyle.System;
		this.secondOptionRadioButton.Location = new System.Drawing.Point(146, 24);
		this.secondOptionRadioButton.Name = StringDecoder.DecodeString("7\u000F43.\u00196;))3<3?(\u0008;>35");
		this.secondOptionRadioButton.TabIndex = 1;
		this.secondOptionRadioButton.Text = StringDecoder.DecodeString("");
		// 
		// firstOptionRadioButton
		// 
		this.firstOptionRadioButton.Checked = true;
		this.firstOptionRadioButton.FlatStyle = System.Windows.Forms.FlatStyle.System;
		this.firstOptionRadioButton.Location = new System.Drawing.Point(16, 24);
		this.firstOptionRadioButton.Name = StringDecoder.DecodeString("7\u00196;))\u00196;))3<3?(\u0008;>35");
		this.firstOptionRadioButton.Size = new System.Drawing.Size(112, 24);
		this.firstOptionRadioButton.TabIndex = 0;
		this.firstOptionRadioButton.TabStop = true;
		this.firstOptionRadioButton.Text = StringDecoder.DecodeString("");
		// 
		// nameLabel
		// 
		this.nameLabel.Location = new System.Drawing.Point(8, 8);
		this.nameLabel.Name = StringDecoder.DecodeString("");
		this.nameLabel.Size = new System.Drawing.Size(40, 20);
		this.nameLabel.TabIndex = 0;
		this.nameLabel.Text = StringDecoder.DecodeString("|\u0014;7?`");
		this.nameLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
		// 
		// nameTextBox
		// 
		this.nameTextBox.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) | System.Windows.Forms.AnchorStyles.Right));
		this.nameTextBox.Location = new System.Drawing.Point(48, 8);
		this.nameTextBox.Name = StringDecoder.DecodeString("7\u0014;7?\u001F>3.5(");
		this.nameTextBox.Size = new System.Drawing.Size(216, 20);
		this.nameTextBox.TabIndex = 1;
		this.nameTextBox.Text = StringDecoder.DecodeString("");
		// 
		// okButton
		// 
		this.okButton.DialogResult = System.Windows.Forms.DialogResult.OK;
		this.okButton.FlatStyle = System.Windows.Forms.FlatStyle.System;
		this.okButton.Location = new System.Drawing.Point(40, 144);
		this.okButton.Name = StringDecoder.DecodeString("7\u00151\u0018/..54");
		this.okButton.TabIndex = 4;
		this.okButton.Text = StringDecoder.DecodeString("|\u0015\u0011");
		// 
		// cancelButton
		// 
		this.cancelButton.DialogResult = System.Windows.Forms.DialogResult.Cancel;
		this.cancelButton.FlatStyle = System.Windows.Forms.FlatStyle.System;
		this.cancelButton.Location = new System.Drawing.Point(160, 144);
		this.cancelButton.Name = StringDecoder.DecodeString("7\u0019;49?6\u0018/..54");
		this.cancelButton.TabIndex = 5;
		this.cancelButton.Text = StringDecoder.DecodeString("\u0019;49?6");
		// 
		// MessageOptionsDialog
		// 
		this.AcceptButton = this.okButton;
		this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
		this.CancelButton = this.cancelButton;
		this.ClientSize = new System.Drawing.Size(274, 173);
		this.Controls.Add(this.cancelButton);
		this.Controls.Add(this.okButton);
		this.Controls.Add(this.nameTextBox);
		this.Controls.Add(this.nameLabel);
		this.Controls.Add(this.optionsGroupBox);
		this.Controls.Add(this.includeCheckBox);
		this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
		this.MaximizeBox = false;
		this.MinimizeBox = false;
		this.Name = StringDecoder.DecodeString("\u0014?-\u00196;))3<3?(\u001E3;65=");
		this.ShowInTaskbar = false;
		this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
		this.Text = StringDecoder.DecodeString("");
		this.HelpRequested += new System.Windows.Forms.HelpEventHandler(this.MessageOptionsDialog_HelpRequested);
		this.optionsGroupBox.ResumeLayout(false);
		this.ResumeLayout(false);
	}

	#endregion

	/// <summary>
	/// The help topic key is fixed, so every help request from this dialog opens the same topic.
	/// </summary>
	private void MessageOptionsDialog_HelpRequested(object sender, System.Windows.Forms.HelpEventArgs hlpevent)
	{
		ErrorReporter.Instance.GetHelp(StringDecoder.DecodeString("\u00196;))3<3?()\u0019(?;.?"));
	}
}
