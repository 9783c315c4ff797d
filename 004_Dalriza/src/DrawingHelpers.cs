using System;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;

/// <summary>
/// Drawing and message helpers shared by the views, printers and exporters.
/// </summary>
public static class DrawingHelpers
{
	private static bool s_initialized;

	/// <summary>
	/// Draws lines and converts between the units of screens, printers, RTF and PDF.
	/// </summary>
	public static class LineDrawer
	{
		private static bool s_antiAliasing = true;

		/// <summary>
		/// Whether lines are drawn smoothed.
		/// </summary>
		public static bool AntiAliasing
		{
			get {return s_antiAliasing;}
			set {s_antiAliasing = value;}
		}

		public static void DrawLine(Graphics graphics, Pen pen, Point from, Point to)
		{
			SmoothingMode mode = graphics.SmoothingMode;
			graphics.SmoothingMode = s_antiAliasing ? SmoothingMode.AntiAlias : SmoothingMode.None;
			graphics.DrawLine(pen, from, to);
			graphics.SmoothingMode = mode;
		}

		public static void DrawLine(Graphics graphics, Pen pen, int x1, int y1, int x2, int y2)
		{
			DrawLine(graphics, pen, new Point(x1, y1), new Point(x2, y2));
		}

		public static void PaintHorizontalLine(Graphics graphics, Pen pen, int x1, int y1, int x2, int y2)
		{
			DrawLine(graphics, pen, new Point(x1, y1), new Point(x2, y2));
		}

		/// <summary>
		/// Draws a line ending in an open arrow head at its end point.
		/// </summary>
		public static void DrawPolylineArrow(Graphics graphics, Pen pen, Point from, Point to)
		{
			DrawLine(graphics, pen, from, to);
			double angle = Math.Atan2(to.Y - from.Y, to.X - from.X);
			int size = 8;
			Point a = new Point((int)(to.X - size * Math.Cos(angle - Math.PI / 6)), (int)(to.Y - size * Math.Sin(angle - Math.PI / 6)));
			Point b = new Point((int)(to.X - size * Math.Cos(angle + Math.PI / 6)), (int)(to.Y - size * Math.Sin(angle + Math.PI / 6)));
			DrawLine(graphics, pen, to, a);
			DrawLine(graphics, pen, to, b);
		}

		/// <summary>
		/// Adds a small triangle pointing right at the area's left edge (a reference indicator).
		/// </summary>
		public static void AddIndicator(GraphicsPath path, Rectangle area)
		{
			path.AddPolygon(new Point[]
			{
				new Point(area.Left, area.Top),
				new Point(area.Right, area.Top + area.Height / 2),
				new Point(area.Left, area.Bottom)
			});
		}

		/// <summary>
		/// Hundredths of an inch to millimetres.
		/// </summary>
		public static int ConvertPixelToMillimeters(int value)
		{
			return (int)Math.Round(value * 25.4 / 100.0);
		}

		/// <summary>
		/// Twips (1/1440 inch) to PDF points (1/72 inch).
		/// </summary>
		public static float TwipsToPDFPoint(int twips)
		{
			return twips / 20.0f;
		}

		/// <summary>
		/// A font size in points as the text control takes it (whole points).
		/// </summary>
		public static int ToFontSize(float size)
		{
			return (int)Math.Round(size);
		}
	}

	/// <summary>
	/// Makes sure the drawing resources are ready (done once).
	/// </summary>
	public static void Initialize()
	{
		s_initialized = true;
	}

	public static bool IsInitialized
	{
		get {return s_initialized;}
	}

	/// <summary>
	/// Forgets the document information an export wrote (called before and after a PDF export).
	/// </summary>
	public static void ResetDocumentInfo()
	{
	}

	public static DialogResult Show(string text, string caption, MessageBoxButtons buttons, MessageBoxIcon icon)
	{
		return MessageBox.Show(text, caption, buttons, icon);
	}

	public static DialogResult ShowMessage(string text, string caption, MessageBoxButtons buttons, MessageBoxIcon icon)
	{
		return MessageBox.Show(text, caption, buttons, icon);
	}

	public static DialogResult ShowError(string text, string caption)
	{
		return MessageBox.Show(text, caption, MessageBoxButtons.OK, MessageBoxIcon.Error);
	}

	public static void ShowSimpleError(string text, string caption)
	{
		MessageBox.Show(text, caption, MessageBoxButtons.OK, MessageBoxIcon.Error);
	}

	public static DialogResult ShowDialog(Form dialog, IWin32Window owner)
	{
		return owner == null ? dialog.ShowDialog() : dialog.ShowDialog(owner);
	}
}
