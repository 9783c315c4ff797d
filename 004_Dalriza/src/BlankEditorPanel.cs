/*
 * Provides an editor page with no fields. Every offset and tab index it reports is zero, and its
 * required height is the client height that InitializeComponent's size leaves.
 */
using SRN = Dalriza.SD.Resources.Names;


public class BlankEditorPanel : ElementEditorBase
{
    public const int DEFAULT_VERT_OFFSET = 13;
    public const int DEFAULT_WIDTH       = 360;

    private System.ComponentModel.Container components = null;

    public BlankEditorPanel()
    {
        InitializeComponent();
    }

    #region Overrides

    public override int GetFirstLabelOffset()
    {
        return 0;
    }

    public override int GetFirstEditOffset()
    {
        return 0;
    }

    public override int GetLastTabIndex()
    {
        return 0;
    }

    public override int GetRequiredHeight(int descenderDelta)
    {
        return this.ClientSize.Height;
    }

    #endregion

    #region Dispose

    protected override void Dispose(bool disposing)
    {
        if (disposing && (components != null))
            components.Dispose();

        base.Dispose(disposing);
    }

    #endregion

    #region Designer Code

    /// <summary>
    /// Sizes the page to 360 wide by 2 * 13 + 6 = 32 pixels high, from the two constants.
    /// </summary>
    private void InitializeComponent()
    {
        this.Name = SRN.Page.SourceTargetUIPage;
        this.Size = new System.Drawing.Size(DEFAULT_WIDTH, 2 * DEFAULT_VERT_OFFSET + 6);
    }

    #endregion
}
