/// <summary>
/// Turns numeric class ids into display strings and declares the contracts, enums and delegates
/// shared by the sequence-diagram editor. GetDisplayName picks one encoded literal per id and
/// passes it to StringDecoder.DecodeString, which reverses a per-character XOR and interns the
/// result; that pool is the only state the two share. The interfaces describe roles that other
/// types implement: drag handling, staged diagram export, classifier name lists, the diagram view,
/// scrolling, find and replace. The long-based Commands enum places each command at a base value
/// plus an offset, and the remaining enums hold appearance, layout and option choices. The
/// delegates at the end fix the event signatures for element notifications.
/// </summary>
public class ClassNameLookup
{
    /// <summary>
    /// Returns null for ids outside 1..28 and for the two in-range ids that have no case, so
    /// callers must be ready for null. Each successful result comes from a single DecodeString call
    /// on a literal, so equal results share one interned instance.
    /// </summary>
    public static string GetDisplayName(long classId)
    {
        long id;
        id = classId;
        // This guard keeps the later narrowing cast to int safe. An id of 0, a negative id or 29
        // skips the switch and goes straight to the null return.
        if ((((id <= 28L)) && (id >= 1L)))
        {
            // Subtracting 1 makes the cases zero-based. For example, id 6 becomes case 5 and id 1
            // becomes case 0. Cases 7 and 14 are absent, so ids 8 and 15 fall out of the switch
            // and return null.
            switch ((int)(id - 1L))
            {

                // Case 5 handles id 6. Every branch decodes its own literal on each call instead
                // of caching it, and interning then hands back the pooled instance.
                case (int)5L:
                    return StringDecoder.DecodeString("\u001b9.354\u001f6?7?4.");

                case (int)9L:
                    return StringDecoder.DecodeString("\t9?4;(35\u00199;)?\u001f6?7?4.");

                case (int)6L:
                    return StringDecoder.DecodeString("\u00186591\u001f6?7?4.");

                case (int)17L:
                    return StringDecoder.DecodeString("\u001f6)?\u00186591\u001f6?7?4.");

                case (int)11L:
                    return StringDecoder.DecodeString("\u001c65-\u00145.?\u001f6?7?4.");

                case (int)13L:
                    return StringDecoder.DecodeString("\u001d(5/*\u001f6?7?4.");

                case (int)0L:
                    return StringDecoder.DecodeString("\u001580?9.\u001f6?7?4.");

                case (int)12L:
                    return StringDecoder.DecodeString("\u001b9.5(\u001f6?7?4.");

                case (int)18L:
                    return StringDecoder.DecodeString("\u000f43.\u001f6?7?4.");

                case (int)2L:
                    // Cases 2, 1, 3, 16, 24 and 25 (ids 3, 2, 4, 17, 25 and 26) pass identical
                    // literals. All six ids therefore return the same interned string, so
                    // reference comparison between them also succeeds.
                    return StringDecoder.DecodeString("\u0017?));=?\u001f6?7?4.)");

                case (int)1L:
                    return StringDecoder.DecodeString("\u0017?));=?\u001f6?7?4.)");

                case (int)3L:
                    return StringDecoder.DecodeString("\u0017?));=?\u001f6?7?4.)");

                case (int)16L:
                    return StringDecoder.DecodeString("\u0017?));=?\u001f6?7?4.)");

                case (int)8L:
                    return StringDecoder.DecodeString("\t9?4;(35\t.;(.\u001f6?7?4");

                case (int)10L:
                    return StringDecoder.DecodeString("\t9?4;(35\u001f4>\u001f6?7?4.");

                case (int)4L:
                    return StringDecoder.DecodeString("\t.;.?\u001f6?7?4.");

                case (int)19L:
                    return StringDecoder.DecodeString("\t.?;>#\t.;.?\u001f6?7?4.");

                case (int)15L:
                    return StringDecoder.DecodeString("\u001e3;=(;7\u0016341\u001f6?7?4.");

                case (int)20L:
                    return StringDecoder.DecodeString("\n;=?\u0018(?;1\u001f6?7?4.");

                case (int)21L:
                    return StringDecoder.DecodeString("\u000e37?(\t.;(.\u001f6?7?4.");

                case (int)22L:
                    return StringDecoder.DecodeString("\u000e37?(\t.5*\u001f6?7?4.");

                case (int)23L:
                    return StringDecoder.DecodeString("\u000e37?(\u001f\"*3(;.354\u001f6?7?4.");

                case (int)24L:
                    return StringDecoder.DecodeString("\u0017?));=?\u001f6?7?4.)");

                case (int)25L:
                    return StringDecoder.DecodeString("\u0017?));=?\u001f6?7?4.)");

                case (int)26L:
                    return StringDecoder.DecodeString("\u001e?).(5#\u001f6?7?4.");

                case (int)27L:
                    return StringDecoder.DecodeString("\t?*;(;.5(\u001f6?7?4.");
            }
        }
        // Reached for any id below 1 or above 28, and for ids 8 and 15 inside the range.
        return null;
    }
};
internal static class StringDecoder
{
    /// <summary>
    /// XOR with one fixed value is its own inverse: a char c becomes c ^ 0x5A, and applying the
    /// same step to the result gives c back. The same routine would therefore also produce the
    /// encoded form from plain text. A null argument throws at ToCharArray, because an instance
    /// method is called on it.
    /// </summary>
    internal static string DecodeString(string encoded)
    {
        char[] chars;
        int index;
        chars = encoded.ToCharArray();
        // Walking backward is only a loop style. Each character is transformed independently, so
        // the direction does not affect the result.
        for (index = chars.Length - 1; index >= 0; index--)
            chars[index] = (char)(chars[index] ^ '\u005a');
        // Interning makes repeated decodes of the same literal return one shared instance instead
        // of a new string each time.
        return string.Intern(new string(chars));
    }
};
/// <summary>
/// Contract for a pointer-drag interaction. Every call carries the current location and whether a
/// modifier key is held. Because it extends IDisposable, whoever creates a handler must dispose it
/// when the interaction finishes.
/// </summary>
public interface IDragDropHandler :
  System.IDisposable
{
    /// <summary>
    /// This is the only drag call here that returns a value. The bool reports the implementation's
    /// answer when the drag begins.
    /// </summary>
    bool StartDrag(System.Drawing.Point location, bool modifierPressed);
    void ContinueDrag(System.Drawing.Point location, bool modifierPressed);
    /// <summary>
    /// The cancelled flag lets one EndDrag call report both a completed drop and an aborted one, so
    /// implementations must check it before applying any drop.
    /// </summary>
    void EndDrag(System.Drawing.Point location, bool modifierPressed, bool cancelled);
    /// <summary>
    /// This is a separate notification from EndDrag, for the case where input ended without any
    /// drag taking place.
    /// </summary>
    void NoDragPerformed();
    void ControlStateChanged(bool active);
    /// <summary>
    /// Implementations paint their drag feedback onto the Graphics supplied by the caller. They do
    /// not obtain a Graphics themselves.
    /// </summary>
    void Draw(System.Drawing.Graphics graphics);
};
/// <summary>
/// Staged export sink built on System.Drawing.Printing. The member names pair each Begin call with
/// an End or Complete call, for the table of contents, the diagram set, each diagram, each page and
/// each documentation block. Implementations own their own resources, since the interface extends
/// IDisposable.
/// </summary>
public interface IDiagramExporter :
  System.IDisposable
{
    void BeginExport();
    void EndExport();
    void BeginTOC();
    void AddTOCEntry(System.Guid diagramId, string title, string path, string description);
    void EndTOC();
    void BeginDiagrams();
    /// <summary>
    /// The noteCount parameter announces how many AddDiagramHeaderDocumentationNote calls are
    /// expected before CompleteDiagramHeaderDocumentation for the same diagram id.
    /// </summary>
    void BeginDiagramHeaderDocumentation(System.Guid diagramId, int noteCount);
    void AddDiagramHeaderDocumentationNote(string title, string text, int level);
    void CompleteDiagramHeaderDocumentation(System.Guid diagramId);
    /// <summary>
    /// printTitle and printDescription are passed by ref, so an implementation can change the
    /// caller's flags. Callers must read them again after this call returns.
    /// </summary>
    void BeginDiagramExport(System.Drawing.Printing.PrintDocument document, System.Guid diagramId, string title, string name, string description, string path, ref bool printTitle, ref bool printDescription);
    /// <summary>
    /// The ContentLayout argument carries placement information for text written ahead of the
    /// diagram image. AddDiagramDescriptionBeforeDiagram follows the same shape for the
    /// description.
    /// </summary>
    void AddDiagramTitleBeforeDiagram(System.Guid diagramId, string title, ContentLayout layout);
    void AddDiagramDescriptionBeforeDiagram(System.Guid diagramId, string description, ContentLayout layout);
    /// <summary>
    /// Paired with ReleaseMeasurementGraphics: every Graphics obtained for text measurement is
    /// handed back through that method rather than disposed directly.
    /// </summary>
    System.Drawing.Graphics GetMeasurementGraphics();
    void ReleaseMeasurementGraphics(System.Drawing.Graphics graphics);
    /// <summary>
    /// Exposes the System.Drawing.Printing controller that the exporter provides for driving the
    /// print pipeline.
    /// </summary>
    System.Drawing.Printing.PrintController PrintController
    {
        get;
    }
    /// <summary>
    /// Computes a page size from the page settings, the diagram size, the scale factor and the
    /// margins. The result feeds the page count reported through SetDiagramPageCount.
    /// </summary>
    System.Drawing.Size GetPageSize(System.Drawing.Printing.PageSettings pageSettings, System.Drawing.Size diagramSize, System.Drawing.SizeF scale, System.Drawing.Size margins);
    /// <summary>
    /// Reports the page grid in both directions, so a diagram wider than one page can span several
    /// horizontal pages.
    /// </summary>
    void SetDiagramPageCount(int horizontalPages, int verticalPages);
    void QueryPageSettings(int pageIndex, System.Drawing.Printing.QueryPageSettingsEventArgs e, System.Drawing.Size pageSize, int pageCount);

    /// <summary>
    /// This is a CancelEventHandler, so subscribers can set Cancel on the event args to stop a page
    /// being exported.
    /// </summary>
    event System.ComponentModel.CancelEventHandler ExportingDiagramPage;
    /// <summary>
    /// Returns a PrintPageEventArgs instead of changing the one it receives, so callers should draw
    /// with the returned object.
    /// </summary>
    System.Drawing.Printing.PrintPageEventArgs BeginDiagramPage(int pageIndex, System.Drawing.Printing.PrintPageEventArgs e);
    /// <summary>
    /// The lastPage flag lets the implementation finish its page handling differently for the final
    /// page of a diagram.
    /// </summary>
    void EndDiagramPage(bool lastPage);
    void EndDiagramExport(System.Guid diagramId);
    /// <summary>
    /// The newPage argument asks whether the documentation should start on a fresh page. The
    /// noteCount argument counts the AddDiagramDocumentationNote calls that follow.
    /// </summary>
    void BeginDiagramDocumentation(System.Guid diagramId, int noteCount, bool newPage);
    void AddDiagramDocumentationNote(string title, string text, int level);
    void CompleteDiagramDocumentation(System.Guid diagramId);
    void EndDiagrams();
    /// <summary>
    /// This is read-only for callers, and whatever cancellation the implementation records becomes
    /// visible here.
    /// </summary>
    bool Cancelled
    {
        get;
    }
    int PageCount
    {
        get;
    }
    int CurrentPage
    {
        get;
    }
    /// <summary>
    /// Read-only flag through which the exporter tells the renderer whether display correction
    /// applies to its output.
    /// </summary>
    bool PerformDisplayCorrection
    {
        get;
    }
    /// <summary>
    /// The only settable member of the exporter. The value is one of the two
    /// DiagramImageExportFormat members.
    /// </summary>
    Dalriza.SDB.DiagramExport.DiagramImageExportFormat ImageExportFormat
    {
        get;
        set;
    }
};
/// <summary>
/// A named, Guid-identified entity that collects name lists for suggestion and reuse. Its six
/// groups of lists line up with the six ClassifierItemType members.
/// </summary>
public interface IClassifier
{
    string ClassifierName
    {
        get;
    }
    System.Guid ClassifierId
    {
        get;
    }
    /// <summary>
    /// Settable, and it matches the temporary argument of
    /// IClassifierRepository.CreateNewClassifier, so a classifier can be created as temporary and
    /// changed later.
    /// </summary>
    bool Temporary
    {
        get;
        set;
    }
    bool Matches(IClassifier other);
    /// <summary>
    /// Message names and message attribute names are kept per target classifier. States, actions,
    /// block texts and timers are kept per classifier only.
    /// </summary>
    string[] GetMessageNames(IClassifier target);
    /// <summary>
    /// Each Get method returns an array and each Add method takes one value, so callers that add
    /// while looping should take a fresh Get afterward.
    /// </summary>
    void AddMessageName(string name, IClassifier target);
    string[] GetMessageAttributeNames(IClassifier target);
    void AddMessageAttributeName(string name, IClassifier target);
    string[] GetStateNames();
    void AddStateName(string name);
    string[] GetActionNames();
    void AddActionName(string name);
    string[] GetBlockTexts();
    void AddBlockText(string text);
    string[] GetTimerNames();
    void AddTimerName(string name);
};
/// <summary>
/// Gives an element UI access to its header and body parts. It also routes link notifications and
/// finds the UI that represents a given model element.
/// </summary>
public interface IDiagramElementUI
{
    ElementGroupUI HeaderUI
    {
        get;
    }
    BodyElementUI BodyUI
    {
        get;
    }
    /// <summary>
    /// The action is Enter, Click or Leave from DiagramLinkAction, so one method receives the whole
    /// hover-and-click sequence.
    /// </summary>
    void LinkStatusChanged(DiagramElementUI elementUI, Dalriza.SDB.Diagram.DiagramLinkAction action);
    DiagramElementUI GetMatchingElementUI(DiagramElement element);
    bool DisplayElementDocumentationDataTips
    {
        get;
    }
};
/// <summary>
/// Adds body-specific drop information to IDragDropHandler. Listing IDisposable again has no
/// effect, because it is already inherited through IDragDropHandler.
/// </summary>
public interface IBodyDragHandler : IDragDropHandler,
  System.IDisposable
{
    /// <summary>
    /// The only settable member here, so the caller can turn off the insertion marker while the
    /// handler keeps tracking the drop target.
    /// </summary>
    bool HideInsertionPosition
    {
        get;
        set;
    }
    /// <summary>
    /// Exposes the DropTarget computed during the drag, for use when the drag ends.
    /// </summary>
    DropTarget DropLocation
    {
        get;
    }
    bool ShowFlowDropGuide
    {
        get;
    }
    bool IsBodyElementDrag
    {
        get;
    }
};
/// <summary>
/// The ModelUpdateEventType argument picks what kind of update event, if any, the change raises.
/// None marks the object dirty without an event.
/// </summary>
public interface IDirtyable
{
    void SetDirty(Dalriza.SDB.ModelUpdateEventType eventType);
};
public interface IAppearanceResolver
{
    /// <summary>
    /// Returns nothing. Results are written into the AppearanceSettings instance passed in, so
    /// callers supply the object to be filled.
    /// </summary>
    void ResolveAppearance(string name, AppearanceSettings settings);
};
/// <summary>
/// The services an element UI needs from its hosting view: creating child UIs, unit scaling,
/// Graphics and font handling, colours, and the view rectangle.
/// </summary>
public interface IDiagramView
{
    /// <summary>
    /// There are two creation paths: one from an existing Element2, the other from an element type
    /// name. Both attach the new LayoutElement under the given parent.
    /// </summary>
    LayoutElement CreateElementUI(Element2 element, LayoutElement parent);
    LayoutElement CreateElementUI(string elementType, LayoutElement parent);
    DocumentInfoBase Diagram
    {
        get;
        set;
    }
    bool ShowReferenceIndicators
    {
        get;
    }
    /// <summary>
    /// The two PerformDUScaling overloads convert in opposite directions between Colour and int.
    /// The horizontal flag lets each axis be scaled separately.
    /// </summary>
    int PerformDUScaling(Colour value, bool horizontal);
    Colour PerformDUScaling(int value, bool horizontal);
    /// <summary>
    /// Paired with ReleaseGraphics, so every Graphics obtained from the view is handed back through
    /// the view.
    /// </summary>
    System.Drawing.Graphics GetGraphics();
    void ReleaseGraphics(System.Drawing.Graphics graphics);
    System.Drawing.Font DefaultDiagramFont
    {
        get;
        set;
    }
    /// <summary>
    /// Builds a font from family, size and style. GetSizeInPoints gives the reverse measurement for
    /// an existing font.
    /// </summary>
    System.Drawing.Font CreateDiagramFont(string familyName, float size, System.Drawing.FontStyle style);
    float GetSizeInPoints(System.Drawing.Font font);
    DiagramColor DiagramBackgroundColor
    {
        get;
    }
    bool IsElementUICut(LayoutElement elementUI);
    System.Drawing.Rectangle Rectangle
    {
        get;
        set;
    }
    /// <summary>
    /// Read-only, so an element UI can tell whether it is rendering for print or for screen.
    /// </summary>
    bool IsPrinting
    {
        get;
    }
};
/// <summary>
/// Scroll support driven by Infragistics UltraScrollBar controls. SetScrollInfo is called once per
/// axis, and ScrollInfoChanged signals when the scroll bars should be refreshed.
/// </summary>
public interface IScrollable
{
    void SetScrollInfo(bool horizontal, Infragistics.Win.UltraWinScrollBar.UltraScrollBar scrollBar);
    /// <summary>
    /// The horizontal and vertical scroll handlers take the standard Windows Forms ScrollEventArgs,
    /// so the scroll type and new value arrive unchanged from the control event.
    /// </summary>
    void PerformHorizontalScroll(System.Windows.Forms.ScrollEventArgs e);
    void PerformVerticalScroll(System.Windows.Forms.ScrollEventArgs e);

