using System.Drawing;
using System.Windows.Forms;
using System.Xml.Serialization;

using Infragistics.Win;
using Infragistics.Win.UltraWinEditors;

/// <summary>
/// Diagram item that shows a lifeline node.
/// </summary>
public class LifelineNodeItem:GuidelinedElementUI
{
	#region Private Properties

	private Lifeline2 _lifeline;
	private ContentRenderer _stringBuilder;
	private Size _textSize;

	protected bool contentComputed;
	#endregion

	#region Public Methods And Properties


	/// <summary>
	/// Draws the node.
	/// </summary>
	/// <param name="gr">Gr.</param>
	/// <param name="displayArea">Display area.</param>
	public override void Draw(Graphics gr, Rectangle displayArea)
	{
		base.Draw (gr, displayArea);

		if (_lifeline != null && base.ElementModel != null && ClipInfo != null)
		{
			
			ElementBase.Appearance2 resolvedAppearance = ResolvedAppearance;

			if( _stringBuilder != null )
			{
				_stringBuilder.Paint(gr, resolvedAppearance.StateColors);
			}

			if( IsSelected && _stringBuilder != null )
			{
				_stringBuilder.DrawBorder(gr, DiagramElementUI.DefaultMargin, DiagramElementUI.DropIndicatorColor);
			}
			
		}		
	}

	public override Rectangle ComputeContentRectangle(Rectangle containerRectangle)
	{

		contentComputed = true;

		if( _lifeline != null && ((FlowElementUI)this).ElementModel != null && ClipInfo != null && _stringBuilder != null)
		{
			ElementBase.Appearance2 resolvedAppearance = ResolvedAppearance;
			int x;
			int y;
			((FlowElementUI)this).ElementModel().FindTimePoint(this, _lifeline, LifelineBox, out x, out y, false);
			int w = ComputeGuidelineOffset( x, y, false);
			
			Rectangle contentRectangle = _stringBuilder.Layout(resolvedAppearance.StateColors,w);

			int	finalx = ClampGuidelinePosition(x, y, false, _lifeline.LifelinePoint.X, contentRectangle.Width);
			
			_stringBuilder.MoveTo(new Point(finalx, 0));	
			
			//store off our calculated text size or else we can't really calculate this later
			_textSize = contentRectangle.Size;

			return new Rectangle(new Point(finalx, 0), contentRectangle.Size);
		}
		
		return Rectangle.Empty;
	}

	/// <summary>
	/// The box the state's text may take on its lifeline.
	/// </summary>
	protected Rectangle LifelineBox
	{
		get
		{
			BodyElementUI body = ((FlowElementUI)this).ElementModel();
			if (_lifeline == null || body == null)
				return DiagramRectangle;
			int availLeft, availRight;
			body.GetRouteExtents(this, _lifeline, base.ElementModel(), out availLeft, out availRight, false);
			return new Rectangle(_lifeline.Location.X - availLeft, DiagramRectangle.Top, availLeft + availRight, DiagramRectangle.Height);
		}
	}

	/// <summary>
	/// The width the state's text may take around its lifeline.
	/// </summary>
	protected int ComputeGuidelineOffset(int x, int y, bool flow)
	{
		Rectangle box = LifelineBox;
		if (box.Width <= 0)
			return -1;
		return 2 * System.Math.Max(0, System.Math.Min(x - box.Left, box.Right - x));
	}

	/// <summary>
	/// The left of a box of the width centred on the lifeline, kept inside the lifeline's box.
	/// </summary>
	protected int ClampGuidelinePosition(int x, int y, bool flow, int lifelineX, int width)
	{
		int left = lifelineX - width / 2;
		Rectangle box = LifelineBox;
		if (box.Width > 0)
			left = System.Math.Max(box.Left, System.Math.Min(left, box.Right - width));
		return left;
	}

	/// <summary>
	/// Finds the state's lifeline and makes the view of its name.
	/// </summary>
	public override void Update(Dalriza.SDB.ModelUpdateEventType updateType)
	{
		base.Update(updateType);
		LifelineDefinition state = ElementModel;
		BodyElementUI body = ((FlowElementUI)this).ElementModel();
		_lifeline = (state == null || body == null) ? null : body.FindLifeline(state.Source);
		if (_stringBuilder == null || updateType >= Dalriza.SDB.ModelUpdateEventType.ModelChange)
			_stringBuilder = Diagram == null ? null : Diagram.CreateElementUI(string.Empty, this) as ContentRenderer;
		if (_stringBuilder != null)
		{
			_stringBuilder.Update(updateType);
			_stringBuilder.Text = state == null ? string.Empty : state.Name;
		}
		contentComputed = false;
	}

