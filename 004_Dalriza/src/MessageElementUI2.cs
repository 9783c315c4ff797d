/*
 * Shows a value element as a text box drawn by a content renderer, with an arrow running down from
 * it. Update creates the renderer and copies the element's text into it; sizing, layout and
 * painting all go through that renderer and add nothing of their own when it is absent.
 * ComputeRectangle places the box relative to the header's lifeline height, and DrawBodyPortion
 * continues the arrow through body nodes on the chosen layer. Item type 28 ties this view to
 * ValueElementEditPage.
 */
using System.Drawing;
using Dalriza.SDB;
using Dalriza.SDB.Sequence;
using Infragistics.Shared;
using Infragistics.Win.UltraWinToolbars;
using Infragistics.Win.UltraWinTabbedMdi;
using Infragistics.Win.UltraWinDock;
using Infragistics.Win.UltraWinTabControl;

public class MessageElementUI2 : ElementUI
{
	private ContentRenderer _bodyUI = null;

	public MessageElementUI2()
	{
	}

	public override void Update(ModelUpdateEventType type)
	{
		// The renderer is replaced when none exists, or when the update kind is ModelChange or
		// later in the enum order.
		if (_bodyUI == null || (int) type >= (int) ModelUpdateEventType.ModelChange)
		{
			_bodyUI = (ContentRenderer) Diagram.CreateElementUI("", this);
		}

		if (_bodyUI != null)
		{
			_bodyUI.Update(type);
			if (ElementModel != null)
				_bodyUI.Text = ElementModel.Text;
		}
		
		base.Update(type);
	}

	#region Instance methods
	public override System.Drawing.Size MinimumRequiredSize()
	{
		Size minSize = Size.Empty;
		// Returns an empty size while the element is detached from a document or parent.
		if (base.ElementModel == null || base.ElementModel.OwningDocument == null || Parent == null)
			return Size.Empty;

		ElementData.ElementAppearance app = ResolvedAppearance;
		Size newSize = Size.Empty;
		if (_bodyUI != null)
			newSize = _bodyUI.GetSize(app.TextStyle, -1);

		return newSize;
	}

	public override void ComputeRectangle(int horizontalOffset, ElementGroupUI hdr)
	{
		ValueElement line = ElementModel;
		if (line == null)
			return;

		Rectangle newRect = Rectangle.Empty;
		if (_bodyUI != null)
		{
			ElementData.ElementAppearance app = ResolvedAppearance;
			newRect =  _bodyUI.Layout(app.TextStyle, -1);
		}

		int left = hdr.Rectangle.Left + horizontalOffset;
		int lifelineOffset = GetLifelineOffset();
		// The bottom ends (header lifeline height - own lifeline offset) above the header bottom:
		// bottom 200, height 30, offset 10 and box height 15 give top 165 and bottom 180.
		int top = hdr.Rectangle.Bottom - ((hdr.GetLifelineHeight()-lifelineOffset) + newRect.Height);

		SetSize(new Rectangle(left, top, newRect.Width, newRect.Height));
		if (_bodyUI != null)
		{
			// The renderer gets the final rectangle and lays out inside it.
			_bodyUI.SetRectangle(Rectangle);
			_bodyUI.PositionElements();
		}
	}

	public override void Draw(Graphics graphics, Rectangle clipRect)
	{
		ValueElement line = ElementModel;
		if (line == null)
			return;

		MessageAppearance lineUIApp = LineAppearance;
		if (_bodyUI != null)
		{
			_bodyUI.Paint(graphics, lineUIApp.TextStyle);
			if (IsSelected)
				_bodyUI.DrawBorder(graphics, DefaultMargin, DropIndicatorColor);
		}

		// The arrow starts 2 px above the box bottom at its centre and ends 2 px plus the
		// renderer's border width below the owning lane.
		Point linePoint = new Point((Rectangle.Left + Rectangle.Right) / 2, Rectangle.Bottom-2);
		int adjustHeight = 2;
		if (this.BodyUI!=null)
			adjustHeight+=this.BodyUI.GetBorderWidth ();
		Point endPoint = new Point(linePoint.X, OwnerLane.Rectangle.Bottom+adjustHeight);

		// The pen is disposed in finally, even if drawing throws.
		Pen pen = lineUIApp.LineStyle.CreatePen();
		try
		{
			DrawingHelpers.LineDrawer.DrawPolylineArrow(graphics, pen, linePoint, endPoint);
		}
		finally
		{
			if (pen != null)
				pen.Dispose();
		}
	}

	public override void DrawBodyPortion(Graphics graphics, BodyElementUI node, ZLayer layer)
	{
		base.DrawBodyPortion (graphics, node, layer);
		MessageAppearance appearance = LineAppearance;

		ZLayer lineUILayer;

		// Uses the Lifeline layer unless the appearance sets another one, and draws only during
		// that layer's pass.
		if (appearance.IsDefaultSeparatorLineLayer)
		{
			lineUILayer = ZLayer.Lifeline;
		}
		else
		{
			lineUILayer = appearance.SeparatorLineLayer;
		}

		if (layer == lineUILayer)
		{
			// Crosses the node at this element's centre x, starting 2 px above the node's top.
			Point linePoint = new Point((Rectangle.Left + Rectangle.Right) / 2,node.Rectangle.Top-2);
			Point endPoint = new Point(linePoint.X, node.Rectangle.Bottom);

			Pen pen = appearance.LineStyle.CreatePen();
			try
			{
				DrawingHelpers.LineDrawer.DrawPolylineArrow(graphics, pen, linePoint, endPoint);
			}
			finally
			{
				if (pen != null)
					pen.Dispose();
			}
		}
	}

	public override void LoadInputForm(ControlPage form, long itemType)
	{
		ValueElementEditPage page = form as ValueElementEditPage;
		ValueElement line = ElementModel;

		if (page != null && line != null)
			page.ShowElement(line);
	}
	
	public override void PositionElements()
	{
		base.PositionElements ();
		if (_bodyUI!=null)
		{
			_bodyUI.SetRectangle(Rectangle);
			_bodyUI.PositionElements();
		}
	}

	#endregion
	
	#region Instance properties
	public new ValueElement ElementModel
	{
		get { return (ValueElement) Element; }
	}

	public void SetMessage(ValueElement message)
	{
		Element = message;
	}

	/// <summary>
	/// The item type that ValueElementEditPage.CreateElementFromItemType builds.
	/// </summary>
	public override long ItemType
	{
		get { return 28L; }
	}

	protected MessageAppearance LineAppearance
	{
		get { return (MessageAppearance) ResolvedElementAppearance; }
	}

	#endregion
}