    event System.EventHandler ScrollInfoChanged;
};
/// <summary>
/// GetClassifierList returns an untyped ArrayList, so callers must cast each item themselves.
/// </summary>
public interface IClassifierRepository
{
    System.Collections.ArrayList GetClassifierList();
    /// <summary>
    /// Creates a classifier under a ModelNode parent. The temporary argument sets the initial value
    /// of IClassifier.Temporary.
    /// </summary>
    IClassifier CreateNewClassifier(string name, bool temporary, ModelNode parent);
};
public interface IFindTarget
{
    /// <summary>
    /// The findObject argument is typed as object, so what it holds depends on the node being
    /// searched.
    /// </summary>
    void SelectFindObject(ModelNode node, object findObject);
};
public interface IBlockSourceProvider
{
    /// <summary>
    /// A read-only source object typed as object, so consumers must cast it to the type they
    /// expect.
    /// </summary>
    object BlockSource
    {
        get;
    }
};
/// <summary>
/// CanReplace is a property while CanUndo is a method, so the undo check is evaluated each time it
/// is called.
/// </summary>
public interface IReplaceable
{
    bool CanReplace
    {
        get;
    }
    void Replace(string text);
    bool CanUndo();
    void Undo();
};
public interface IScenarioBraceLocator
{
    /// <summary>
    /// Returns an int position for the end of the scenario brace.
    /// </summary>
    int GetScenarioBraceEndLocation();
};
namespace Dalriza.SDB
{
    public enum Alpha
    {
        /// <summary>
        /// Default is the first member, so its value is 0 and an Alpha field that has never been
        /// set reads as Default. Most enums below follow the same pattern.
        /// </summary>
        [EnumDisplayName("Default")]
        Default,
        [EnumDisplayName("Opaque")]
        Opaque,
        [EnumDisplayName("Transparent")]
        Transparent,
        [EnumDisplayName("UseAlphaLevel")]
        UseAlphaLevel,
    };
    public enum CommandActionLevels
    {
        /// <summary>
        /// The values ascend, so a numeric comparison ranks Content below Structural below Model.
        /// </summary>
        Content = 1,
        Structural = 10,
        Model = 100,
    };
    /// <summary>
    /// Use the below enumeration as the base value for commands
    /// </summary>
    public enum CommandBase : long
    {
        /// <summary>
        /// Each Commands member is one of these bases plus a small offset. Reading the bases as
        /// decimal: File is 1, Edit 500, View 1000, Tools 4000, Window 5000, Help 6000, Diagram
        /// 20000, SequenceDiagram 21000 and Classifier 30000. The widest range used is
        /// SequenceDiagram's offsets 0 to 26, which end at 21026, well below 30000.
        /// </summary>
        File = 0x00000001,
        Edit = 0x000001f4,
        View = 0x000003e8,
        Tools = 0x00000fa0,
        Window = 0x00001388,
        Help = 0x00001770,
        Diagram = 0x00004e20,
        SequenceDiagram = 0x00005208,
        Classifier = 0x00007530,
    };

