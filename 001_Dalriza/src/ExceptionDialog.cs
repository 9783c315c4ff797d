/*
 * Shows a fixed-size modal dialog after an error, lets the user add comments and a contact
 * address, and sends a report built from the error. The constructor builds the controls, puts the
 * organization and application names into five label texts, then builds the report text once
 * through the overridable CreateExceptionReport. The link opens that report in a separate viewer;
 * the send button formats the address, version and comments into a message and hands it with the
 * report to the error policy, then closes with OK.
 */
using Infragistics.Win.Misc;
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

public class ExceptionDialog : Form {
    private Label introLabel;
    private Label titleLabel;
    private Label descriptionLabel;
    private LinkLabel reportLinkLabel;
    private Label commentsPromptLabel;
    private TextBox commentsTextBox;
    private UltraButton sendButton;
    private UltraButton cancelButton;
    private Label footerLabel;
    private Label detailsLabel;
    private Label emailPromptLabel;
    private TextBox emailTextBox;
    private int errorCode;
    private Exception exception;
    private string report;
    private Container components = null;
    private string applicationName = string.Empty;
    private string organizationName = string.Empty;

    public ExceptionDialog(int errorCode, Exception exception, string context, string applicationName, string organizationName) {
        this.InitializeComponent();
        this.errorCode = errorCode;
        this.exception = exception;
        this.applicationName = applicationName;
        this.organizationName = organizationName;
        // Each label text gets two passes: the organization token first, then the application
        // token on the result.
        this.introLabel.Text = ReplaceToken(ReplaceToken(this.introLabel.Text, StringTable.Get(""), this.organizationName), StringTable.Get(""), this.applicationName);
        this.detailsLabel.Text = ReplaceToken(ReplaceToken(this.detailsLabel.Text, StringTable.Get(""), this.organizationName), StringTable.Get(""), this.applicationName);
        this.titleLabel.Text = ReplaceToken(ReplaceToken(this.titleLabel.Text, StringTable.Get(""), this.organizationName), StringTable.Get(""), this.applicationName);
        this.descriptionLabel.Text = ReplaceToken(ReplaceToken(this.descriptionLabel.Text, StringTable.Get(""), this.organizationName), StringTable.Get(""), this.applicationName);
        this.reportLinkLabel.Text = ReplaceToken(ReplaceToken(this.reportLinkLabel.Text, StringTable.Get(""), this.organizationName), StringTable.Get(""), this.applicationName);
        // Runs after the fields are set because the default report reads applicationName.
        this.report = this.CreateExceptionReport(errorCode, exception, context);
    }

    /// <summary>Puts the value in the place of the token; a text without a token (an empty one) stays.</summary>
    private static string ReplaceToken(string text, string token, string value) {
        // Skipping an empty token matters because string.Replace throws ArgumentException on an
        // empty old value.
        return (token.Length == 0) ? text : text.Replace(token, value);
    }

    protected virtual string CreateExceptionReport(int errorCode, Exception exception, string context) {
        return ExceptionHandler.GetStandardExceptionMessage(this.applicationName, errorCode, exception, context);
    }

    protected override void Dispose(bool disposing) {
        if (disposing && (this.components != null)) {
            this.components.Dispose();
        }
        base.Dispose(disposing);
    }

    public string Report {
        get {
            return this.report;
        }
    }

    public string ReportText {
        get {
            return this.commentsTextBox.Text;
        }
    }

    public string ContactEmail {
        get {
            return this.emailTextBox.Text;
        }
    }

    /// <summary>
    /// Toggles only the details label; no other control moves when it hides.
    /// </summary>
    public bool DetailsVisible {
        get {
            return this.detailsLabel.Visible;
        }
        set {
            this.detailsLabel.Visible = value;
        }
    }

