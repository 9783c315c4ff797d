using Infragistics.Win;
using Infragistics.Win.UltraWinGrid;

/// <summary>
/// Represents the expand/collaspe image on a <see cref="TreeRecordEditor"/> element.
/// </summary>
internal class ExpansionIndicatorElement : ExpansionIndicatorUIElement
{
    #region Private Variables

    /// <summary>
    /// Open state is held here; Toggle and SetOpenState change it, and IsOpen reports it.
    /// </summary>
    private bool toggled = false;

    #endregion Private Variables
    #region Constructor
	/// <summary>
	/// Initializes a new instance of <see cref="ExpansionIndicatorElement"/>.
	/// </summary>
	/// <param name="parent"></param>
	public ExpansionIndicatorElement(UIElement parent) : base(parent) { }
	#endregion Constructor

    #region Toggle

    /// <summary>
    /// Toggles the state of the ExpansionIndicatorUIElement
    /// </summary>
    protected override void Toggle()
    {
        this.toggled = !this.toggled;
    }

    #endregion Toggle

    #region Base Override: IsOpen
    /// <summary>
    /// Indicates if the ExpansionIndicatorElement's state is open or not
    /// </summary>
    public override bool IsOpen
    {
        get
        {
            return this.toggled;
        }
    }
    #endregion Base Override: IsOpen

    #region GetOpenState
    /// <summary>
    /// Indicates the current state of the <see cref="ExpansionIndicatorElement"/>.
    /// </summary>
    public bool GetOpenState()
    {
        return this.toggled;
    }
    #endregion GetOpenState

    #region SetOpenState
    /// <summary>
    /// Sets the current state of the <see cref="ExpansionIndicatorElement"/>.
    /// </summary>
    public void SetOpenState( bool open )
    {
        this.toggled =
            open;
    }
    #endregion SetOpenState

    #region GetIndicatorSize
    /// <summary>
    /// gets the size of the toggle indicator.
    /// </summary>
    public static int GetIndicatorSize()
    {
        // Fixed size in pixels, used for layout, the space reserved beside it and the fit check.
        return 9;
    }
    #endregion GetIndicatorSize
}