    /// <summary>
    /// Commands that are unique across the system
    /// </summary>
    public enum Commands : long
    {
        /// <summary>
        /// File starts at 1 rather than 0, so the file commands run from 1 up to
        /// FileOpenSampleDataFile at 16. That stays far below Edit's 500.
        /// </summary>
        [EnumDisplayName("FileOpenSystem")]
        FileOpenSystem = (long)CommandBase.File + 0,
        [EnumDisplayName("FileCloseSystem")]
        FileCloseSystem = (long)CommandBase.File + 1,
        [EnumDisplayName("FileNewItem")]
        FileNewItem = (long)CommandBase.File + 2,
        [EnumDisplayName("FileOpenItem")]
        FileOpenItem = (long)CommandBase.File + 3,
        [EnumDisplayName("FileNewFolder")]
        FileNewFolder = (long)CommandBase.File + 4,
        [EnumDisplayName("FileNewSequenceDiagram")]
        FileNewSequenceDiagram = (long)CommandBase.File + 5,
        [EnumDisplayName("FileNewClassifier")]
        FileNewClassifier = (long)CommandBase.File + 6,
        [EnumDisplayName("FileNewBlankSystem")]
        FileNewBlankSystem = (long)CommandBase.File + 7,
        [EnumDisplayName("FileExportToRTF")]
        FileExportToRTF = (long)CommandBase.File + 8,
        [EnumDisplayName("FileExportToPDF")]
        FileExportToPDF = (long)CommandBase.File + 9,
        [EnumDisplayName("FileImportFromSystem")]
        FileImportFromSystem = (long)CommandBase.File + 10,
        [EnumDisplayName("FilePrintDocumentation")]
        FilePrintDocumentation = (long)CommandBase.File + 11,
        [EnumDisplayName("FileRecentSystemsList")]
        FileRecentSystemsList = (long)CommandBase.File + 12,
        [EnumDisplayName("FileSaveSystemAs")]
        FileSaveSystemAs = (long)CommandBase.File + 13,
        [EnumDisplayName("FileExportToImage")]
        FileExportToImage = (long)CommandBase.File + 14,
        FileOpenSampleDataFile = (long)CommandBase.File + 15,

