/// <summary>Draws an etched separator line.</summary>
public class SeparatorBar : System.Windows.Forms.Control
{
	/// <summary>Build it.</summary>
	public SeparatorBar()
	{
		// Don't wanna get them here
		TabStop = false;
		// ResizeRedraw repaints the whole control on every resize, so the line always spans the
		// current width or height.
		SetStyle(System.Windows.Forms.ControlStyles.ResizeRedraw, true);
	}

	/// <summary>Paint UI.</summary>
	protected override void OnPaint(System.Windows.Forms.PaintEventArgs e)
	{
		base.OnPaint(e);

		// Horizontal draws a band two pixels high at the top across the full Width, with etched
		// top and bottom edges.
		if (Orientation == Dalriza.SeparatorBarOrientation.Horizontal)
		{
			System.Windows.Forms.ControlPaint.DrawBorder3D(e.Graphics, 0, 0, Width, 2, System.Windows.Forms.Border3DStyle.Etched, System.Windows.Forms.Border3DSide.Top | System.Windows.Forms.Border3DSide.Bottom);
		}
		else
		{
			// Vertical draws a band two pixels wide at the left down the full Height, with etched
			// left and right edges.
			System.Windows.Forms.ControlPaint.DrawBorder3D(e.Graphics, 0, 0, 2, Height, System.Windows.Forms.Border3DStyle.Etched, System.Windows.Forms.Border3DSide.Left | System.Windows.Forms.Border3DSide.Right);
		}
	}

	//
	// Properties
	//

	public Dalriza.SeparatorBarOrientation Orientation
	{
		get { return mBarOrientation; }
		// The setter does not invalidate the control, so a new orientation shows at the next
		// paint.
		set { mBarOrientation = value; }
	}

	//
	// Private members
	//

	private Dalriza.SeparatorBarOrientation mBarOrientation = Dalriza.SeparatorBarOrientation.Horizontal;
}
