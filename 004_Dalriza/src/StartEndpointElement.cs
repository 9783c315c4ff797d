using System.Drawing;

public class StartEndpointElement : EndpointElement
{      
    public StartEndpointElement() : base()
    {
    }

    //
    // PositionMethods
    //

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

    //
    // ItemTypeCodeConstant
    //
    public override long ItemType
    {
        get
        {
            return 25L;
        }
    }
}