    private void InitializeComponent() {
        this.introLabel = new Label();
        this.detailsLabel = new Label();
        this.titleLabel = new Label();
        this.descriptionLabel = new Label();
        this.reportLinkLabel = new LinkLabel();
        this.commentsPromptLabel = new Label();
        this.commentsTextBox = new TextBox();
        this.sendButton = new UltraButton();
        this.cancelButton = new UltraButton();
        this.footerLabel = new Label();
        this.emailPromptLabel = new Label();
        this.emailTextBox = new TextBox();
        SuspendLayout();
        this.introLabel.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
        this.introLabel.Location = new Point(8, 8);
        this.introLabel.Name = StringTable.Get("7\u001C3().\u0016;8?6");
        this.introLabel.Size = new Size(440, 0x20);
        this.introLabel.TabIndex = 6;
        this.introLabel.Text = StringTable.Get("");
        this.detailsLabel.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
        this.detailsLabel.Location = new Point(8, 0x38);
        this.detailsLabel.Name = StringTable.Get("7\u0008?).;(.\u0008?+/?).\u0016;8?6");
        this.detailsLabel.Size = new Size(440, 0x28);
        this.detailsLabel.TabIndex = 7;
        this.detailsLabel.Text = StringTable.Get("");
        this.titleLabel.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
        this.titleLabel.Font = new Font(StringTable.Get(""), 7.471698f, FontStyle.Bold, GraphicsUnit.Point, 0);
        this.titleLabel.Location = new Point(8, 0x68);
        this.titleLabel.Name = StringTable.Get("7\u000E23(>\u0016;8?6");
        this.titleLabel.Size = new Size(440, 0x17);
        this.titleLabel.TabIndex = 8;
        this.titleLabel.Text = StringTable.Get("");
        this.titleLabel.TextAlign = ContentAlignment.MiddleLeft;
        this.descriptionLabel.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
        this.descriptionLabel.Location = new Point(8, 0x88);
        this.descriptionLabel.Name = StringTable.Get("7\u001C5/(.2\u0016;8?6");
        this.descriptionLabel.Size = new Size(440, 0x48);
        this.descriptionLabel.TabIndex = 9;
        this.descriptionLabel.Text = StringTable.Get("");
        this.reportLinkLabel.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
        this.reportLinkLabel.LinkArea = new LinkArea(0x33, 10);
        this.reportLinkLabel.Location = new Point(8, 0xd8);
        this.reportLinkLabel.Name = StringTable.Get("7\u001C3<.2\u0016;8?6");
        this.reportLinkLabel.Size = new Size(440, 0x17);
        this.reportLinkLabel.TabIndex = 10;
        this.reportLinkLabel.TabStop = true;
        this.reportLinkLabel.Text = StringTable.Get("");
        this.reportLinkLabel.TextAlign = ContentAlignment.MiddleLeft;
        this.reportLinkLabel.LinkClicked += new LinkLabelLinkClickedEventHandler(this.OnReportLinkClicked);
        this.commentsPromptLabel.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
        this.commentsPromptLabel.Location = new Point(8, 240);
        this.commentsPromptLabel.Name = StringTable.Get("");
        this.commentsPromptLabel.Size = new Size(440, 0x17);
        this.commentsPromptLabel.TabIndex = 11;
        this.commentsPromptLabel.Text = StringTable.Get("");
        this.commentsPromptLabel.TextAlign = ContentAlignment.MiddleLeft;
        this.commentsTextBox.AcceptsReturn = true;
        this.commentsTextBox.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
        this.commentsTextBox.Location = new Point(8, 0x108);
        this.commentsTextBox.MaxLength = 0x2710;
        this.commentsTextBox.Multiline = true;
        this.commentsTextBox.Name = StringTable.Get("7\u0019577?4.)\u001F>3.5(");
        this.commentsTextBox.Size = new Size(0x1b0, 80);
        this.commentsTextBox.TabIndex = 0;
        this.commentsTextBox.Text = StringTable.Get("");
        this.sendButton.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
        this.sendButton.DialogResult = DialogResult.OK;
        this.sendButton.Location = new Point(280, 0x1b0);
        this.sendButton.Name = StringTable.Get("7\t?4>\u0018/..54");
        this.sendButton.TabIndex = 4;
        this.sendButton.Text = StringTable.Get("|\t?4>");
        this.sendButton.Click += new EventHandler(this.OnSendButtonClick);
        this.cancelButton.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
        this.cancelButton.DialogResult = DialogResult.Cancel;
        this.cancelButton.Location = new Point(0x170, 0x1b0);
        this.cancelButton.Name = StringTable.Get("7\u001E54.\t?4>\u0018/..54");
        this.cancelButton.TabIndex = 5;
        this.cancelButton.Text = StringTable.Get("|\u001E54}.z\t?4>");
        this.footerLabel.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
        this.footerLabel.Location = new Point(8, 400);
        this.footerLabel.Name = StringTable.Get("");
        this.footerLabel.Size = new Size(0x1b0, 0x20);
        this.footerLabel.TabIndex = 3;
        this.footerLabel.Text = StringTable.Get("");
        this.emailPromptLabel.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
        this.emailPromptLabel.Location = new Point(8, 0x160);
        this.emailPromptLabel.Name = StringTable.Get("");
        this.emailPromptLabel.Size = new Size(0x1b0, 0x20);
        this.emailPromptLabel.TabIndex = 1;
        this.emailPromptLabel.Text = StringTable.Get("\u0013<z#5/z-5/6>z631?z;z(?)*54)?z(?=;(>34=z.23)z7;..?(vz*6?;)?z*(5,3>?z#5/(z?7;36z;>>(?))`");
        this.emailTextBox.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
        this.emailTextBox.Location = new Point(8, 0x170);
        this.emailTextBox.Name = StringTable.Get("7\u001F7;36\u001F>3.5(");
        this.emailTextBox.Size = new Size(0x1b0, 20);
        this.emailTextBox.TabIndex = 2;
        this.emailTextBox.Text = StringTable.Get("");
        base.AutoScaleBaseSize = new Size(5, 13);
        base.CancelButton = this.cancelButton;
        base.ClientSize = new Size(450, 0x1cd);
        base.ControlBox = false;
        base.Controls.Add(this.emailTextBox);
        base.Controls.Add(this.emailPromptLabel);
        base.Controls.Add(this.footerLabel);
        base.Controls.Add(this.cancelButton);
        base.Controls.Add(this.sendButton);
        base.Controls.Add(this.commentsTextBox);
        base.Controls.Add(this.commentsPromptLabel);
        base.Controls.Add(this.reportLinkLabel);
        base.Controls.Add(this.descriptionLabel);
        base.Controls.Add(this.titleLabel);
        base.Controls.Add(this.detailsLabel);
        base.Controls.Add(this.introLabel);
        base.FormBorderStyle = FormBorderStyle.FixedDialog;
        base.MaximizeBox = false;
        base.MinimizeBox = false;
        base.Name = StringTable.Get("\u001F\"9?*.354\u0008?*5(.\u001E3;65=");
        base.ShowInTaskbar = false;
        base.StartPosition = FormStartPosition.CenterScreen;
        this.Text = StringTable.Get("");
        base.ResumeLayout(false);
    }

    private void OnReportLinkClicked(object sender, LinkLabelLinkClickedEventArgs e) {
        // A new viewer is built on each click and disposed when it closes.
        using (ReportViewDialog dialog = new ReportViewDialog()) {
            dialog.SetReport(this.report);
            dialog.ShowDialog();
        }
    }

    private void OnSendButtonClick(object sender, EventArgs e) {
        Cursor current = System.Windows.Forms.Cursor.Current;
        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor;
        try {
            string message = string.Format(StringTable.Get(""), this.ContactEmail, ApplicationHost.VersionText, this.ReportText);
            ErrorPolicy.GetInstance().SendReport(this.Report, message);
        } finally {
            System.Windows.Forms.Cursor.Current = current;
        }
        base.DialogResult = DialogResult.OK;
    }
}
