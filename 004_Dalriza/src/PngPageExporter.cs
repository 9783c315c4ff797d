/*
 * Renders each exported diagram's pages through a DiagramPrintController and saves every page
 * image as a PNG file in the output folder. BeginExport creates a hidden control whose Graphics,
 * scaled to hundredths of an inch, is used for measurement and is passed to the controller made by
 * CreatePrintController. BeginDiagramExport records a DiagramExport2 per diagram, and
 * EndDiagramExport finds it by id, writes the controller's preview pages and clears the
 * controller. EndExport and Dispose free the Graphics, and Dispose also frees the control.
 */
using System;
using System.Collections;
using System.Drawing;
using System.Drawing.Printing;
using System.IO;
using System.Windows.Forms;

public class PngPageExporter : DiagramExporterBase
{
  private string _outputFolder;
  /// <summary>
  /// Holds one DiagramExport2 per BeginDiagramExport call, in call order.
  /// </summary>
  private ArrayList _pagesInformation = new ArrayList();
  /// <summary>
  /// This control exists only to supply a Graphics. It is disposed in Dispose, not in EndExport.
  /// </summary>
  private Control _toRemove;
  private Graphics _measureGraphics;
  private DiagramExport2 _pageInfo;

  public PngPageExporter(string newOutputFolder)
  {
    this._outputFolder = newOutputFolder;
  }

  public override void BeginExport()
  {
    base.BeginExport();
    this._toRemove = new Control();
    this._toRemove.CreateControl();
    this._measureGraphics = this._toRemove.CreateGraphics();
    // An Inch unit with a 1/100 scale makes one unit equal 0.01 inch, matching the hundredths used
    // by System.Drawing.Printing margins and page sizes.
    this._measureGraphics.PageScale = 1f / 100f;
    this._measureGraphics.PageUnit = GraphicsUnit.Inch;
  }

  public override void BeginDiagramExport(
    PrintDocument doc,
    Guid diagramId,
    string diagramLabel,
    string diagramTitle,
    string diagramSubtitle,
    string diagramDescription,
    ref bool renderSurroundingText,
    ref bool renderCaption)
  {
    base.BeginDiagramExport(doc, diagramId, diagramLabel, diagramTitle, diagramSubtitle, diagramDescription, ref renderSurroundingText, ref renderCaption);
    DiagramExport2 pageInformation = new DiagramExport2(diagramId, diagramLabel, DiagramExport2.GetPaperSize(doc.DefaultPageSettings), doc.DefaultPageSettings.Margins, doc.DefaultPageSettings.Landscape);
    pageInformation.SetDiagramTitle(diagramTitle);
    pageInformation.SetDiagramSubtitle(diagramSubtitle);
    pageInformation.SetDiagramDescription(diagramDescription);
    // Only the first diagram recorded in this exporter's lifetime is flagged IsFirst.
    if (this._pagesInformation.Count == 0)
      pageInformation.IsFirst = true;
    this._pagesInformation.Add((object) pageInformation);
    this._pageInfo = pageInformation;
  }

  public override void AddDiagramTitleBeforeDiagram(
    Guid diagramId,
    string title,
    ContentLayout titleType)
  {
  }

  public override void AddDiagramDescriptionBeforeDiagram(
    Guid diagramId,
    string description,
    ContentLayout titleType)
  {
  }

  public override Graphics GetMeasurementGraphics() => this._measureGraphics;

  /// <summary>
  /// The measurement Graphics belongs to the exporter, so releasing it here does nothing. EndExport
  /// disposes it.
  /// </summary>
  public override void ReleaseMeasurementGraphics(Graphics graphics)
  {
  }

  public override void QueryPageSettings(
    int pageIndex,
    QueryPageSettingsEventArgs e,
    Size defaultPageSize,
    int defaultPageCount)
  {
    // The render area is set from the default page size and count before the base handling runs.
    this.GetPrintController().SetRenderArea(defaultPageSize, defaultPageCount);
    base.QueryPageSettings(pageIndex, e, defaultPageSize, defaultPageCount);
  }

  public override PrintPageEventArgs BeginDiagramPage(int pageIndex, PrintPageEventArgs e) => base.BeginDiagramPage(pageIndex, e);

  public override void EndDiagramExport(Guid diagramId)
  {
    base.EndDiagramExport(diagramId);
    // Without a controller, no files are written for this diagram.
    if (this.GetPrintController() == null)
      return;
    PreviewPageInfo[] pageInfo = this.GetPrintController().GetPreviewPageInfo();
    // BeginDiagramExport must already have run for this id. Otherwise FindDiagram returns null and
    // the label lookup below fails.
    DiagramExport2 pageInformation = this.FindDiagram(diagramId);
    this._pageInfo = pageInformation;
    int num = 1;
    foreach (PreviewPageInfo previewPageInfo in pageInfo)
    {
      // Pages are numbered from 1 for each diagram, producing "{label} Page {n}.png".
      // FileMode.Create overwrites an existing file with the same name.
      string fileName = string.Format("{0} Page {1}.png", (object) pageInformation.GetDiagramLabel().Replace(StringDecoder.DecodeString("``"), StringDecoder.DecodeString("\u0005")), (object) num);
      string filename = Path.Combine(this.OutputFolder, fileName);
      FileStream fileStream1 = new FileStream(filename, FileMode.Create, FileAccess.ReadWrite, FileShare.None);
      try
      {
        FileStream fileStream2 = fileStream1;
        previewPageInfo.Image.Save((Stream) fileStream2, System.Drawing.Imaging.ImageFormat.Png);
      }
      finally
      {
        fileStream1.Close();
      }
      ++num;
    }
    // Clearing the controller after releasing its pages keeps Dispose from releasing them a second
    // time.
    this.GetPrintController().ReleasePreviewPages();
    this.SetPrintController((PrintController) null);
  }

  public override void EndExport()
  {
    base.EndExport();
    if (this._measureGraphics == null)
      return;
    this._measureGraphics.Dispose();
    this._measureGraphics = (Graphics) null;
  }

  /// <summary>
  /// Each resource is nulled after disposal, so a later EndExport or a repeated Dispose skips it.
  /// </summary>
  public override void Dispose()
  {
    if (this._measureGraphics != null)
    {
      this._measureGraphics.Dispose();
      this._measureGraphics = (Graphics) null;
    }
    if (this._toRemove != null)
    {
      this._toRemove.Dispose();
      this._toRemove = (Control) null;
    }
    if (this.GetPrintController() != null)
    {
      this.GetPrintController().ReleasePreviewPages();
      this.SetPrintController((PrintController) null);
    }
    base.Dispose();
  }

  /// <summary>
  /// This is a linear search that returns the first record with a matching id, or null if there is
  /// none.
  /// </summary>
  protected DiagramExport2 FindDiagram(Guid diagramId)
  {
    foreach (DiagramExport2 pageInformation in this._pagesInformation)
    {
      if (pageInformation.DiagramId.Equals((object) diagramId))
        return pageInformation;
    }
    return (DiagramExport2) null;
  }

  protected override PrintController CreatePrintController() => (PrintController) new DiagramPrintController(this._measureGraphics, true);

  public string OutputFolder
  {
    get => this._outputFolder;
    set => this._outputFolder = value;
  }

  protected DiagramPrintController GetPrintController() => (DiagramPrintController) this.PrintController;
}
