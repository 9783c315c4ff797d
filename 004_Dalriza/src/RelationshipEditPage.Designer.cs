/// <summary>
/// The page's controls in their plainest form: those its code reads and writes, one under the other.
/// </summary>
public partial class RelationshipEditPage
{
	public RelationshipEditPage()
	{
		InitializeComponent();
	}

	private void InitializeComponent()
	{
		CreateComboEditors();
		this.MemberNameLabel = new System.Windows.Forms.Label();
		this.MemberNameLabel.Name = "MemberNameLabel";
		this.MemberNameLabel.Location = new System.Drawing.Point(8, 222);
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
		this.MandatoryCheckbox = new System.Windows.Forms.CheckBox();
		this.MandatoryCheckbox.Name = "MandatoryCheckbox";
		this.MandatoryCheckbox.Location = new System.Drawing.Point(8, 124);
		this.MandatoryCheckbox.Width = 240;
		this.MandatoryCheckbox.Text = "Mandatory";
		this.Controls.Add(this.MandatoryCheckbox);
		this.CorrectiveReferenceButton = new System.Windows.Forms.Button();
		this.CorrectiveReferenceButton.Name = "CorrectiveReferenceButton";
		this.CorrectiveReferenceButton.Location = new System.Drawing.Point(8, 152);
		this.CorrectiveReferenceButton.Width = 240;
		this.CorrectiveReferenceButton.Text = "Corrective Reference";
		this.Controls.Add(this.CorrectiveReferenceButton);
		this.DocumentationLabel = new System.Windows.Forms.Label();
		this.DocumentationLabel.Name = "DocumentationLabel";
		this.DocumentationLabel.Location = new System.Drawing.Point(8, 250);
		this.DocumentationLabel.AutoSize = true;
		this.DocumentationLabel.Text = "Documentation:";
		this.Controls.Add(this.DocumentationLabel);
		this.CorrectiveReferenceLabel = new System.Windows.Forms.Label();
		this.CorrectiveReferenceLabel.Name = "CorrectiveReferenceLabel";
		this.CorrectiveReferenceLabel.Location = new System.Drawing.Point(8, 278);
		this.CorrectiveReferenceLabel.AutoSize = true;
		this.CorrectiveReferenceLabel.Text = "Corrective Reference:";
		this.Controls.Add(this.CorrectiveReferenceLabel);
		this.TransitionNameEditor = new Infragistics.Win.UltraWinEditors.UltraTextEditor();
		this.TransitionNameEditor.Name = "TransitionNameEditor";
		this.TransitionNameEditor.Location = new System.Drawing.Point(140, 220);
		this.TransitionNameEditor.Width = 240;
		this.Controls.Add(this.TransitionNameEditor);
		this.TransitionDocEditor = new Infragistics.Win.UltraWinEditors.UltraTextEditor();
		this.TransitionDocEditor.Name = "TransitionDocEditor";
		this.TransitionDocEditor.Location = new System.Drawing.Point(140, 248);
		this.TransitionDocEditor.Width = 240;
		this.Controls.Add(this.TransitionDocEditor);
		this.m_editCorrectiveReference = new Infragistics.Win.UltraWinEditors.UltraTextEditor();
		this.m_editCorrectiveReference.Name = "m_editCorrectiveReference";
		this.m_editCorrectiveReference.Location = new System.Drawing.Point(140, 276);
		this.m_editCorrectiveReference.Width = 240;
		this.Controls.Add(this.m_editCorrectiveReference);
		this.CaptionVisibleCheckbox = new System.Windows.Forms.CheckBox();
		this.CaptionVisibleCheckbox.Name = "CaptionVisibleCheckbox";
		this.CaptionVisibleCheckbox.Location = new System.Drawing.Point(8, 304);
		this.CaptionVisibleCheckbox.Width = 240;
		this.CaptionVisibleCheckbox.Text = "Caption Visible";
		this.Controls.Add(this.CaptionVisibleCheckbox);
		this.Size = new System.Drawing.Size(392, 340);
	}
}