        /// <summary>
        /// The Edit commands run from 500 to 518.
        /// </summary>
        [EnumDisplayName("EditRename")]
        EditRename = (long)CommandBase.Edit + 0,
        [EnumDisplayName("EditIPMoveLeft")]
        EditIPMoveLeft = (long)CommandBase.Edit + 1,
        [EnumDisplayName("EditIPMoveRight")]
        EditIPMoveRight = (long)CommandBase.Edit + 2,
        [EnumDisplayName("EditIPMoveUp")]
        EditIPMoveUp = (long)CommandBase.Edit + 3,
        [EnumDisplayName("EditIPMoveDown")]
        EditIPMoveDown = (long)CommandBase.Edit + 4,
        [EnumDisplayName("EditIPMovePageUp")]
        EditIPMovePageUp = (long)CommandBase.Edit + 5,
        [EnumDisplayName("EditIPMovePageDown")]
        EditIPMovePageDown = (long)CommandBase.Edit + 6,
        [EnumDisplayName("EditIPMoveHome")]
        EditIPMoveHome = (long)CommandBase.Edit + 7,
        [EnumDisplayName("EditIPMoveEnd")]
        EditIPMoveEnd = (long)CommandBase.Edit + 8,

        /// <summary>
        /// Each Extend variant is its plain move plus 8, in the same order of Left, Right, Up,
        /// Down, PageUp, PageDown, Home and End. For example, EditIPMoveLeft is 501 and
        /// EditIPMoveLeftExtend is 509.
        /// </summary>
        [EnumDisplayName("EditIPMoveLeftExtend")]
        EditIPMoveLeftExtend = (long)CommandBase.Edit + 9,
        [EnumDisplayName("EditIPMoveRightExtend")]
        EditIPMoveRightExtend = (long)CommandBase.Edit + 10,
        [EnumDisplayName("EditIPMoveUpExtend")]
        EditIPMoveUpExtend = (long)CommandBase.Edit + 11,
        [EnumDisplayName("EditIPMoveDownExtend")]
        EditIPMoveDownExtend = (long)CommandBase.Edit + 12,
        [EnumDisplayName("EditIPMovePageUpExtend")]
        EditIPMovePageUpExtend = (long)CommandBase.Edit + 13,
        [EnumDisplayName("EditIPMovePageDownExtend")]
        EditIPMovePageDownExtend = (long)CommandBase.Edit + 14,
        [EnumDisplayName("EditIPMoveHomeExtend")]
        EditIPMoveHomeExtend = (long)CommandBase.Edit + 15,
        [EnumDisplayName("EditIPMoveEndExtend")]
        EditIPMoveEndExtend = (long)CommandBase.Edit + 16,
        [EnumDisplayName("EditFind")]
        EditFind = (long)CommandBase.Edit + 17,
        [EnumDisplayName("EditReplace")]
        EditReplace = (long)CommandBase.Edit + 18,

        /// <summary>
        /// The View commands run from 1000 to 1017. The zoom members are not in numeric zoom order:
        /// ViewZoom400 is 1004, followed by ViewZoom75 at 1005 and ViewZoom50 at 1006.
        /// </summary>
        [EnumDisplayName("ViewZoom100")]
        ViewZoom100 = (long)CommandBase.View + 0,
        [EnumDisplayName("ViewZoom125")]
        ViewZoom125 = (long)CommandBase.View + 1,
        [EnumDisplayName("ViewZoom150")]
        ViewZoom150 = (long)CommandBase.View + 2,
        [EnumDisplayName("ViewZoom200")]
        ViewZoom200 = (long)CommandBase.View + 3,
        [EnumDisplayName("ViewZoom400")]
        ViewZoom400 = (long)CommandBase.View + 4,
        [EnumDisplayName("ViewZoom75")]
        ViewZoom75 = (long)CommandBase.View + 5,
        [EnumDisplayName("ViewZoom50")]
        ViewZoom50 = (long)CommandBase.View + 6,
        [EnumDisplayName("ViewZoomPageWidth")]
        ViewZoomPageWidth = (long)CommandBase.View + 7,
        [EnumDisplayName("ViewZoomWholePage")]
        ViewZoomWholePage = (long)CommandBase.View + 8,
        [EnumDisplayName("ViewZoomCustom")]
        ViewZoomCustom = (long)CommandBase.View + 9,
        [EnumDisplayName("ViewDiagramExplorer")]
        ViewDiagramExplorer = (long)CommandBase.View + 10,
        [EnumDisplayName("ViewClassifierExplorer")]
        ViewClassifierExplorer = (long)CommandBase.View + 11,
        [EnumDisplayName("ViewZoomEditor")]
        ViewZoomEditor = (long)CommandBase.View + 12,
        [EnumDisplayName("ViewInputForm")]
        ViewInputForm = (long)CommandBase.View + 13,
        [EnumDisplayName("ViewHeaderScrollLock")]
        ViewHeaderScrollLock = (long)CommandBase.View + 14,
        [EnumDisplayName("ViewElementDocumentationTips")]
        ViewElementDocumentationTips = (long)CommandBase.View + 15,
        [EnumDisplayName("ViewZoomIn")]
        ViewZoomIn = (long)CommandBase.View + 16,
        [EnumDisplayName("ViewZoomOut")]
        ViewZoomOut = (long)CommandBase.View + 17,

