using System.Drawing;
using System.Drawing.Drawing2D;
using Dalriza.SDB;

public class ReferenceMarkerElement : FlowElementUI
{
	private Size messageReferenceDisplaySize;

	public ReferenceMarkerElement()
	{
		SetElementBoundaries(new Rectangle(0, 0, -1, -1));
	}

	public override void Draw(Graphics g,
		Rectangle boundsRect)
	{
		if(Layout != null &&
			Layout.ShowReferenceIndicators)
		{
			base.Draw (g, boundsRect);

			Rectangle messageReferenceDisplayBounds = new Rectangle(Layout.Left + (Layout.Width - messageReferenceDisplaySize.Width) / 2,
				Layout.Top,
				messageReferenceDisplaySize.Width,
				messageReferenceDisplaySize.Height);

			Pen pen = new Pen(Color.Black, 1f);
			pen.DashStyle = DashStyle.Dot;

			DrawingHelpers.LineDrawer.DrawLine(g, pen, Layout.Left, Layout.Top + Layout.Height / 2,
				messageReferenceDisplayBounds.Left, Layout.Top + Layout.Height / 2);

			DrawingHelpers.LineDrawer.DrawLine(g, pen, messageReferenceDisplayBounds.Right, Layout.Top + Layout.Height / 2,
				Layout.Right, Layout.Top + Layout.Height / 2);

			pen.Dispose();

			g.DrawString(strMessageReference, Layout.DefaultDiagramFont, Brushes.Black, messageReferenceDisplayBounds);

			if (IsSelected)
			{
				DrawSelectDots(g,
					messageReferenceDisplayBounds,
					DiagramElementUI.DefaultMargin,
					DiagramElementUI.DropIndicatorColor);
			}
		}
	}

	public override void Update(ModelUpdateEventType updateEventType)
	{
		base.Update (updateEventType);

		SetElementBoundaries(new Rectangle(0, 0, -1, -1));

		messageReferenceDisplaySize = Size.Empty;
	}

	public override Size MinimumRequiredSize()
	{
		return Size.Empty;
	}

	public override void PositionElements()
	{
		base.PositionElements();
	}

	public override void LoadInputForm(ControlPage anEditor,
		long aItemTag)
	{
	}

	public override Point DetermineReferenceIndicatorOffset(Point msgBoxBaseReference,
		Point bounds)
	{
		if(Layout != null &&
			Layout.ShowReferenceIndicators)
		{
			if(msgBoxBaseReference.Y > Layout.Bottom)
			{
				bounds.Y = bounds.Y + Layout.Height;
			}
			else if(msgBoxBaseReference.Y > Layout.Top)
			{
				int yDelta = msgBoxBaseReference.Y - Layout.Top;
				bounds.Y = bounds.Y + yDelta;
			}
		}

		return bounds;
	}

	public new ReferenceMarkerModel ElementModel
	{
		get
		{
			return Element as ReferenceMarkerModel;
		}
	}

	public string strMessageReference
	{
		get
		{
			return StringDecoder.DecodeString("\n;=?z\u0018(?;1");
		}
	}

	public override long ItemType
	{
		get
		{
			return 21L;
		}
	}

	public override System.Drawing.Rectangle PrintRectangle
	{
		get
		{
			return new Rectangle(Layout.Location, Size.Empty);
		}
	}
}
