/// <summary>
/// The page's controls in their plainest form: those its code reads and writes, one under the other.
/// </summary>
public partial class LifelineEditPage
{
	public LifelineEditPage()
	{
		InitializeComponent();
	}

	private void InitializeComponent()
	{
		CreateComboEditors();
		this.MemberNameLabel = new System.Windows.Forms.Label();
		this.MemberNameLabel.Name = "MemberNameLabel";
		this.MemberNameLabel.Location = new System.Drawing.Point(8, 10);
		this.MemberNameLabel.AutoSize = true;
		this.MemberNameLabel.Text = "Member Name:";
		this.Controls.Add(this.MemberNameLabel);
		this.MemberTypeLabel = new System.Windows.Forms.Label();
		this.MemberTypeLabel.Name = "MemberTypeLabel";
		this.MemberTypeLabel.Location = new System.Drawing.Point(8, 84);
		this.MemberTypeLabel.AutoSize = true;
		this.MemberTypeLabel.Text = "Member Type:";
		this.Controls.Add(this.MemberTypeLabel);
		this.IsAbstractCheckbox = new System.Windows.Forms.CheckBox();
		this.IsAbstractCheckbox.Name = "IsAbstractCheckbox";
		this.IsAbstractCheckbox.Location = new System.Drawing.Point(8, 104);
		this.IsAbstractCheckbox.Width = 240;
		this.IsAbstractCheckbox.Text = "Is Abstract";
		this.Controls.Add(this.IsAbstractCheckbox);
		this.SourceLabel = new System.Windows.Forms.Label();
		this.SourceLabel.Name = "SourceLabel";
		this.SourceLabel.Location = new System.Drawing.Point(8, 38);
		this.SourceLabel.AutoSize = true;
		this.SourceLabel.Text = "Source:";
		this.Controls.Add(this.SourceLabel);
		this.DocumentationEditor = new System.Windows.Forms.TextBox();
		this.DocumentationEditor.Name = "DocumentationEditor";
		this.DocumentationEditor.Location = new System.Drawing.Point(8, 152);
		this.DocumentationEditor.Width = 240;
		this.DocumentationEditor.Multiline = true;
		this.DocumentationEditor.Height = 48;
		this.Controls.Add(this.DocumentationEditor);
		this.CaptionVisibleCheckbox = new System.Windows.Forms.CheckBox();
		this.CaptionVisibleCheckbox.Name = "CaptionVisibleCheckbox";
		this.CaptionVisibleCheckbox.Location = new System.Drawing.Point(8, 206);
		this.CaptionVisibleCheckbox.Width = 240;
		this.CaptionVisibleCheckbox.Text = "Caption Visible";
		this.Controls.Add(this.CaptionVisibleCheckbox);
		this.Size = new System.Drawing.Size(320, 242);
	}
}