        /// <summary>
        /// The Diagram commands run from 20000 to 20009, leaving room below SequenceDiagram's
        /// 21000.
        /// </summary>
        [EnumDisplayName("DiagramGroup")]
        DiagramGroup = (long)CommandBase.Diagram + 0,
        [EnumDisplayName("DiagramUngroup")]
        DiagramUngroup = (long)CommandBase.Diagram + 1,
        [EnumDisplayName("DiagramChangeElementType")]
        DiagramChangeElementType = (long)CommandBase.Diagram + 2,
        [EnumDisplayName("DiagramProperties")]
        DiagramProperties = (long)CommandBase.Diagram + 3,
        [EnumDisplayName("DiagramScaleCustom")]
        DiagramScaleCustom = (long)CommandBase.Diagram + 4,
        [EnumDisplayName("DiagramScaleToPageWidth")]
        DiagramScaleToPageWidth = (long)CommandBase.Diagram + 5,
        [EnumDisplayName("DiagramScaleToWholePage")]
        DiagramScaleToWholePage = (long)CommandBase.Diagram + 6,
        [EnumDisplayName("DiagramScaleToNormal")]
        DiagramScaleToNormal = (long)CommandBase.Diagram + 7,
        [EnumDisplayName("DiagramBringToFront")]
        DiagramBringToFront = (long)CommandBase.Diagram + 8,
        [EnumDisplayName("DiagramSendToBack")]
        DiagramSendToBack = (long)CommandBase.Diagram + 9,

        /// <summary>
        /// The sequence-diagram commands run from 21000 to 21026.
        /// </summary>
        [EnumDisplayName("SequenceDiagramNextFreeNote")]
        SequenceDiagramNextFreeNote = (long)CommandBase.SequenceDiagram + 0,
        [EnumDisplayName("SequenceDiagramPreviousFreeNote")]
        SequenceDiagramPreviousFreeNote = (long)CommandBase.SequenceDiagram + 1,
        [EnumDisplayName("SequenceDiagramFreeNoteResetSize")]
        SequenceDiagramFreeNoteResetSize = (long)CommandBase.SequenceDiagram + 2,
        [EnumDisplayName("SequenceDiagramFreeNoteSetAnchor")]
        SequenceDiagramFreeNoteSetAnchor = (long)CommandBase.SequenceDiagram + 3,
        [EnumDisplayName("SequenceDiagramFreeNoteInsert")]
        SequenceDiagramFreeNoteInsert = (long)CommandBase.SequenceDiagram + 4,
        [EnumDisplayName("SequenceDiagramAddReturnMessage")]
        SequenceDiagramAddReturnMessage = (long)CommandBase.SequenceDiagram + 5,
        [EnumDisplayName("SequenceDiagramAddCallMessage")]
        SequenceDiagramAddCallMessage = (long)CommandBase.SequenceDiagram + 6,
        [EnumDisplayName("SequenceDiagramAddMessage")]
        SequenceDiagramAddMessage = (long)CommandBase.SequenceDiagram + 7,
        [EnumDisplayName("SequenceDiagramAddAsynchronousMessage")]
        SequenceDiagramAddAsynchronousMessage = (long)CommandBase.SequenceDiagram + 8,
        [EnumDisplayName("SequenceDiagramAddAction")]
        SequenceDiagramAddAction = (long)CommandBase.SequenceDiagram + 9,
        [EnumDisplayName("SequenceDiagramAddState")]
        SequenceDiagramAddState = (long)CommandBase.SequenceDiagram + 10,
        [EnumDisplayName("SequenceDiagramAddFlowNote")]
        SequenceDiagramAddFlowNote = (long)CommandBase.SequenceDiagram + 11,
        [EnumDisplayName("SequenceDiagramAddSteadyState")]
        SequenceDiagramAddSteadyState = (long)CommandBase.SequenceDiagram + 12,
        [EnumDisplayName("SequenceDiagramAddSubDiagram")]
        SequenceDiagramAddSubDiagram = (long)CommandBase.SequenceDiagram + 13,
        [EnumDisplayName("SequenceDiagramAddBlock")]
        SequenceDiagramAddBlock = (long)CommandBase.SequenceDiagram + 14,
        [EnumDisplayName("SequenceDiagramAddElseBlock")]
        SequenceDiagramAddElseBlock = (long)CommandBase.SequenceDiagram + 15,
        [EnumDisplayName("SequenceDiagramAddBlockEnd")]
        SequenceDiagramAddBlockEnd = (long)CommandBase.SequenceDiagram + 16,
        [EnumDisplayName("SequenceDiagramAddScenarioStart")]
        SequenceDiagramAddScenarioStart = (long)CommandBase.SequenceDiagram + 17,
        [EnumDisplayName("SequenceDiagramAddScenarioCase")]
        SequenceDiagramAddScenarioCase = (long)CommandBase.SequenceDiagram + 18,
        [EnumDisplayName("SequenceDiagramAddScenarioEnd")]
        SequenceDiagramAddScenarioEnd = (long)CommandBase.SequenceDiagram + 19,
        [EnumDisplayName("SequenceDiagramAddTimerStart")]
        SequenceDiagramAddTimerStart = (long)CommandBase.SequenceDiagram + 20,
        [EnumDisplayName("SequenceDiagramAddTimerStop")]
        SequenceDiagramAddTimerStop = (long)CommandBase.SequenceDiagram + 21,
        [EnumDisplayName("SequenceDiagramAddTimerExpiration")]
        SequenceDiagramAddTimerExpiration = (long)CommandBase.SequenceDiagram + 22,
        [EnumDisplayName("SequenceDiagramAddCreateMessage")]
        SequenceDiagramAddCreateMessage = (long)CommandBase.SequenceDiagram + 23,
        [EnumDisplayName("SequenceDiagramAddDestroyMessage")]
        SequenceDiagramAddDestroyMessage = (long)CommandBase.SequenceDiagram + 24,
        [EnumDisplayName("SequenceDiagramAddDestroyElement")]
        SequenceDiagramAddDestroyElement = (long)CommandBase.SequenceDiagram + 25,
        [EnumDisplayName("SequenceDiagramEditDocumentation")]
        SequenceDiagramEditDocumentation = (long)CommandBase.SequenceDiagram + 26,

        [EnumDisplayName("ClassifierToolsImportFromDiagrams")]
        ClassifierToolsImportFromDiagrams = (long)CommandBase.Classifier + 0,

        /// <summary>
        /// Help starts at 6000, and these offsets run from 0 to 5 (6000 to 6005).
        /// </summary>
        [EnumDisplayName("HelpSendFeedback")]
        HelpSendFeedback = (long)CommandBase.Help + 0,
        HelpBuyItNow = (long)CommandBase.Help + 1,
        HelpTellAFriend = (long)CommandBase.Help + 2,
        HelpUserSurvey = (long)CommandBase.Help + 3,
        HelpGettingStarted = (long)CommandBase.Help + 4,
        HelpEnableLogging = (long)CommandBase.Help + 5,

        // Built-in document UI XP commands
        [EnumDisplayName("FileOpen")]
        FileOpen = 0x100000000 + 1,
        /// <summary>
        /// 0x100000000 is 4294967296, so every value from here on needs more than 32 bits, which
        /// the long base type allows. That high bit also keeps these values apart from the
        /// base-plus-offset commands above. Among the first three, FileOpen is 0x100000001,
        /// FileClose 0x100000002 and FileSave 0x100000003, declared out of numeric order.
        /// </summary>
        [EnumDisplayName("FileSave")]
        FileSave = 0x100000003,
        [EnumDisplayName("FileClose")]
        FileClose = 0x100000002,
        /// <summary>
        /// 0x100000004 plus 1 to 4 gives FilePageSetup through FileExit, at 0x100000005 to
        /// 0x100000008.
        /// </summary>
        [EnumDisplayName("FilePageSetup")]
        FilePageSetup = 0x100000004 + 1,
        [EnumDisplayName("FilePrintPreview")]
        FilePrintPreview = 0x100000004 + 2,
        [EnumDisplayName("FilePrint")]
        FilePrint = 0x100000004 + 3,
        [EnumDisplayName("FileExit")]
        FileExit = 0x100000004 + 4,

