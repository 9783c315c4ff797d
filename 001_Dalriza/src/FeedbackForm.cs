/*
 * A dialog gathers a category choice, a summary, details, a yes/no option and contact text, and
 * turns them into one plain-text report. Clicking the send button builds that report with
 * GetFeedbackReport and hands it to ErrorPolicy.GetInstance().SendFeedback under a wait cursor,
 * then closes the dialog with OK. The constructor's InitializeComponent call creates the controls
 * the report reads, so it must run before any report is built.
 */
using System;
using System.Drawing;
using System.Text;
using System.Windows.Forms;

using Infragistics.Win;
using Infragistics.Win.Misc;

public class FeedbackForm :  Form
{

	private System.Windows.Forms.Label headerLabel;
	private System.Windows.Forms.RadioButton categoryRadioButton1;
	private System.Windows.Forms.RadioButton categoryRadioButton2;
	private System.Windows.Forms.RadioButton categoryRadioButton3;
	private System.Windows.Forms.RadioButton categoryRadioButton4;
	private System.Windows.Forms.RadioButton categoryRadioButton5;

	private System.Windows.Forms.Label summaryLabel;
	private System.Windows.Forms.TextBox summaryTextBox;
	private System.Windows.Forms.Label detailsLabel;
	private System.Windows.Forms.TextBox detailsTextBox;
	private System.Windows.Forms.CheckBox optionCheckBox;
	private System.Windows.Forms.Label contactLabel;
	private System.Windows.Forms.TextBox contactTextBox;
	private UltraButton sendButton;
	private UltraButton cancelButton;
	private System.Windows.Forms.Label footerLabel;
	/// <summary>
	/// Required designer variable.
	/// </summary>
	private System.ComponentModel.Container components = null;


	public FeedbackForm()
	{

		// Required for Windows Form Designer support.
		//
		InitializeComponent();

	}


	/// <summary>
	/// The radio buttons are tested in order from 1 to 4, so only the first checked one counts, and
	/// the last branch covers button 5 or no selection at all.
	/// </summary>
	public virtual string GetFeedbackReport()
	{
		System.Text.StringBuilder stringBuilderAlm = new System.Text.StringBuilder();

		stringBuilderAlm.Append( StringTable.a(""));

		if (categoryRadioButton1.Checked)
		{
			stringBuilderAlm.Append( StringTable.a("\n(586?7"));
		}
		else
		if (this.categoryRadioButton2.Checked)
		{
			stringBuilderAlm.Append( StringTable.a("\t/==?).354"));
		}
		else
		if (this.categoryRadioButton3.Checked)
		{
			stringBuilderAlm.Append( StringTable.a(""));
		}
		else
		if (this.categoryRadioButton4.Checked)
		{
			stringBuilderAlm.Append( StringTable.a("\u000E?).37543;6"));
		}
		else
		{
			stringBuilderAlm.Append( StringTable.a("\u0015.2?("));
		}
		stringBuilderAlm.Append( ApplicationHost.NewLine);

		// Each field line passes the control's value and ApplicationHost.NewLine as format
		// arguments 0 and 1.
		stringBuilderAlm.AppendFormat( StringTable.a("\u001A\t/80?9.`z!j'!k'"), summaryTextBox.Text, ApplicationHost.NewLine);
		stringBuilderAlm.AppendFormat( StringTable.a("\u001A\u0019577?4.)`z!j'!k'"), detailsTextBox.Text, ApplicationHost.NewLine);
		// The checkbox state picks one of two fixed strings rather than printing a boolean.
		stringBuilderAlm.AppendFormat( StringTable.a("\u001A\u0017;#z/)?z.?).37543;6`z!j'!k'"), optionCheckBox.Checked ? StringTable.a("\u0003?)") : StringTable.a("\u00145"), ApplicationHost.NewLine);
		stringBuilderAlm.AppendFormat( StringTable.a("\u001A\u001F7;36`!j'!k'"), contactTextBox.Text, ApplicationHost.NewLine);

		return stringBuilderAlm.ToString();
	}