	public override Size MinimumRequiredSize()
	{
		return Size.Empty;
	}

	/// <summary>
	/// Called after all elements have been sized and placed properly...this allows the elements to position themselves at this point
	/// </summary>
	public override void PositionElements()
	{
		base.PositionElements();
		if( _stringBuilder != null )
		{
			_stringBuilder.SetClippingRectangle(ClipInfo);
			_stringBuilder.PositionElements();
		}
	}
	/// <summary>
	/// Called to load the input form based on this item's element
	/// </summary>
	/// <param name="uiForm"></param>
	/// <param name="itemType"></param>
	public override void LoadInputForm(ControlPage uiForm, long itemType)
	{
		LifelineEditPage stateUI = uiForm as LifelineEditPage;
		if( stateUI != null )
		{
			stateUI.LoadElement(ElementModel);
		}
	}

	/// <summary>
	/// Called to see whether this element will allow the specified element to share a guideline.
	/// </summary>
	/// <param name="element">the element you ask this item if it will share with</param>
	/// <returns>Whether this element will share the guideline with the element specified</returns>
	public override bool CanShareGuidelineWithElement(GuidelinedElementUI element)
	{
		if( ShareGuideline && element != null && element.Element is LifelineDefinition )
		{
			LifelineNodeItem state = element as LifelineNodeItem;
			if( state != null && _lifeline == state._lifeline)
			{
				return false;
			}
			else
			{
				return true;
			}
		}
		return false;
	}

	public override int GetHeightGuidelineToBottom()
	{
		return _textSize.Height/2;
	}

	public override int GetHeightTopToGuideline()
	{
		return _textSize.Height/2;
	}
	#endregion
	
	public override bool AdjustFlowRectangleSize(int topBoundary, Rectangle cr, bool flowDraw)
	{
		if( _lifeline != null && ((FlowElementUI)this).ElementModel != null && ClipInfo != null && _stringBuilder != null)
		{
			ElementBase.Appearance2 resolvedAppearance = ResolvedAppearance;
			int x;
			int y;
			((FlowElementUI)this).ElementModel().FindTimePoint(this, _lifeline, LifelineBox, out x, out y, flowDraw);
			int w = ComputeGuidelineOffset( x, y, flowDraw);
			
			Rectangle contentRectangle = _stringBuilder.Layout(resolvedAppearance.StateColors,w);

			int	finalx = ClampGuidelinePosition(x, y, flowDraw, _lifeline.LifelinePoint.X, contentRectangle.Width);

			bool changed = false;
			if (finalx != ClipInfo.Left || contentRectangle.Width != ClipInfo.Width)
			{
				changed = true;
			}

			SetClippingRectangle(new Rectangle(new Point(finalx, topBoundary), contentRectangle.Size));
			
			_textSize = contentRectangle.Size;
			
			PositionElements();
				
			return changed;
		}
		return false;
	}

   
	public override bool MatchesLifeline(Lifeline2 lifeline)
	{
		return _lifeline == lifeline;
	}

	public override void AdjustLifelineGutters()
	{
		if (_lifeline != null)
		{
			int left_width = _lifeline.LifelinePoint.X - ClipInfo.Left;
			int right_width = ClipInfo.Right - _lifeline.LifelinePoint.X;
			_lifeline.AdjustStateWidths(true, left_width, right_width);
		}
		else
			base.AdjustLifelineGutters ();
	}

	public override bool IsCompatibleItemType(long XferItemType)
	{
		switch (XferItemType)
		{
			case 5:
			case 6:
				return true;
		}

		return base.IsCompatibleItemType (XferItemType);
	}

	#region Public Access Properties & Methods

	/// <summary>
	/// Gets the lifeline definition.
	/// </summary>
	/// <returns>The lifeline definition.</returns>
	public new LifelineDefinition ElementModel
	{

		get
		{
			return Element as LifelineDefinition;
		}
	}

	public override bool IsDisplayable
	{
		get
		{
			return base.IsDisplayable && _lifeline != null;
		}
	}

	public override long ItemType{
		get
		{
			return 5;
		}
	}

	public override bool ShareGuideline
	{
		get
		{
			return (ElementModel != null 
						&& 
					(ElementModel.IsAbstractState && !ElementModel.IsFinal));
		}
	}
	#endregion
}
