using System.Collections;
using System.Drawing;
using System.Drawing.Printing;
using System.Windows.Forms;
using Infragistics.Win.Misc;

/// <summary>
/// The image export dialog's controls: the model's diagrams to check, the list of those to export,
/// the output folder, the margins and page options.
/// </summary>
public partial class PngExportDialog
{
  private ModelCheckTreeView tv;

  public PngExportDialog(ModelNode model)
  {
    this._margins = new Margins(100, 100, 100, 100);
    this._diagramIds = new ArrayList();
    this.InitializeComponent();
    this.tv.LoadModel(model);
    this.LoadPreferences();
    this.RefreshFileList();
  }

  private void InitializeComponent()
  {
    this.components = new System.ComponentModel.Container();
    this.toolTip1 = new ToolTip(this.components);
    this.label1 = new Label();
    this.label2 = new Label();
    this.label3 = new Label();
    this.label4 = new Label();
    this.label5 = new Label();
    this.label6 = new Label();
    this.label7 = new Label();
    this.tv = new ModelCheckTreeView();
    this.lbDiagrams = new ListBox();
    this.txtOutputFolder = new TextBox();
    this.txtMarginTop = new TextBox();
    this.txtMarginBottom = new TextBox();
    this.txtMarginLeft = new TextBox();
    this.txtMarginRight = new TextBox();
    this.grpPageSize = new GroupBox();
    this.chkPortrait = new CheckBox();
    this.chkLandscape = new CheckBox();
    this.chkIncludeDescription = new CheckBox();
    this.chkShowToolTips = new CheckBox();
    this.separatorBar1 = new SeparatorBar();
    this.separatorBar2 = new SeparatorBar();
    this.btnCheckAll = new UltraButton();
    this.btnUncheckAll = new UltraButton();
    this.btnSetFromSelection = new UltraButton();
    this.btnRemoveDiagram = new UltraButton();
    this.btnClearAll = new UltraButton();
    this.btnMoveUp = new UltraButton();
    this.btnMoveDown = new UltraButton();
    this.btnBrowse = new UltraButton();
    this.btnOK = new UltraButton();
    this.btnCancel = new UltraButton();
    this.btnHelp = new UltraButton();
    this.panel1 = new Panel();
    this.panel2 = new Panel();
    this.panel3 = new Panel();

    this.label1.SetBounds(12, 12, 220, 16);
    this.label1.Text = "&Diagrams of the model:";
    this.tv.SetBounds(12, 30, 220, 220);
    this.btnCheckAll.SetBounds(12, 256, 106, 24);
    this.btnCheckAll.Text = "Check &All";
    this.btnCheckAll.Click += new System.EventHandler(this.btnCheckAll_Click);
    this.btnUncheckAll.SetBounds(126, 256, 106, 24);
    this.btnUncheckAll.Text = "&Uncheck All";
    this.btnUncheckAll.Click += new System.EventHandler(this.btnUncheckAll_Click);
    this.btnSetFromSelection.SetBounds(240, 110, 40, 24);
    this.btnSetFromSelection.Text = ">";
    this.btnSetFromSelection.Click += new System.EventHandler(this.btnSetFromSelection_Click);
    this.label7.SetBounds(288, 12, 220, 16);
    this.label7.Text = "Diagrams to e&xport:";
    this.lbDiagrams.SetBounds(288, 30, 220, 220);
    this.lbDiagrams.SelectionMode = SelectionMode.MultiExtended;
    this.lbDiagrams.SelectedIndexChanged += new System.EventHandler(this.lbDiagrams_SelectedIndexChanged);
    this.btnRemoveDiagram.SetBounds(288, 256, 70, 24);
    this.btnRemoveDiagram.Text = "&Remove";
    this.btnRemoveDiagram.Click += new System.EventHandler(this.btnRemoveDiagram_Click);
    this.btnClearAll.SetBounds(363, 256, 70, 24);
    this.btnClearAll.Text = "C&lear";
    this.btnClearAll.Click += new System.EventHandler(this.btnClearAll_Click);
    this.btnMoveUp.SetBounds(516, 30, 60, 24);
    this.btnMoveUp.Text = "&Up";
    this.btnMoveUp.Click += new System.EventHandler(this.btnMoveUp_Click);
    this.btnMoveDown.SetBounds(516, 60, 60, 24);
    this.btnMoveDown.Text = "Do&wn";
    this.btnMoveDown.Click += new System.EventHandler(this.btnMoveDown_Click);
    this.separatorBar1.SetBounds(12, 288, 564, 2);

    this.label2.SetBounds(12, 300, 100, 16);
    this.label2.Text = "Output &folder:";
    this.txtOutputFolder.SetBounds(112, 298, 364, 20);
    this.btnBrowse.SetBounds(484, 296, 92, 24);
    this.btnBrowse.Text = "&Browse...";
    this.btnBrowse.Click += new System.EventHandler(this.btnBrowse_Click);

    this.grpPageSize.SetBounds(12, 328, 564, 76);
    this.grpPageSize.Text = "Page (margins in inches)";
    this.label3.SetBounds(12, 22, 40, 16);
    this.label3.Text = "Top:";
    this.txtMarginTop.SetBounds(56, 20, 50, 20);
    this.label4.SetBounds(116, 22, 50, 16);
    this.label4.Text = "Bottom:";
    this.txtMarginBottom.SetBounds(170, 20, 50, 20);
    this.label5.SetBounds(230, 22, 36, 16);
    this.label5.Text = "Left:";
    this.txtMarginLeft.SetBounds(270, 20, 50, 20);
    this.label6.SetBounds(330, 22, 40, 16);
    this.label6.Text = "Right:";
    this.txtMarginRight.SetBounds(374, 20, 50, 20);
    this.chkPortrait.SetBounds(12, 48, 120, 20);
    this.chkPortrait.Text = "&Portrait";
    this.chkPortrait.ThreeState = true;
    this.chkLandscape.SetBounds(140, 48, 120, 20);
    this.chkLandscape.Text = "&Landscape";
    this.chkLandscape.ThreeState = true;
    this.grpPageSize.Controls.AddRange(new Control[] { this.label3, this.txtMarginTop, this.label4, this.txtMarginBottom, this.label5, this.txtMarginLeft, this.label6, this.txtMarginRight, this.chkPortrait, this.chkLandscape });

    this.chkIncludeDescription.SetBounds(12, 410, 300, 20);
    this.chkIncludeDescription.Text = "Include the diagrams' &descriptions";
    this.chkShowToolTips.SetBounds(12, 432, 300, 20);
    this.chkShowToolTips.Text = "Show &tool tips";
    this.chkShowToolTips.CheckedChanged += new System.EventHandler(this.chkShowToolTips_CheckedChanged);
    this.separatorBar2.SetBounds(12, 458, 564, 2);
    this.btnOK.SetBounds(324, 468, 80, 24);
    this.btnOK.Text = "OK";
    this.btnOK.Click += new System.EventHandler(this.btnOK_Click);
    this.btnCancel.SetBounds(410, 468, 80, 24);
    this.btnCancel.Text = "Cancel";
    this.btnCancel.DialogResult = DialogResult.Cancel;
    this.btnHelp.SetBounds(496, 468, 80, 24);
    this.btnHelp.Text = "&Help";
    this.btnHelp.Click += new System.EventHandler(this.btnHelp_Click);

    this.Text = "Export Diagrams to Images";
    this.FormBorderStyle = FormBorderStyle.FixedDialog;
    this.StartPosition = FormStartPosition.CenterParent;
    this.MaximizeBox = false;
    this.MinimizeBox = false;
    this.ShowInTaskbar = false;
    this.ClientSize = new Size(588, 504);
    this.AcceptButton = this.btnOK;
    this.CancelButton = this.btnCancel;
    this.HelpRequested += new HelpEventHandler(this.PngExportDialog_HelpRequested);
    this.Controls.AddRange(new Control[] { this.label1, this.tv, this.btnCheckAll, this.btnUncheckAll, this.btnSetFromSelection, this.label7, this.lbDiagrams, this.btnRemoveDiagram, this.btnClearAll, this.btnMoveUp, this.btnMoveDown, this.separatorBar1, this.label2, this.txtOutputFolder, this.btnBrowse, this.grpPageSize, this.chkIncludeDescription, this.chkShowToolTips, this.separatorBar2, this.btnOK, this.btnCancel, this.btnHelp });
  }
}