	/// <summary>
	/// Clean up any resources being used.
	/// </summary>
	protected override void Dispose( bool disposing )
	{

		// The components field starts as null and is disposed only if something has been assigned
		// to it.
		if( disposing && (components != null) )
		{

			components.Dispose();

		}
		base.Dispose( disposing );

	}

	#region Windows Form Designer generated code
	/// <summary>
	/// Required method for Designer support - do not modify
	/// the contents of this method with the code editor.
	/// </summary>
	private void InitializeComponent()
	{
		this.headerLabel = new System.Windows.Forms.Label();
		this.categoryRadioButton1 = new System.Windows.Forms.RadioButton();
		this.categoryRadioButton2 = new System.Windows.Forms.RadioButton();
		this.categoryRadioButton3 = new System.Windows.Forms.RadioButton();
		this.categoryRadioButton4 = new System.Windows.Forms.RadioButton();
		this.categoryRadioButton5 = new System.Windows.Forms.RadioButton();
		this.summaryLabel = new System.Windows.Forms.Label();
		this.summaryTextBox = new System.Windows.Forms.TextBox();
		this.detailsLabel = new System.Windows.Forms.Label();
		this.detailsTextBox = new System.Windows.Forms.TextBox();
		this.optionCheckBox = new System.Windows.Forms.CheckBox();
		this.contactLabel = new System.Windows.Forms.Label();
		this.contactTextBox = new System.Windows.Forms.TextBox();
		this.sendButton = new Infragistics.Win.Misc.UltraButton();
		this.cancelButton = new Infragistics.Win.Misc.UltraButton();
		this.footerLabel = new System.Windows.Forms.Label();
		this.SuspendLayout();
		this.headerLabel.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right;
		this.headerLabel.Location = new System.Drawing.Point(8, 8);
		this.headerLabel.Name = StringTable.a("7\u00134.5>/9.354\u0016;8?6");
		this.headerLabel.Size = new System.Drawing.Size(480, 32);
		this.headerLabel.TabIndex = 0;
		this.headerLabel.Text = StringTable.a("");
		this.categoryRadioButton1.Anchor = System.Windows.Forms.AnchorStyles.Top;
		this.categoryRadioButton1.FlatStyle = System.Windows.Forms.FlatStyle.System;
		this.categoryRadioButton1.Location = new System.Drawing.Point(32, 48);
		this.categoryRadioButton1.Name = StringTable.a("7\n(586?7\u0008;>35");
		this.categoryRadioButton1.Size = new System.Drawing.Size(64, 24);
		this.categoryRadioButton1.TabIndex = 1;
		this.categoryRadioButton1.Text = StringTable.a("|\n(586?7");
		this.categoryRadioButton2.Anchor = System.Windows.Forms.AnchorStyles.Top;
		this.categoryRadioButton2.Checked = true;
		this.categoryRadioButton2.FlatStyle = System.Windows.Forms.FlatStyle.System;
		this.categoryRadioButton2.Location = new System.Drawing.Point(104, 48);
		this.categoryRadioButton2.Name = StringTable.a("7\t/==?).354\u0008;>35");
		this.categoryRadioButton2.Size = new System.Drawing.Size(80, 24);
		this.categoryRadioButton2.TabIndex = 2;
		this.categoryRadioButton2.TabStop = true;
		this.categoryRadioButton2.Text = StringTable.a("\t/|==?).354");
		this.categoryRadioButton3.Anchor = System.Windows.Forms.AnchorStyles.Top;
		this.categoryRadioButton3.FlatStyle = System.Windows.Forms.FlatStyle.System;
		this.categoryRadioButton3.Location = new System.Drawing.Point(184, 48);
		this.categoryRadioButton3.Name = StringTable.a("7\u001C?;./(?\u0008?+/?).");
		this.categoryRadioButton3.Size = new System.Drawing.Size(120, 24);
		this.categoryRadioButton3.TabIndex = 3;
		this.categoryRadioButton3.Text = StringTable.a("");
		this.categoryRadioButton4.Anchor = System.Windows.Forms.AnchorStyles.Top;
		this.categoryRadioButton4.FlatStyle = System.Windows.Forms.FlatStyle.System;
		this.categoryRadioButton4.Location = new System.Drawing.Point(296, 48);
		this.categoryRadioButton4.Name = StringTable.a("7\u000E?).37543;6\u0008;>35");
		this.categoryRadioButton4.Size = new System.Drawing.Size(80, 24);
		this.categoryRadioButton4.TabIndex = 4;
		this.categoryRadioButton4.Text = StringTable.a("|\u000E?).37543;6");
		this.categoryRadioButton5.Anchor = System.Windows.Forms.AnchorStyles.Top;
		this.categoryRadioButton5.FlatStyle = System.Windows.Forms.FlatStyle.System;
		this.categoryRadioButton5.Location = new System.Drawing.Point(376, 48);
		this.categoryRadioButton5.Name = StringTable.a("7\u0015.2?(\u0018/..54");
		this.categoryRadioButton5.Size = new System.Drawing.Size(56, 24);
		this.categoryRadioButton5.TabIndex = 5;
		this.categoryRadioButton5.Text = StringTable.a("|\u0015.2?(");
		this.summaryLabel.Location = new System.Drawing.Point(8, 80);
		this.summaryLabel.Name = StringTable.a("");
		this.summaryLabel.Size = new System.Drawing.Size(48, 23);
		this.summaryLabel.TabIndex = 6;
		this.summaryLabel.Text = StringTable.a("\t/8|0?9.`");
		this.summaryTextBox.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right;
		this.summaryTextBox.Location = new System.Drawing.Point(8, 96);
		this.summaryTextBox.MaxLength = 250;
		this.summaryTextBox.Name = StringTable.a("7\t/80?9.\u001F>3.5(");
		this.summaryTextBox.Size = new System.Drawing.Size(480, 20);
		this.summaryTextBox.TabIndex = 7;
		this.summaryTextBox.Text = StringTable.a("");
		this.detailsLabel.Location = new System.Drawing.Point(8, 128);
		this.detailsLabel.Name = StringTable.a("");
		this.detailsLabel.Size = new System.Drawing.Size(64, 23);
		this.detailsLabel.TabIndex = 8;
		this.detailsLabel.Text = StringTable.a("|\u0019577?4.)`");
		this.detailsTextBox.AcceptsReturn = true;
		this.detailsTextBox.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right;
		this.detailsTextBox.Location = new System.Drawing.Point(8, 144);
		this.detailsTextBox.MaxLength = 10000;
		this.detailsTextBox.Multiline = true;
		this.detailsTextBox.Name = StringTable.a("7\u0019577?4.)\u001F>3.5(");
		this.detailsTextBox.Size = new System.Drawing.Size(480, 96);
		this.detailsTextBox.TabIndex = 9;
		this.detailsTextBox.Text = StringTable.a("");
		this.optionCheckBox.Anchor = System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left;
		this.optionCheckBox.FlatStyle = System.Windows.Forms.FlatStyle.System;
		this.optionCheckBox.Location = new System.Drawing.Point(8, 248);
		this.optionCheckBox.Name = StringTable.a("7\u000F)?\u000E?).37543;6)\u00185\"");
		this.optionCheckBox.Size = new System.Drawing.Size(448, 24);
		this.optionCheckBox.TabIndex = 10;
		this.optionCheckBox.Text = StringTable.a("");
		this.contactLabel.Anchor = System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left;
		this.contactLabel.Location = new System.Drawing.Point(8, 272);
		this.contactLabel.Name = StringTable.a("");
		this.contactLabel.Size = new System.Drawing.Size(96, 23);
		this.contactLabel.TabIndex = 11;
		this.contactLabel.Text = StringTable.a("");
		this.contactLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
		this.contactTextBox.Anchor = System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right;
		this.contactTextBox.Location = new System.Drawing.Point(88, 272);
		this.contactTextBox.MaxLength = 100;
		this.contactTextBox.Name = StringTable.a("7\u001F7;36\u001F>3.5(");
		this.contactTextBox.Size = new System.Drawing.Size(400, 20);
		this.contactTextBox.TabIndex = 12;
		this.contactTextBox.Text = StringTable.a("");
		this.sendButton.Anchor = System.Windows.Forms.AnchorStyles.Bottom;
		this.sendButton.DialogResult = System.Windows.Forms.DialogResult.OK;
		this.sendButton.Location = new System.Drawing.Point(144, 328);
		this.sendButton.Name = StringTable.a("7\t?4>\u0018/..54");
		this.sendButton.TabIndex = 14;
		this.sendButton.Text = StringTable.a("|\t?4>");
		this.sendButton.Click += new System.EventHandler(this.OnSendButtonClick);
		this.cancelButton.Anchor = System.Windows.Forms.AnchorStyles.Bottom;
		this.cancelButton.DialogResult = System.Windows.Forms.DialogResult.Cancel;
		this.cancelButton.Location = new System.Drawing.Point(272, 328);
		this.cancelButton.Name = StringTable.a("7\u0019;49?6\u0018/..54");
		this.cancelButton.TabIndex = 15;
		this.cancelButton.Text = StringTable.a("\u0019;49?6");
		this.footerLabel.Anchor = System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right;
		this.footerLabel.Location = new System.Drawing.Point(8, 296);
		this.footerLabel.Name = StringTable.a("");
		this.footerLabel.Size = new System.Drawing.Size(480, 23);
		this.footerLabel.TabIndex = 13;
		this.footerLabel.Text = StringTable.a("");
		this.footerLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
		this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
		this.CancelButton = this.cancelButton;
		this.ClientSize = new System.Drawing.Size(498, 357);
		this.Controls.Add(this.footerLabel);
		this.Controls.Add(this.cancelButton);
		this.Controls.Add(this.sendButton);
		this.Controls.Add(this.contactTextBox);
		this.Controls.Add(this.detailsTextBox);
		this.Controls.Add(this.summaryTextBox);
		this.Controls.Add(this.contactLabel);
		this.Controls.Add(this.optionCheckBox);
		this.Controls.Add(this.detailsLabel);
		this.Controls.Add(this.summaryLabel);
		this.Controls.Add(this.categoryRadioButton5);
		this.Controls.Add(this.categoryRadioButton4);
		this.Controls.Add(this.categoryRadioButton3);
		this.Controls.Add(this.categoryRadioButton2);
		this.Controls.Add(this.categoryRadioButton1);
		this.Controls.Add(this.headerLabel);
		this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
		this.MaximizeBox = false;
		this.MinimizeBox = false;
		this.Name = StringTable.a("\t?4>\u001C??>8;91\u001E3;65=");
		this.ShowInTaskbar = false;
		this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
		this.Text = StringTable.a("");
		this.ResumeLayout(false);
	}

	#endregion

	private void OnSendButtonClick(object sender, EventArgs e)
	{
		// The previous cursor is saved so that the finally block restores it even when
		// SendFeedback throws.
		Cursor cursorCurrent = Cursor.Current;
		Cursor.Current = Cursors.WaitCursor;
		try
		{

			ErrorPolicy.GetInstance().SendFeedback( GetFeedbackReport());
		}
		finally
		{

			Cursor.Current = cursorCurrent;
		}

		// If sending throws, this line is skipped and the exception propagates out of the click
		// handler.
		this.DialogResult = System.Windows.Forms.DialogResult.OK;
	}
}
