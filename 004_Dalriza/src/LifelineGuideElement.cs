/*
 * Draws a cross-shaped marker over the lifeline found from an Activation element's source, with
 * square handles on its corners when selected. Update clears the cached size and finds the
 * lifeline through BodyUI. ComputeContentRectangle then sizes the marker from MarkerWidth and
 * MarkerHeight, centres it on that lifeline's X and stores the height that the guideline queries
 * split. Drawing, display, lifeline matching and guideline sharing all depend on lifelineAnchor,
 * so Update must run before they do anything useful.
 */
using System.Drawing;
using Dalriza.SDB;

//
// LifelineGuideElement
// Cross-shaped marker attached to a lifeline.
//

public class LifelineGuideElement : GuidelinedElementUI
{
    #region public static fields
    // Size of the marker.
    public static readonly Colour MarkerHeight = Colour.Create(0.125, Colour.INCH);
    public static readonly Colour MarkerWidth = Colour.Create(0.125, Colour.INCH);
    #endregion

    #region fields
    /// <summary>
    /// Set only by Update from the activation's source, and can still be null after it.
    /// </summary>
    protected Lifeline2 lifelineAnchor = null;
    /// <summary>
    /// Written by ComputeContentRectangle and stays 0 until then, so both guideline halves start at
    /// 0.
    /// </summary>
    protected int guidelineHeight = 0;
    protected bool contentMeasured = false;
    #endregion

    #region ctor
    public LifelineGuideElement() : base()
    {
        // This is the same placeholder rectangle that Update assigns, so a new element and a
        // freshly updated one start alike.
        LocalSize = new Rectangle( 0, 0, -1, -1 );
	}

	#endregion

    #region Drawing
    public override void Draw(Graphics graphics, Rectangle clipBounds)
    {
        // Let the base class operate.
        //
        base.Draw( graphics, clipBounds );

		// Until Update has found a lifeline, nothing beyond the base drawing appears.
		if ( lifelineAnchor != null && ParentItem != null && ParentPage != null )
		{
            ElementBase.Appearance2 appearance = ResolvedAppearance;
            Point topLeft = RectangleCorners.TopLeft( LocalSize );
            Point bottomRight = RectangleCorners.BottomRight( LocalSize );
            Point topRight = RectangleCorners.TopRight( LocalSize );
            Point bottomLeft = RectangleCorners.BottomLeft( LocalSize );

			using ( Pen pen = appearance.GetLineAppearance().CreatePen() )
			{
                DrawingHelpers.LineDrawer.DrawLine( graphics, pen, topLeft, bottomRight );
                DrawingHelpers.LineDrawer.DrawLine( graphics, pen, topRight, bottomLeft );
			}

            if ( IsSelected )
            {
                int handleSize = DiagramElementUI.DefaultMargin;
                Rectangle handleRect = new Rectangle( new Point( 0, 0 ), new Size( handleSize, handleSize ) );
                using ( Brush brush = new SolidBrush( DiagramElementUI.DropIndicatorColor ) )
                {
                    // Each handle is centred on a corner; for example, a handle size of 6 at
                    // corner (10,20) fills 7 to 13 across and 17 to 23 down.
                    foreach ( Point corner in new Point[] { topLeft, topRight, bottomLeft, bottomRight } )
                    {
                        handleRect.Location = corner;
                        handleRect.Offset( -handleSize / 2, -handleSize / 2 );
                        graphics.FillRectangle( brush, handleRect );
                    }
                }
            }
        }
    }
    #endregion

    #region Instance Methods
    public override void Update(ModelUpdateEventType reason)
    {
        base.Update( reason );
        // Resetting here forces the next layout pass to measure again.
        contentMeasured = false;
        LocalSize = new Rectangle( 0, 0, -1, -1 );

        Activation activation = Element as Activation;
        // An element that is not an Activation returns before the lookup, so lifelineAnchor keeps
        // its earlier value.
        if ( activation == null )
        {
            return;
        }

        BodyElementUI bodyUI = BodyUI;
        if ( bodyUI != null )
        {
            // A null result hides the element, because IsDisplayable requires an anchor.
            lifelineAnchor = bodyUI.FindLifeline( activation.Source );
        }
    }

    public override Rectangle ComputeContentRectangle(Rectangle boundingRect)
    {
        contentMeasured = true;
        if ( lifelineAnchor != null && BodyUI != null && ParentPage != null )
        {
            int width = ParentPage.PerformDUScaling( MarkerWidth, false );
            int height = ParentPage.PerformDUScaling( MarkerHeight, true );
            // Half widths use integer division: a width of 12 at X 100 gives 94 to 106, while a
            // width of 13 also gives 94 to 106, so an odd width loses one unit.
            int left = lifelineAnchor.LocalPosition.X - width / 2;
            int right = lifelineAnchor.LocalPosition.X + width / 2;
            guidelineHeight = height;
            return new Rectangle( new Point( left, 0 ), new Size( right - left, guidelineHeight ) );
        }
        // When there is no anchor, body or page, the result is empty and guidelineHeight keeps its
        // previous value.
        return Rectangle.Empty;
    }

    public override Size MinimumRequiredSize()
    {
        return Size.Empty;
    }

    public override void PositionElements()
    {
        base.PositionElements();
        if( lifelineAnchor != null && ParentItem != null )
        {
			lifelineAnchor.LocalPosition = new Point( lifelineAnchor.LocalPosition.X, ParentItem.LocalPosition.Y );
		}
    }
    #endregion Instance Methods

    #region IDiagramElement overrides
    public override int GetHeightGuidelineToBottom()
    {
		// With GetHeightTopToGuideline this splits the height evenly; a height of 13 gives 6 and
		// 6, totalling 12.
		return guidelineHeight / 2;
	}

	public override int GetHeightTopToGuideline()
	{
		return guidelineHeight / 2;
	}

    public override bool MatchesLifeline(Lifeline2 lifeline)
    {
        // This compares identity, so only the very lifeline instance that was found matches.
        return ReferenceEquals( lifelineAnchor, lifeline );
    }

    public override bool IsCompatibleItemType(long itemType)
    {
        return base.IsCompatibleItemType( itemType );
    }

    public override void LoadInputForm(ControlPage page, long itemType)
    {
        ElementInputForm form = page as ElementInputForm;
        if ( form != null )
        {
            form.LoadElement( Element as Activation );
        }
    }

    public override bool CanShareGuidelineWithElement(GuidelinedElementUI other)
    {
        if ( ShareGuideline && other != null && other.Element is Activation )
        {
            LifelineGuideElement guide = other as LifelineGuideElement;
            // Two markers on the same lifeline never share, but any other active, attached
            // Activation element does.
            if ( guide != null && ReferenceEquals( lifelineAnchor, guide.lifelineAnchor ) )
            {
                return false;
            }
            return true;
        }
        return false;
    }

    public new Activation ElementModel
    {
        get
        {
            // This is a direct cast, so null stays null and an element that is not an Activation
            // throws InvalidCastException.
            return (Activation)Element;
        }
    }

    public override bool IsDisplayable
    {
        get
        {
            return base.IsDisplayable && lifelineAnchor != null;
        }
    }

    //
    // ItemType
    //
    public override long ItemType
    {
        get
        {
            return 27L;
        }
    }

    public override bool ShareGuideline
    {
        get
        {
            // Only an active activation that is not detached can share a guideline.
            return ElementModel != null && ElementModel.IsActive && !ElementModel.IsDetached;
        }
    }

    #endregion
}
