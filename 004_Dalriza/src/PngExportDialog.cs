/*
 * Lets the user build an ordered list of model diagrams to export as images, choose an output
 * folder, and set page margins, the portrait and landscape check states and whether descriptions
 * are included. LoadPreferences fills the controls and the list from two preference stores,
 * ErrorReporter's and SettingsRegistry's. The list lives in _diagramIds, and RefreshFileList
 * redraws it into lbDiagrams after each edit. btnOK_Click checks the list and folder, creates the
 * folder if the user agrees, reads the margin boxes back, saves all settings and sets DialogResult
 * to OK, which closes a modally shown form. ApplyPrintOptions then copies the chosen settings onto
 * a DiagramExporter.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.Drawing.Printing;
using System.Globalization;
using System.IO;
using System.Windows.Forms;
using Dalriza.Common;
using Dalriza.Model;
using Infragistics.Win.Misc;

public partial class PngExportDialog : Form
{
  private Label label1;
  private UltraButton btnCancel;
  private UltraButton btnOK;
  private Label label2;
  private TextBox txtOutputFolder;
  private GroupBox grpPageSize;
  private Label label3;
  private TextBox txtMarginTop;
  private Label label4;
  private TextBox txtMarginBottom;
  private Label label5;
  private TextBox txtMarginLeft;
  private Label label6;
  private TextBox txtMarginRight;
  private CheckBox chkPortrait;
  private CheckBox chkLandscape;
  private SeparatorBar separatorBar1;
  private SeparatorBar separatorBar2;
  private UltraButton btnCheckAll;
  private UltraButton btnUncheckAll;
  private UltraButton btnBrowse;
  private CheckBox chkIncludeDescription;
  private ListBox lbDiagrams;
  private UltraButton btnSetFromSelection;
  private UltraButton btnRemoveDiagram;
  private UltraButton btnClearAll;
  private UltraButton btnMoveUp;
  private UltraButton btnMoveDown;
  private Label label7;
  private Panel panel1;
  private Panel panel2;
  private Panel panel3;
  private ToolTip toolTip1;
  private CheckBox chkShowToolTips;
  private UltraButton btnHelp;
  private IContainer components;
  /// <summary>
  /// Margins are held in hundredths of an inch. PageMargins must be assigned before
  /// LoadPreferences, UpdateMarginTextBoxes or ReadMarginTextBoxes run, because they write its
  /// members directly.
  /// </summary>
  private Margins _margins;
  private string _outputFolder;
  /// <summary>
  /// Holds ModelNode objects in display order. After RefreshFileList, item i of lbDiagrams shows
  /// the node at index i, and the remove and move handlers depend on that match. Nothing here stops
  /// the same node being added twice.
  /// </summary>
  private ArrayList _diagramIds;

  /// <summary>
  /// The read-only wrapper still reflects later edits to the list, but callers cannot add, remove
  /// or reorder items through it.
  /// </summary>
  public ArrayList GetSelectedItems() => ArrayList.ReadOnly(this._diagramIds);

  /// <summary>
  /// The selection-only, all-pages, table-of-contents, scale and in-progress flags are always
  /// forced off. The landscape box state goes to the center option and the portrait box state goes
  /// to the orientation option, each through CheckStateConverter. The margins reflect the text
  /// boxes only after btnOK_Click has run ReadMarginTextBoxes.
  /// </summary>
  public void ApplyPrintOptions(DiagramExporter exporter)
  {
    exporter.SetExportSelectionOnly(false);
    exporter.SetExportAllPages(false);
    exporter.SetPageMargins(this.PageMargins);
    exporter.SetIncludeTableOfContents(false);
    exporter.SetScaleOption(DefaultableBoolean.False);
    exporter.SetCenterOption(CheckStateConverter.ToDefaultableBoolean(this.FooterCheckState));
    exporter.SetOrientationOption(CheckStateConverter.ToDefaultableBoolean(this.HeaderCheckState));
    exporter.SetIncludeDiagrams(this.IncludeDescription);
    exporter.SetExportInProgress(false);
  }

  protected void CheckAllNodes() => this.tv.CheckAll();

  protected void UncheckAllNodes() => this.tv.UncheckAll();

  protected override void Dispose(bool disposing)
  {
    if (disposing && this.components != null)
      this.components.Dispose();
    base.Dispose(disposing);
  }

  /// <summary>
  /// Defaults are set first so that absent keys leave known values. Margins are not reset, so a
  /// missing margin key keeps whatever PageMargins already held. Any exception is passed to
  /// ErrorReporter.ReportError and skips the remaining steps, including LoadSelectedItems.
  /// </summary>
  protected void LoadPreferences()
  {
    try
    {
      Preferences preferences = ErrorReporter.Instance.GetPreferences();
      this.IncludeDescription = false;
      this.HeaderCheckState = CheckState.Indeterminate;
      this.FooterCheckState = CheckState.Indeterminate;
      if (preferences.Contains("Printing.IncludeDescription"))
        this.IncludeDescription = preferences.GetBoolean("Printing.IncludeDescription");
      if (preferences.Contains("Printing.TopMargin"))
        this.PageMargins.Top = preferences.GetInt32("Printing.TopMargin");
      if (preferences.Contains("Printing.BottomMargin"))
        this.PageMargins.Bottom = preferences.GetInt32("Printing.BottomMargin");
      if (preferences.Contains("Printing.LeftMargin"))
        this.PageMargins.Left = preferences.GetInt32("Printing.LeftMargin");
      if (preferences.Contains("Printing.RightMargin"))
        this.PageMargins.Right = preferences.GetInt32("Printing.RightMargin");
      if (preferences.Contains("Printing.PrintPortrait"))
        this.HeaderCheckState = (CheckState) preferences["Printing.PrintPortrait"];
      if (preferences.Contains("Printing.PrintLandscape"))
        this.FooterCheckState = (CheckState) preferences["Printing.PrintLandscape"];
      // This runs after all four margin keys are read, so the boxes show the loaded values.
      this.UpdateMarginTextBoxes();
      if (preferences.Contains("Printing.FormLayout"))
      {
        FormLayout formLayout = (FormLayout) preferences["Printing.FormLayout"];
        formLayout.WindowState = FormWindowState.Normal;
        formLayout.RestoreLayout((Form) this);
      }
      // The output folder and the diagram ids come from SettingsRegistry, while the other settings
      // come from ErrorReporter's store. SavePreferences writes back using the same split.
      if (SettingsRegistry.GetPreferences().Contains("Printing.OutputFolder"))
        this.FolderPath = SettingsRegistry.GetPreferences().GetString("Printing.OutputFolder");
      // The stored flag is the inverse of the checkbox: true means tooltips are hidden.
      if (ErrorReporter.Instance.GetPreferences().GetBoolean("Preferences.HideToolTips"))
        this.chkShowToolTips.Checked = false;
      else
        this.chkShowToolTips.Checked = true;
      this.LoadSelectedItems();
    }
    catch (Exception ex)
    {
      ErrorReporter.Instance.ReportError(ex, false);
    }
  }

  /// <summary>
  /// Each saved Guid is resolved through ModelNode.FindById. An id with no node is skipped
  /// silently. Found nodes are appended to _diagramIds rather than replacing it, so a second call
  /// duplicates them, and the list box is not refreshed here.
  /// </summary>
  protected void LoadSelectedItems()
  {
    Preferences preferences = SettingsRegistry.GetPreferences();
    if (preferences.Contains("Printing.SelectedDiagramIds"))
    {
      ArrayList diagramIds = (ArrayList) preferences["Printing.SelectedDiagramIds"];
      foreach (Guid diagramId in diagramIds)
      {
        ModelNode diagramById = ModelNode.FindById(diagramId);
        if (diagramById != null)
          this._diagramIds.Add((object) diagramById);
      }
    }
  }

  /// <summary>
  /// This mirrors LoadPreferences. The folder saved is the raw text box content, which may be a
  /// relative path, not the resolved _outputFolder.
  /// </summary>
  protected void SavePreferences()
  {
    Preferences preferences = ErrorReporter.Instance.GetPreferences();
    preferences.Set("Printing.IncludeDescription", (object) this.IncludeDescription, true);
    preferences.Set("Printing.TopMargin", (object) this.PageMargins.Top, true);
    preferences.Set("Printing.BottomMargin", (object) this.PageMargins.Bottom, true);
    preferences.Set("Printing.LeftMargin", (object) this.PageMargins.Left, true);
    preferences.Set("Printing.RightMargin", (object) this.PageMargins.Right, true);
    preferences.Set("Printing.PrintPortrait", (object) this.HeaderCheckState, true);
    preferences.Set("Printing.PrintLandscape", (object) this.FooterCheckState, true);
    SettingsRegistry.GetPreferences().Set("Printing.OutputFolder", (object) this.txtOutputFolder.Text, true);
    this.SaveLayout();
    ErrorReporter.Instance.GetPreferences().Set("Preferences.HideToolTips", (object) !this.chkShowToolTips.Checked, true);
    this.SaveSelectedItems();
  }

  /// <summary>
  /// The nodes are turned into Guids and compared with the stored list position by position. The
  /// list is written only if the counts differ or some position differs, so a reorder counts as a
  /// change. For example, stored [A,B] and current [B,A] differ at index 0 and are rewritten.
  /// </summary>
  protected void SaveSelectedItems()
  {
    Preferences preferences = SettingsRegistry.GetPreferences();
    ArrayList diagramIds = new ArrayList();
    foreach (ModelNode node in this._diagramIds)
      diagramIds.Add((object) node.Id);
    bool changed = true;
    if (preferences.Contains("Printing.SelectedDiagramIds"))
    {
      ArrayList savedIds = (ArrayList) preferences["Printing.SelectedDiagramIds"];
      if (diagramIds.Count == savedIds.Count)
      {
        changed = false;
        for (int index = 0; index < diagramIds.Count; ++index)
        {
          if (!diagramIds[index].Equals(savedIds[index]))
          {
            changed = true;
            break;
          }
        }
      }
    }
    if (changed)
      preferences.SetItem("Printing.SelectedDiagramIds", (object) diagramIds);
  }

  protected void SaveLayout()
  {
    Preferences preferences = ErrorReporter.Instance.GetPreferences();
    // This captures the current Location and Size so LoadPreferences can restore them next time.
    preferences.Set("Printing.FormLayout", (object) new FormLayout(0, (Form) this, true, this.Location, this.Size), true);
  }

  /// <summary>
  /// Hundredths of an inch become inches by dividing by 100, so Top 75 is shown as 0.75 using the
  /// format string from StringDecoder.
  /// </summary>
  protected void UpdateMarginTextBoxes()
  {
    double num1 = (double) this.PageMargins.Top / 100.0;
    this.txtMarginTop.Text = num1.ToString(StringDecoder.DecodeString("<h"));
    double num2 = (double) this.PageMargins.Bottom / 100.0;
    this.txtMarginBottom.Text = num2.ToString(StringDecoder.DecodeString("<h"));
    double num3 = (double) this.PageMargins.Left / 100.0;
    this.txtMarginLeft.Text = num3.ToString(StringDecoder.DecodeString("<h"));
    double num4 = (double) this.PageMargins.Right / 100.0;
    this.txtMarginRight.Text = num4.ToString(StringDecoder.DecodeString("<h"));
  }

  /// <summary>
  /// Each box is parsed with NumberStyles.Number using the current culture, because the provider is
  /// null. Unparseable text falls back to 1 inch, stored as 100. The int cast truncates, so 1.5
  /// gives 150 and 0.755 gives 75. A leading sign is accepted, so negative values pass through.
  /// </summary>
  protected void ReadMarginTextBoxes()
  {
    double result1;
    if (!double.TryParse(this.txtMarginTop.Text, NumberStyles.Number, (IFormatProvider) null, out result1))
      result1 = 1.0;
    this.PageMargins.Top = (int) (result1 * 100.0);
    double result2;
    if (!double.TryParse(this.txtMarginBottom.Text, NumberStyles.Number, (IFormatProvider) null, out result2))
      result2 = 1.0;
    this.PageMargins.Bottom = (int) (result2 * 100.0);
    double result3;
    if (!double.TryParse(this.txtMarginLeft.Text, NumberStyles.Number, (IFormatProvider) null, out result3))
      result3 = 1.0;
    this.PageMargins.Left = (int) (result3 * 100.0);
    double result4;
    if (!double.TryParse(this.txtMarginRight.Text, NumberStyles.Number, (IFormatProvider) null, out result4))
      result4 = 1.0;
    this.PageMargins.Right = (int) (result4 * 100.0);
  }

  protected void RefreshFileList()
  {
    // Clearing the items also drops the list box selection, which is why the remove button is
    // disabled at the end.
    this.lbDiagrams.BeginUpdate();
    this.lbDiagrams.Items.Clear();
    foreach (ModelNode node in this._diagramIds)
      this.lbDiagrams.Items.Add((object) node.Name);
    this.lbDiagrams.EndUpdate();
    this.tv.RefreshTree();
    this.btnRemoveDiagram.Enabled = false;
  }

  /// <summary>
  /// The setter keeps the field and the text box in step. Typing into the box changes only the text
  /// until btnOK_Click stores the resolved path.
  /// </summary>
  public string FolderPath
  {
    get => this._outputFolder;
    set
    {
      this._outputFolder = value;
      this.txtOutputFolder.Text = value;
    }
  }

  public bool IncludeDescription
  {
    get => this.chkIncludeDescription.Checked;
    set => this.chkIncludeDescription.Checked = value;
  }

  /// <summary>
  /// The getter returns the same Margins instance, so changing its members changes the dialog's
  /// margins.
  /// </summary>
  public Margins PageMargins
  {
    get => this._margins;
    set => this._margins = value;
  }

  /// <summary>
  /// This is backed by chkPortrait's three-state value and saved under Printing.PrintPortrait.
  /// </summary>
  public CheckState HeaderCheckState
  {
    get => this.chkPortrait.CheckState;
    set => this.chkPortrait.CheckState = value;
  }

  /// <summary>
  /// This is backed by chkLandscape's three-state value and saved under Printing.PrintLandscape.
  /// </summary>
  public CheckState FooterCheckState
  {
    get => this.chkLandscape.CheckState;
    set => this.chkLandscape.CheckState = value;
  }

  private void btnCheckAll_Click(object sender, EventArgs e) => this.CheckAllNodes();

  private void btnUncheckAll_Click(object sender, EventArgs e) => this.UncheckAllNodes();

  private void btnBrowse_Click(object sender, EventArgs e)
  {
    using (FolderBrowserDialog folderBrowserDialog = new FolderBrowserDialog())
    {
      folderBrowserDialog.ShowNewFolderButton = true;
      // The browser starts at the process's current directory, not at the folder currently typed
      // in the box.
      folderBrowserDialog.SelectedPath = Directory.GetCurrentDirectory();
      // If the user cancels, both the field and the text box stay unchanged.
      if (folderBrowserDialog.ShowDialog() != DialogResult.OK)
        return;
      this._outputFolder = folderBrowserDialog.SelectedPath;
      this.txtOutputFolder.Text = this._outputFolder;
      this.txtOutputFolder.Focus();
      this.txtOutputFolder.SelectAll();
    }
  }

  /// <summary>
  /// The checks run in order: a non-empty list, a non-empty folder, a resolvable path, and an
  /// existing or creatable folder. Each failure shows a message and returns without setting
  /// DialogResult, so the dialog stays open.
  /// </summary>
  private void btnOK_Click(object sender, EventArgs e)
  {
    if (this._diagramIds.Count == 0)
    {
      DrawingHelpers.ShowMessage("You must select at least one diagram to print", StringDecoder.DecodeString("\u001F\"*5(."), MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
    }
    else
    {
      if (this.txtOutputFolder.Text == null || this.txtOutputFolder.Text.Length == 0)
      {
        DrawingHelpers.ShowMessage("You must specify an output folder", StringDecoder.DecodeString("\u001F\"*5(."), MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
        this.txtOutputFolder.Focus();
        this.txtOutputFolder.SelectAll();
      }
      else
      {
        bool isPathRooted = false;
        string path = this.txtOutputFolder.Text;
        try
        {
          // A relative path is resolved against the current directory, so "out" under C:\work
          // becomes C:\work\out. Path APIs that throw here, for example on invalid characters,
          // report the message instead of closing.
          isPathRooted = Path.IsPathRooted(path);
          if (!isPathRooted)
            path = Path.GetFullPath(path);
        }
        catch (Exception ex)
        {
          DrawingHelpers.ShowMessage(ex.Message, "Print Diagrams", MessageBoxButtons.OK, MessageBoxIcon.Hand);
          this.txtOutputFolder.Focus();
          this.txtOutputFolder.SelectAll();
          return;
        }
        // If the user agrees, a missing folder is created. Answering No, or a failed creation,
        // returns to the text box for editing.
        if (!Directory.Exists(path))
        {
          DialogResult dialogResult = DialogService.Show("The folder \"" + path + "\" does not exist. Do you want to create it?", StringDecoder.DecodeString("\u00137;=?z\u001F\"*5(."), MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1);
          if (dialogResult == DialogResult.No)
          {
            this.txtOutputFolder.Focus();
            this.txtOutputFolder.SelectAll();
            return;
          }
          try
          {
            Directory.CreateDirectory(path);
          }
          catch (Exception ex)
          {
            DrawingHelpers.ShowMessage(ex.Message, "Print Diagrams", MessageBoxButtons.OK, MessageBoxIcon.Hand);
            this.txtOutputFolder.Focus();
            this.txtOutputFolder.SelectAll();
            return;
          }
        }
        // Margins and preferences are committed only after every check passes, so a cancelled or
        // failed OK leaves the saved settings untouched.
        this._outputFolder = path;
        this.ReadMarginTextBoxes();
        this.SavePreferences();
        this.DialogResult = DialogResult.OK;
      }
    }
  }

  private void btnSetFromSelection_Click(object sender, EventArgs e)
  {
    // The elements checked in tv are appended after the existing list without a duplicate check.
    // tv is then unchecked, so pressing again without rechecking adds nothing. The try/finally
    // ensures EndUpdate is always paired with BeginUpdate.
    ArrayList checkedElements = this.tv.GetCheckedElements(CheckState.Checked);
    this.tv.BeginUpdate();
    try
    {
      this.tv.UncheckAll();
      this._diagramIds.AddRange((ICollection) checkedElements);
      this.RefreshFileList();
    }
    finally
    {
      this.tv.EndUpdate();
    }
  }

  /// <summary>
  /// The remove button is enabled only while at least one entry is selected.
  /// </summary>
  private void lbDiagrams_SelectedIndexChanged(object sender, EventArgs e)
  {
    if (this.lbDiagrams.SelectedIndices.Count > 0)
      this.btnRemoveDiagram.Enabled = true;
    else
      this.btnRemoveDiagram.Enabled = false;
  }

  private void btnRemoveDiagram_Click(object sender, EventArgs e)
  {
    int[] destination = new int[this.lbDiagrams.SelectedIndices.Count];
    this.lbDiagrams.SelectedIndices.CopyTo((Array) destination, 0);
    // Indices are removed from highest to lowest so each removal leaves the lower indices still
    // valid. For example, selecting 1 and 3 in [A,B,C,D] removes D and then B, giving [A,C].
    // Removing B first would shift D out of index 3.
    Array.Sort<int>(destination);
    for (int index = destination.Length - 1; index >= 0; --index)
      this._diagramIds.RemoveAt(destination[index]);
    this.RefreshFileList();
  }

  private void btnClearAll_Click(object sender, EventArgs e)
  {
    this._diagramIds.Clear();
    this.RefreshFileList();
  }

  /// <summary>
  /// Each selected index, in sorted order, targets one slot higher but never above its rank among
  /// the selected. A block already at the top therefore stays put. For example, selection [0,2,3]
  /// gives targets [0,1,2], so only 2 and 3 are passed to Utility.Swap, in ascending order. The
  /// selection is then reapplied at the target indices, because RefreshFileList cleared it.
  /// </summary>
  private void btnMoveUp_Click(object sender, EventArgs e)
  {
    int[] destination = new int[this.lbDiagrams.SelectedIndices.Count];
    this.lbDiagrams.SelectedIndices.CopyTo((Array) destination, 0);
    Array.Sort<int>(destination);
    int[] numArray = new int[destination.Length];
    for (int index = 0; index < destination.Length; ++index)
      numArray[index] = Math.Max(index, destination[index] - 1);
    for (int index = 0; index < numArray.Length; ++index)
    {
      if (numArray[index] != destination[index])
        Utility.Swap((IList) this._diagramIds, destination[index], numArray[index]);
    }
    this.RefreshFileList();
    this.lbDiagrams.ClearSelected();
    foreach (int num in numArray)
      this.lbDiagrams.SetSelected(num, true);
  }

  /// <summary>
  /// Each target is one slot lower, capped at count - n + rank, so a block at the bottom stays put.
  /// With 5 items, selection [3,4] gives [3,4] and nothing moves, while [1,4] gives [2,4] and only
  /// 1 moves. Pairs are processed from highest to lowest so a lower item never moves into a slot
  /// before the item above it has left.
  /// </summary>
  private void btnMoveDown_Click(object sender, EventArgs e)
  {
    int[] destination = new int[this.lbDiagrams.SelectedIndices.Count];
    this.lbDiagrams.SelectedIndices.CopyTo((Array) destination, 0);
    Array.Sort<int>(destination);
    int[] numArray = new int[destination.Length];
    int count = this.lbDiagrams.Items.Count;
    for (int index = 0; index < destination.Length; ++index)
      numArray[index] = Math.Min(count - destination.Length + index, destination[index] + 1);
    for (int index = numArray.Length - 1; index >= 0; --index)
    {
      if (numArray[index] != destination[index])
        Utility.Swap((IList) this._diagramIds, destination[index], numArray[index]);
    }
    this.RefreshFileList();
    this.lbDiagrams.ClearSelected();
    foreach (int num in numArray)
      this.lbDiagrams.SetSelected(num, true);
  }

  /// <summary>
  /// Tooltips are switched on or off live, and SavePreferences stores the choice as HideToolTips.
  /// </summary>
  private void chkShowToolTips_CheckedChanged(object sender, EventArgs e)
  {
    if (this.chkShowToolTips.Checked)
      this.toolTip1.Active = true;
    else
      this.toolTip1.Active = false;
  }

  private void btnHelp_Click(object sender, EventArgs e)
  {
    ErrorReporter.Instance.GetHelp(StringDecoder.DecodeString("\u00137;=?\u001F\"*5(."));
  }

  /// <summary>
  /// This uses the same help topic string as the help button, so F1 and the button open the same
  /// help.
  /// </summary>
  private void PngExportDialog_HelpRequested(object sender, HelpEventArgs hlpevent)
  {
    ErrorReporter.Instance.GetHelp(StringDecoder.DecodeString("\u00137;=?\u001F\"*5(."));
  }
}