        /// <summary>
        /// 0x2710 is 10000. The offsets run from 0 to 6, and EditSelectAll jumps to 9.
        /// </summary>
        [EnumDisplayName("EditUndo")]
        EditUndo = 0x100002710 + 0,
        [EnumDisplayName("EditRedo")]
        EditRedo = 0x100002710 + 1,
        [EnumDisplayName("EditCut")]
        EditCut = 0x100002710 + 2,
        [EnumDisplayName("EditCopy")]
        EditCopy = 0x100002710 + 3,
        [EnumDisplayName("EditPaste")]
        EditPaste = 0x100002710 + 4,
        [EnumDisplayName("EditClear")]
        EditClear = 0x100002710 + 5,
        [EnumDisplayName("EditDelete")]
        EditDelete = 0x100002710 + 6,
        [EnumDisplayName("EditSelectAll")]
        EditSelectAll = 0x100002710 + 9,

        /// <summary>
        /// 0x4e20 is 20000 above the 2^32 bit, giving backward at +0 and forward at +1.
        /// </summary>
        [EnumDisplayName("ViewNavigateBackward")]
        ViewNavigateBackward = 0x100004e20 + 0,
        [EnumDisplayName("ViewNavigateForward")]
        ViewNavigateForward = 0x100004e20 + 1,

        /// <summary>
        /// 0x9c40 is 40000, so the three IF commands are 40000 to 40002 above the 2^32 bit.
        /// </summary>
        [EnumDisplayName("IFCommit")]
        IFCommit = 0x0100009c40,
        [EnumDisplayName("IFCommitAndClose")]
        IFCommitAndClose = 0x0100009c41,
        [EnumDisplayName("IFClose")]
        IFClose = 0x0100009c42,

        /// <summary>
        /// 0xea60 is 60000, so the window commands are 60000 to 60002 above the 2^32 bit.
        /// </summary>
        [EnumDisplayName("WindowNewApplicationWindow")]
        WindowNewApplicationWindow = 0x010000ea60,
        [EnumDisplayName("WindowNewWindow")]
        WindowNewWindow = 0x010000ea61,
        [EnumDisplayName("WindowMDIWindowList")]
        WindowMDIWindowList = 0x010000ea62,

        /// <summary>
        /// 0x15f90 is 90000. Options is 90000, Customize is 90001 and CustomizeKeyboard is 90002,
        /// so the declaration order differs from the numeric order.
        /// </summary>
        [EnumDisplayName("ToolsOptions")]
        ToolsOptions = 0x0100015f90,
        [EnumDisplayName("ToolsCustomizeKeyboard")]
        ToolsCustomizeKeyboard = 0x0100015f92,
        [EnumDisplayName("ToolsCustomize")]
        ToolsCustomize = 0x0100015f91,

        /// <summary>
        /// 0xc350 is 50000, so the built-in help commands run from 50000 to 50005 above the 2^32
        /// bit.
        /// </summary>
        [EnumDisplayName("HelpHelp")]
        HelpHelp = 0x010000c350,
        [EnumDisplayName("HelpContents")]
        HelpContents = 0x010000c351,
        [EnumDisplayName("HelpIndex")]
        HelpIndex = 0x010000c352,
        [EnumDisplayName("HelpSearch")]
        HelpSearch = 0x010000c353,
        [EnumDisplayName("HelpAbout")]
        HelpAbout = 0x010000c354,

        /// <summary>
        /// The attribute text differs from the member name, so code that matches by display name
        /// and code that matches by member name will not agree for this member.
        /// </summary>
        [EnumDisplayName("HelpRegistration")]
        HelpGomo = 0x010000c355,
    }

    /// <summary>
    /// The names mirror System.Drawing.Drawing2D.DashStyle with Default added, but the numbers do
    /// not match that enum: there Solid is 0, here it is 6. Converting between them needs a
    /// mapping, not a cast.
    /// </summary>
    public enum DefaultableDashStyle
    {
        [EnumDisplayName("Default")]
        Default,
        [EnumDisplayName("Custom")]
        Custom,
        [EnumDisplayName("Dash")]
        Dash,
        [EnumDisplayName("DashDot")]
        DashDot,
        [EnumDisplayName("DashDotDot")]
        DashDotDot,
        [EnumDisplayName("Dot")]
        Dot,
        [EnumDisplayName("Solid")]
        Solid
    };

    /// <summary>
    /// As with the dash style, the numbers differ from System.Drawing.Drawing2D.PenAlignment, where
    /// Center is 0 and Outset is 2. Here Center is 1 and Outset is 4, so a direct cast picks the
    /// wrong alignment.
    /// </summary>
    public enum DefaultablePenAlignment
    {
        [EnumDisplayName("Default")]
        Default,
        [EnumDisplayName("Center")]
        Center,
        [EnumDisplayName("Inset")]
        Inset,
        [EnumDisplayName("Left")]
        Left,
        [EnumDisplayName("Outset")]
        Outset,
        [EnumDisplayName("Right")]
        Right
    };

    /// <summary>
    /// The different sizes for end point decorations
    /// </summary>
    public enum EndPointSize
    {
        /// <summary>
        /// After Default at 0, the sizes ascend from VerySmall at 1 to Collosal at 7, so the
        /// numeric order matches size order.
        /// </summary>
        [EnumDisplayName("Default")]
        Default,
        [EnumDisplayName("VerySmall")]
        VerySmall,
        [EnumDisplayName("Small")]
        Small,
        [EnumDisplayName("Medium")]
        Medium,
        [EnumDisplayName("Large")]
        Large,
        [EnumDisplayName("ExtraLarge")]
        ExtraLarge,
        [EnumDisplayName("Jumbo")]
        Jumbo,
        [EnumDisplayName("Collosal")]
        Collosal
    };

