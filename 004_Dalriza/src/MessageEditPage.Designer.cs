/// <summary>
/// The page's controls in their plainest form: those its code reads and writes, one under the other.
/// </summary>
public partial class MessageEditPage
{
	public MessageEditPage()
	{
		InitializeComponent();
	}

	private void InitializeComponent()
	{
		CreateComboEditors();
		this.MemberNameLabel = new System.Windows.Forms.Label();
		this.MemberNameLabel.Name = "MemberNameLabel";
		this.MemberNameLabel.Location = new System.Drawing.Point(8, 146);
		this.MemberNameLabel.AutoSize = true;
		this.MemberNameLabel.Text = "Member Name:";
		this.Controls.Add(this.MemberNameLabel);
		this.FromRole_Label = new System.Windows.Forms.Label();
		this.FromRole_Label.Name = "FromRole_Label";
		this.FromRole_Label.Location = new System.Drawing.Point(8, 10);
		this.FromRole_Label.AutoSize = true;
		this.FromRole_Label.Text = "From Role:";
		this.Controls.Add(this.FromRole_Label);
		this.ToRole_Label = new System.Windows.Forms.Label();
		this.ToRole_Label.Name = "ToRole_Label";
		this.ToRole_Label.Location = new System.Drawing.Point(8, 38);
		this.ToRole_Label.AutoSize = true;
		this.ToRole_Label.Text = "To Role:";
		this.Controls.Add(this.ToRole_Label);
		this.DocumentationLabel = new System.Windows.Forms.Label();
		this.DocumentationLabel.Name = "DocumentationLabel";
		this.DocumentationLabel.Location = new System.Drawing.Point(8, 174);
		this.DocumentationLabel.AutoSize = true;
		this.DocumentationLabel.Text = "Documentation:";
		this.Controls.Add(this.DocumentationLabel);
		this.TransitionNameEditor = new Infragistics.Win.UltraWinEditors.UltraTextEditor();
		this.TransitionNameEditor.Name = "TransitionNameEditor";
		this.TransitionNameEditor.Location = new System.Drawing.Point(108, 144);
		this.TransitionNameEditor.Width = 240;
		this.Controls.Add(this.TransitionNameEditor);
		this.TransitionDocEditor = new Infragistics.Win.UltraWinEditors.UltraTextEditor();
		this.TransitionDocEditor.Name = "TransitionDocEditor";
		this.TransitionDocEditor.Location = new System.Drawing.Point(108, 172);
		this.TransitionDocEditor.Width = 240;
		this.Controls.Add(this.TransitionDocEditor);
		this.CaptionVisibleCheckbox = new System.Windows.Forms.CheckBox();
		this.CaptionVisibleCheckbox.Name = "CaptionVisibleCheckbox";
		this.CaptionVisibleCheckbox.Location = new System.Drawing.Point(8, 200);
		this.CaptionVisibleCheckbox.Width = 240;
		this.CaptionVisibleCheckbox.Text = "Caption Visible";
		this.Controls.Add(this.CaptionVisibleCheckbox);
		this.Size = new System.Drawing.Size(360, 236);
	}
}
