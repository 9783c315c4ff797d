/// <summary>
/// The page's controls in their plainest form: those its code reads and writes, one under the other.
/// </summary>
public partial class ElementEditorPage
{
	public ElementEditorPage()
	{
		InitializeComponent();
	}

	private void InitializeComponent()
	{
		this.mElementName = new OptionComboEditor();
		this.mElementName.Name = "mElementName";
		this.mElementName.Location = new System.Drawing.Point(8, 8);
		this.mElementName.Width = 240;
		this.Controls.Add(this.mElementName);
		this.mElementType = new OptionComboEditor();
		this.mElementType.Name = "mElementType";
		this.mElementType.Location = new System.Drawing.Point(8, 36);
		this.mElementType.Width = 240;
		this.Controls.Add(this.mElementType);
		this.btnElementType = new System.Windows.Forms.Button();
		this.btnElementType.Name = "btnElementType";
		this.btnElementType.Location = new System.Drawing.Point(8, 64);
		this.btnElementType.Width = 240;
		this.btnElementType.Text = "Element Type";
		this.btnElementType.Click += new System.EventHandler(this.btnElementType_Click);
		this.mElementType.TextChanged += new System.EventHandler(this.edtSender_TextChanged);
		this.Controls.Add(this.btnElementType);
		this.edtAttributes = new Infragistics.Win.UltraWinEditors.UltraTextEditor();
		this.edtAttributes.Name = "edtAttributes";
		this.edtAttributes.Location = new System.Drawing.Point(8, 92);
		this.edtAttributes.Width = 240;
		this.Controls.Add(this.edtAttributes);
		this.edtValue = new Infragistics.Win.UltraWinEditors.UltraTextEditor();
		this.edtValue.Name = "edtValue";
		this.edtValue.Location = new System.Drawing.Point(8, 120);
		this.edtValue.Width = 240;
		this.Controls.Add(this.edtValue);
		this.chkDisplayValue = new System.Windows.Forms.CheckBox();
		this.chkDisplayValue.Name = "chkDisplayValue";
		this.chkDisplayValue.Location = new System.Drawing.Point(8, 148);
		this.chkDisplayValue.Width = 240;
		this.chkDisplayValue.Text = "Display Value";
		this.Controls.Add(this.chkDisplayValue);
		this.chkDisplayName = new System.Windows.Forms.CheckBox();
		this.chkDisplayName.Name = "chkDisplayName";
		this.chkDisplayName.Location = new System.Drawing.Point(8, 176);
		this.chkDisplayName.Width = 240;
		this.chkDisplayName.Text = "Display Name";
		this.Controls.Add(this.chkDisplayName);
		this.edtOldValue = new Infragistics.Win.UltraWinEditors.UltraTextEditor();
		this.edtOldValue.Name = "edtOldValue";
		this.edtOldValue.Location = new System.Drawing.Point(8, 204);
		this.edtOldValue.Width = 240;
		this.Controls.Add(this.edtOldValue);
		this.edtNewValue = new Infragistics.Win.UltraWinEditors.UltraTextEditor();
		this.edtNewValue.Name = "edtNewValue";
		this.edtNewValue.Location = new System.Drawing.Point(8, 232);
		this.edtNewValue.Width = 240;
		this.Controls.Add(this.edtNewValue);
		this.pnlOld = new System.Windows.Forms.Panel();
		this.pnlOld.Name = "pnlOld";
		this.pnlOld.Location = new System.Drawing.Point(8, 260);
		this.pnlOld.Size = new System.Drawing.Size(240, 4);
		this.Controls.Add(this.pnlOld);
		this.pnlNew = new System.Windows.Forms.Panel();
		this.pnlNew.Name = "pnlNew";
		this.pnlNew.Location = new System.Drawing.Point(8, 268);
		this.pnlNew.Size = new System.Drawing.Size(240, 4);
		this.Controls.Add(this.pnlNew);
		this.pnlInitial = new System.Windows.Forms.Panel();
		this.pnlInitial.Name = "pnlInitial";
		this.pnlInitial.Location = new System.Drawing.Point(8, 276);
		this.pnlInitial.Size = new System.Drawing.Size(240, 4);
		this.Controls.Add(this.pnlInitial);
		this.Size = new System.Drawing.Size(260, 316);
	}
}