    /// <summary>
    /// The different styles for end point decorations
    /// </summary>
    public enum EndPointStyle
    {
        [EnumDisplayName("Default ")]
        Default,
        // Used for messages only
        [EnumDisplayName("None")]
        None,
        /// <summary>
        /// The comment groups inside this enum only mark intended use. The values stay one running
        /// sequence from Default at 0 through CompositeL3.
        /// </summary>
        [EnumDisplayName("Flat")]
        Flat,
        [EnumDisplayName("Asynchronous")]
        Asynchronous,
        [EnumDisplayName("Full")]
        Full,
        [EnumDisplayName("Hollow")]
        Hollow,
        [EnumDisplayName("ProcedureCall")]
        ProcedureCall,
        // Used for control temporal transitions only
        [EnumDisplayName("FullRoundedIn")]
        FullRoundedIn,
        [EnumDisplayName("FullRoundedOut")]
        FullRoundedOut,
        [EnumDisplayName("HollowRoundedIn")]
        HollowRoundedIn,
        [EnumDisplayName("HollowRoundedOut")]
        HollowRoundedOut,
        // Used for note attachments only
        [EnumDisplayName("Curvy")]
        Curvy,
        [EnumDisplayName("FullCurvy")]
        FullCurvy,
        [EnumDisplayName("HollowCurvy")]
        HollowCurvy,
        // Used for link decorations only
        [EnumDisplayName("Contains")]
        Contains,
        [EnumDisplayName("Square")]
        Square,
        [EnumDisplayName("Interface")]
        Interface,
        [EnumDisplayName("HollowSquare")]
        HollowSquare,
        [EnumDisplayName("Generalization")]
        Generalization,
        [EnumDisplayName("Composite")]
        Composite,
        [EnumDisplayName("CompositeQualifier")]
        CompositeQualifier,
        [EnumDisplayName("Shared")]
        Shared,
        [EnumDisplayName("Qualifier")]
        Qualifier,
        [EnumDisplayName("InterfaceL1")]
        InterfaceL1,
        [EnumDisplayName("InterfaceL2")]
        InterfaceL2,
        [EnumDisplayName("InterfaceL3")]
        InterfaceL3,
        [EnumDisplayName("CompositeL1")]
        CompositeL1,
        [EnumDisplayName("CompositeL2")]
        CompositeL2,
        [EnumDisplayName("CompositeL3")]
        CompositeL3
    };
    /// <summary>
    /// Default takes 0, so Near, Center and Far are 1 to 3. These are one higher than the matching
    /// System.Drawing.StringAlignment values of 0 to 2, so a direct cast picks the wrong alignment.
    /// </summary>
    public enum HAlign
    {
        [EnumDisplayName("Default")]
        Default,
        [EnumDisplayName("Near")]
        Near,
        [EnumDisplayName("Center")]
        Center,
        [EnumDisplayName("Far")]
        Far
    };
    /// <summary>
    /// Use the below enumeration to indicate if the model generated an update event when
    /// it is making changes (that's more general).  Use SetDirty() on the model
    /// to cause an event.
    /// </summary>
    public enum ModelUpdateEventType
    {
        /// <summary>
        /// The values are 0 to 4. They do not match CommandActionLevels (1, 10, 100), even though
        /// ContentChange, StructuralChange and ModelChange share those names, so converting between
        /// the two needs a mapping.
        /// </summary>
        None,            // No event will be generated

        ContentChange,   // No structure of the diagrams is different, just content (e.g.,
                         // text was changed)

        StructuralChange,// The structure of the model was changed (e.g., elements were
                         // added or reordered)

        ModelChange,     // A model wide update was generated (e.g., reset symbol)

        InitialUpdate    // Reserved for system use; don't use yourself
    }
    /// <summary>
    /// The below enum is used to determine the current active context.  The context changes
    /// inform active components what commands they should process (if any).
    /// </summary>
    public enum SDBContext : long
    {
        /// <summary>
        /// Main starts at 1, so no member of this enum is 0.
        /// </summary>
        Main = 0x01,
        SequenceDiagram = 0x02,   // The active context is a sequence diagram
        ClassifierPropertiesForm = 0x03,
        /// <summary>
        /// 0x100000004 plus 16 is 0x100000014, a value above 32 bits that relies on the long base
        /// type.
        /// </summary>
        StandardInformationForm = 0x100000004 + 16,
    };
    /// <summary>
    /// The attribute text for Default carries a trailing space, so any exact match against the
    /// display text must include it.
    /// </summary>
    public enum TextBoxStyle
    {
        [EnumDisplayName("Default ")]
        Default,
        [EnumDisplayName("Rectangle")]
        Rectangle,
        [EnumDisplayName("RoundedRectangle")]
        RoundedRectangle,
        [EnumDisplayName("None")]
        None
    };
    public enum TextWrappingStyle
    {
        /// <summary>
        /// Default is 0, followed by Aggressive at 1 and Passive at 2.
        /// </summary>
        [EnumDisplayName("Default")]
        Default,       // Default setting
        [EnumDisplayName("Aggressive")]
        Aggressive,    // Rewrap as much as possible
        [EnumDisplayName("Passive")]
        Passive        // Only rewrap new text
    };
    /// <summary>
    /// As with HAlign, Top, Middle and Bottom are 1 to 3, because Default takes 0.
    /// </summary>
    public enum VAlign
    {
        [EnumDisplayName("Default")]
        Default,
        [EnumDisplayName("Top")]
        Top,
        [EnumDisplayName("Middle")]
        Middle,
        [EnumDisplayName("Bottom")]
        Bottom
    };
};

namespace Dalriza.SDB.Diagram
{

    /// <summary>
    /// The eight points run clockwise from NorthWest at 0. Adding 1 modulo 8 gives the next
    /// connector clockwise, and adding 4 modulo 8 gives the opposite one: NorthWest at 0 pairs with
    /// SouthEast at 4, and North at 1 pairs with South at 5. With no Default member, an unset value
    /// reads as NorthWest.
    /// </summary>
    public enum BoxConnector
    {
        NorthWest,
        North,
        NorthEast,
        East,
        SouthEast,
        South,
        SouthWest,
        West
    };

    /// <summary>
    /// Left is 0, followed by Right, Top and Down, so an unset value reads as Left.
    /// </summary>
    public enum BraceOrientation
    {
        [EnumDisplayName("Left")]
        Left,
        [EnumDisplayName("Right")]
        Right,
        [EnumDisplayName("Top")]
        Top,
        [EnumDisplayName("Down")]
        Down
    };

    /// <summary>
    /// Default is last here, at 3, so an unset DMUnit reads as Inches rather than Default.
    /// </summary>
    public enum DMUnit
    {
        [EnumDisplayName("Inches")]
        Inches,
        [EnumDisplayName("Centimiters")]
        Centimiters,
        [EnumDisplayName("Milimiters")]
        Milimiters,
        [EnumDisplayName("Default")]
        Default
    };
    // DiagramLinkHandler action types
    public enum DiagramLinkAction
    {
        /// <summary>
        /// These are the three values passed to IDiagramElementUI.LinkStatusChanged.
        /// </summary>
        [EnumDisplayName("Enter")]
        Enter,
        [EnumDisplayName("Click")]
        Click,
        [EnumDisplayName("Leave")]
        Leave
    };

    // DiagramLinkHandler link types
    public enum DiagramLinkType
    {
        /// <summary>
        /// SystemElement is the only member, so every value of this type is SystemElement or an
        /// undefined cast.
        /// </summary>
        SystemElement
    };

    /// <summary>
    /// Default is last, at 3, so an unset value reads as Always.
    /// </summary>
    public enum ElementDocumentationDisplay
    {
        [EnumDisplayName("Always")]
        Always,
        [EnumDisplayName("PerElement")]
        PerElement,
        [EnumDisplayName("Never")]
        Never,
        [EnumDisplayName("Default")]
        Default
    }

    /// <summary>
    /// This runs from least to most detail (Summary 0, Detailed 2), while NoteDisplayLevel below
    /// runs the other way with Detailed at 1 and Summary at 3. Casting between the two swaps the
    /// levels.
    /// </summary>
    public enum NoteDetailLevel
    {
        [EnumDisplayName("Summary")]
        Summary,
        [EnumDisplayName("Information")]
        Information,
        [EnumDisplayName("Detailed")]
        Detailed
    }

