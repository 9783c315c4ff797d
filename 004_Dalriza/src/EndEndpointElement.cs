/*
 * Draws the end of a lifeline as an X-shaped cross and keeps its linked element level with its
 * parent. PositionElements runs the base layout first and then copies the parent's Y onto the
 * linked element, leaving its X unchanged. DrawEndPointSymbol scales the LifelineGuideElement
 * marker size to device units and strokes both diagonals of a rectangle centred on the given
 * point.
 */
using System.Drawing;

//
// End point of a lifeline, drawn as a cross.
//

public class EndEndpointElement : EndpointElement
{
    public EndEndpointElement( ) : base()
    {
    }

    public override void PositionElements()
    {
        // Let the base class operate.
        //
        base.PositionElements();
        if (LifelineEndPointLink != null && ParentItem != null)
		{	
			// Align the linked element vertically with the parent.
			//
			LifelineEndPointLink.LocalPosition = new Point( LifelineEndPointLink.LocalPosition.X, ParentItem.LocalPosition.Y );
		}
    }

    protected override void DrawEndPointSymbol(Graphics graphics, Point center, MessageBase.EndPointStyle style)
    {
        int width = ParentPage.PerformDUScaling( LifelineGuideElement.MarkerWidth, false );
        int height = ParentPage.PerformDUScaling( LifelineGuideElement.MarkerHeight, true );
        Rectangle symbolRect = new Rectangle( center, new Size( width, height ) );
        // Shifting by half the size centres the box on center; for example, width 12 at center X
        // 100 spans 94 to 106.
        symbolRect.Offset( -width / 2, -height / 2 );
        using ( Pen pen = style.GetLineAppearance().CreatePen() )
        {
            DrawingHelpers.LineDrawer.DrawLine( graphics, pen, RectangleCorners.TopLeft( symbolRect ), RectangleCorners.BottomRight( symbolRect ) );
            DrawingHelpers.LineDrawer.DrawLine( graphics, pen, RectangleCorners.TopRight( symbolRect ), RectangleCorners.BottomLeft( symbolRect ) );
        }
    }
	
    //
    // ItemTypeCodeConstant
    //
	public override long ItemType
	{
		get
		{
			return 26L;
		}
	}
}
