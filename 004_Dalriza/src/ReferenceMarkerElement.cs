/*
 * A diagram element that draws a reference marker only while the diagram shows reference
 * indicators. The text is measured on each Update, and both Draw and ComputeContentRectangle use
 * that measured size. The label is centred at the top of the bounds, with dotted lines running
 * from each side edge to it at mid-height. The element needs no minimum size, prints as a
 * zero-size rectangle at its location and pushes later reference indicators down by the height it
 * covers.
 */
using System.Drawing;
using System.Drawing.Drawing2D;
using Dalriza.SDB;

public class ReferenceMarkerElement : FlowElementUI
{
	/// <summary>
	/// This stays Size.Empty until Update runs with a diagram attached, so the label draws at zero
	/// size before then.
	/// </summary>
	private Size messageReferenceDisplaySize;

	public ReferenceMarkerElement()
	{
		SetElementBoundaries(new Rectangle(0, 0, -1, -1));
	}

	public override void Draw(Graphics g,
		Rectangle boundsRect)
	{
		if(Diagram != null &&
			Diagram.ShowReferenceIndicators)
		{
			base.Draw (g, boundsRect);

			Rectangle messageReferenceDisplayBounds = new Rectangle(Bounds.Left + (Bounds.Width - messageReferenceDisplaySize.Width) / 2,
				Bounds.Top,
				messageReferenceDisplaySize.Width,
				messageReferenceDisplaySize.Height);

			Pen pen = new Pen(Color.Black, 1f);
			pen.DashStyle = DashStyle.Dot;

			DrawingHelpers.LineDrawer.DrawLine(g, pen, Bounds.Left, Bounds.Top + Bounds.Height / 2,
				messageReferenceDisplayBounds.Left, Bounds.Top + Bounds.Height / 2);

			DrawingHelpers.LineDrawer.DrawLine(g, pen, messageReferenceDisplayBounds.Right, Bounds.Top + Bounds.Height / 2,
				Bounds.Right, Bounds.Top + Bounds.Height / 2);

			pen.Dispose();

			g.DrawString(strMessageReference, Diagram.DefaultDiagramFont, Brushes.Black, messageReferenceDisplayBounds);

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

		// The boundaries are reset before each measurement, so layout code must recompute them
		// after every update.
		SetElementBoundaries(new Rectangle(0, 0, -1, -1));

		messageReferenceDisplaySize = Size.Empty;
		if (Diagram != null)
		{
			Graphics graphics = Diagram.GetGraphics();
			// Size.Ceiling rounds the measured text up, so a fractional width such as 40.3 becomes
			// 41 and the label is never clipped.
			messageReferenceDisplaySize = Size.Ceiling(graphics.MeasureString(strMessageReference, Diagram.DefaultDiagramFont));
			Diagram.ReleaseGraphics(graphics);
		}
	}

	/// <summary>
	/// The marker spans the body, as high as its label.
	/// </summary>
	public override Rectangle ComputeContentRectangle(Rectangle parent)
	{
		return new Rectangle(parent.Left, 0, parent.Width, messageReferenceDisplaySize.Height);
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

	/// <summary>
	/// Shifts a reference indicator's Y by the part of this marker lying above the reference point.
	/// With Top 100 and Height 20, a reference at Y 110 adds 10, a reference at Y 130 adds the full
	/// 20, and a reference at or above 100 adds nothing. When indicators are hidden, the point is
	/// returned unchanged.
	/// </summary>
	public override Point DetermineReferenceIndicatorOffset(Point msgBoxBaseReference,
		Point bounds)
	{
		if(Diagram != null &&
			Diagram.ShowReferenceIndicators)
		{
			if(msgBoxBaseReference.Y > Bounds.Bottom)
			{
				bounds.Y = bounds.Y + Bounds.Height;
			}
			else if(msgBoxBaseReference.Y > Bounds.Top)
			{
				int yDelta = msgBoxBaseReference.Y - Bounds.Top;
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
			return new Rectangle(Bounds.Location, Size.Empty);
		}
	}
}