    /// <summary>
    /// None is 4 and Default is 0, so an unset display level reads as Default, not None.
    /// </summary>
    public enum NoteDisplayLevel
    {
        [EnumDisplayName("Default")]
        Default,
        [EnumDisplayName("Detailed")]
        Detailed,
        [EnumDisplayName("Information")]
        Information,
        [EnumDisplayName("Summary")]
        Summary,
        [EnumDisplayName("None")]
        None
    }

    public enum SplitState
    {
        /// <summary>
        /// NoSplit is 0, so an unset value means no split.
        /// </summary>
        [EnumDisplayName("NoSplit")]
        NoSplit,
        [EnumDisplayName("Horizontal")]
        Horizontal,
        [EnumDisplayName("Vertical")]
        Vertical
    };
};

namespace Dalriza.SDB.DiagramExport
{
    public enum DiagramImageExportFormat
    {
        /// <summary>
        /// PortableNetworkGraphics is 0, so an unset IDiagramExporter.ImageExportFormat reads as
        /// PNG.
        /// </summary>
        PortableNetworkGraphics,
        EnhancedMetafile
    };
};

namespace Dalriza.SDB.Sequence
{

    public enum ElementLayout
    {
        /// <summary>
        /// Flow is 0 and is therefore the default layout.
        /// </summary>
        Flow,
        Free,
        NoteSegment
    };

    /// <summary>
    /// Header environment
    /// </summary>
    public enum HeaderEnvironment
    {
        /// <summary>
        /// Left is 0, so an unset header environment reads as Left.
        /// </summary>
        [EnumDisplayName("Left")]
        Left,
        [EnumDisplayName("Right")]
        Right
    };

    public enum FreeNoteLayout
    {
        /// <summary>
        /// Automatic is 0, so an unset free-note layout reads as Automatic.
        /// </summary>
        [EnumDisplayName("Automatic")]
        Automatic,
        [EnumDisplayName("FixedRelative")]
        FixedRelative,
        [EnumDisplayName("FixedAbsolute")]
        FixedAbsolute
    };

    public enum InsertionPositionArea
    {
        /// <summary>
        /// Header is 0. Body, LeftNotes and RightNotes follow as 1 to 3.
        /// </summary>
        [EnumDisplayName("Header")]
        Header,
        [EnumDisplayName("Body")]
        Body,
        [EnumDisplayName("LeftNotes")]
        LeftNotes,
        [EnumDisplayName("RightNotes")]
        RightNotes
    };

    /// <summary>
    /// Use the below enumeration to control the type of drawing that happens when a message
    /// is added to a diagram
    /// </summary>
    public enum MessageDrawOrder
    {
        [EnumDisplayName("Default")]
        Default,       // Use the user's default drawing settings
        [EnumDisplayName("TextFirst")]
        TextFirst,     // Place the text before the message
        [EnumDisplayName("TextLast")]
        TextLast       // Place the text after the message
    };

    public enum SequenceDiagramElementType
    {
        /// <summary>
        /// Header is 0 and Body is 1.
        /// </summary>
        [EnumDisplayName("Header")]
        Header,        // Header element
        [EnumDisplayName("Body")]
        Body           // Body element
    };

    public enum SequenceDiagramUIState
    {
        /// <summary>
        /// Selection is 0, so a freshly initialised UI state reads as Selection.
        /// </summary>
        Selection,       // Selecting elements on the context
        InsertFreeNote,  // Inserting a new free note
        DragDrop         // Drag drop in progress
    };

    public enum ZLayer
    {
        /// <summary>
        /// After Default at 0, the layers ascend in the order declared, from Background at 1 to
        /// BodyFree at 7.
        /// </summary>
        [EnumDisplayName("Default")]
        Default,
        [EnumDisplayName("Background")]
        Background,
        [EnumDisplayName("Swimlane")]
        Swimlane,
        [EnumDisplayName("Header")]
        Header,
        [EnumDisplayName("Guideline")]
        Guideline,
        [EnumDisplayName("Lifeline")]
        Lifeline,
        [EnumDisplayName("BodyFlow")]
        BodyFlow,
        [EnumDisplayName("BodyFree")]
        BodyFree
    };
};

namespace Dalriza.SDB.Model
{
    public enum ClassifierItemType
    {
        /// <summary>
        /// The six members match the six list groups of IClassifier: messages, message attributes,
        /// states, actions, blocks and timers.
        /// </summary>
        [EnumDisplayName("Message")]
        Message,
        [EnumDisplayName("MessageAttribute")]
        MessageAttribute,
        [EnumDisplayName("State")]
        State,
        [EnumDisplayName("Action")]
        Action,
        [EnumDisplayName("Block")]
        Block,
        [EnumDisplayName("Timer")]
        Timer,
    };
};
namespace Dalriza.SDB.Model
{
    public enum ImportConflictResolution
    {
        /// <summary>
        /// Abort is 0, so an unset resolution reads as Abort.
        /// </summary>
        [EnumDisplayName("Abort")]
        Abort,
        [EnumDisplayName("Overwrite")]
        Overwrite,
        [EnumDisplayName("Copy")]
        Copy,
        [EnumDisplayName("Merge")]
        Merge
    };
}
namespace Dalriza.SDB.MainForm
{
    /// <summary>
    /// Options used for searching elements
    /// </summary>
    public enum SearchElementOptions
    {
        /// <summary>
        /// The angle brackets in two of the display texts are part of the attribute strings, so
        /// they appear wherever the attribute text is shown.
        /// </summary>
        [EnumDisplayName("<All Elements>")]
        AllElements,
        [EnumDisplayName("Active Element Only")]
        ActiveElementOnly,
        [EnumDisplayName("<All Diagrams>")]
        AllDiagrams,
        [EnumDisplayName("Sequence Diagrams")]
        SequenceDiagrams,
        [EnumDisplayName("Classifiers")]
        Classifiers,
    }
}
namespace Dalriza.SDB.MainForm.SDBOptions
{
    public enum StartupAction
    {
        /// <summary>
        /// There is no Default member, so an unset startup action reads as RecentSystemsDialog at
        /// 0.
        /// </summary>
        [EnumDisplayName("Show Recent Systems window")]
        RecentSystemsDialog,
        [EnumDisplayName("Open most recently used system file")]
        OpenLastSystem,
        [EnumDisplayName("Show Open File dialog box")]
        OpenFileDialog,
        [EnumDisplayName("Show new blank system")]
        NewBlankSystem
    };
}
/// <summary>
/// The parameter type fixes each delegate's payload, not its name: this rename handler takes
/// TreeNodeEventArgs.
/// </summary>
public delegate void ElementRenamedHandler(object sender, TreeNodeEventArgs e);
/// <summary>
/// ElementEventHandler carries DiagramLinkEventArgs, while ElementLinkEventHandler below carries
/// ElementEventArgs, so subscribers must match the signature rather than the name.
/// </summary>
public delegate void ElementEventHandler(object sender, DiagramLinkEventArgs e);
public delegate void ElementLinkEventHandler(object sender, ElementEventArgs e);
/// <summary>
/// Returns a bool for one DiagramElementUI, so it can serve as a filter when walking element UIs.
/// </summary>
public delegate bool ElementPredicate(DiagramElementUI elementUI);
public delegate void ElementSelectionHandler(object sender, PointerEventArgs e);
/// <summary>
/// ElementMovedHandler carries ElementNotFoundEventArgs, so handlers receive that argument type.
/// </summary>
public delegate void ElementMovedHandler(object sender, ElementNotFoundEventArgs e);
