/*
 * Draws a relationship's name between the lifelines of its source and destination, and turns mouse
 * movement and clicks into link notices for the diagram model. Update finds both lifelines and
 * builds the text renderer. ComputeContentRectangle then sizes the item, and PositionElements
 * hands the clip area to the renderer. The hover methods share linkAction, so that an Enter notice
 * is always followed by one Leave notice.
 */
using System.Drawing;
using System.Windows.Forms;
using System.Xml.Serialization;

using Infragistics.Win;
using Infragistics.Win.UltraWinEditors;
using Infragistics.Win.UltraWinToolbars;
using Infragistics.Win.UltraWinTree;
using Dalriza.SDB.Diagram;

/// <summary>
/// Diagram item that shows a relationship.
/// </summary>
public class RelationshipItem:GuidelinedElementUI, IClickable, IHoverable
{
	public static readonly Colour DefaultAppearance;

	#region Private Properties

	private Lifeline2 _lifeline;
	private Lifeline2 _lifeline2;
	private ContentRenderer _primitive;
	private Size _contentSize;
	protected bool contentComputed;
	/// <summary>
	/// Records whether an Enter notice was sent and no Leave has followed it yet.
	/// </summary>
	protected DiagramLinkAction linkAction = DiagramLinkAction.Leave;
	#endregion

	#region Public Methods And Properties

	public override Cursor GetCursor(Point pt, DataTipContext owner)
	{
		Point lpt = owner.ConvertClientToLogical(pt);
		// The hand cursor shows only when the relationship is faulted and the logical point falls
		// on the name text.
		if (ElementModel != null && ElementModel.IsFaulted && _primitive.ContainsPoint(lpt))
			return Cursors.Hand;
		else
			return Cursors.Default;
	}

	public bool IsClickRegion(Point pt, bool otherSide, DataTipContext owner)
	{
		Point lpt = owner.ConvertClientToLogical(pt);
		// Counts as clickable when there is no relationship, when it is marked Needed, or when the
		// point lies on the name text. The otherSide argument is not used.
		return (ElementModel == null
				|| ElementModel.Needed
				|| _primitive.ContainsPoint(lpt));
	}

	public void ItemClicked (Point hit, bool otherSide, DataTipContext owner)
	{
		((DiagramElementUI)this).ElementModel.LinkStatusChanged(this, DiagramLinkAction.Click);
	}

	public void ItemDoubleClicked(Point hit, bool otherSide, DataTipContext owner)
	{
	}

	public void OnMouseEnter()
	{
		// Entering only resets the state. The Enter notice is sent later from OnMouseOver, once
		// the pointer is over a click region.
		linkAction = DiagramLinkAction.Leave;
	}

	public void OnMouseLeave()
	{
		((DiagramElementUI)this).ElementModel.LinkStatusChanged(this, DiagramLinkAction.Leave);
		linkAction = DiagramLinkAction.Leave;
	}

	public void OnMouseOver(Point pt, DataTipContext owner)
	{
		// Holding the Control key is passed on as otherSide.
		if ( IsClickRegion(pt, ((Control.ModifierKeys & Keys.Control) != 0), owner) )
		{
			// Enter is sent at most once per stay, and only for a faulted relationship.
			if (linkAction == DiagramLinkAction.Leave)
			{
				if (ElementModel != null && ElementModel.IsFaulted)
				{
					((DiagramElementUI)this).ElementModel.LinkStatusChanged(this, DiagramLinkAction.Enter);
					linkAction = DiagramLinkAction.Enter;
				}
			}
		}
		else
		{
			// Leave is sent only to close an earlier Enter.
			if (linkAction == DiagramLinkAction.Enter)
				((DiagramElementUI)this).ElementModel.LinkStatusChanged(this, DiagramLinkAction.Leave);
			linkAction = DiagramLinkAction.Leave;
		}
	}

	/// <summary>
	/// Draws the relationship.
	/// </summary>
	/// <param name="gr">Gr.</param>
	/// <param name="displayArea">Display area.</param>
	public override void Draw(Graphics gr, Rectangle displayArea)
	{
		base.Draw (gr, displayArea);
		if (base.ElementModel != null && ClipInfo != null)
		{
			ElementBase.Appearance2 resolvedAppearance = ResolvedAppearance;

			// A relationship with a fault has its text painted in the background colour.
			if (ElementModel != null && ElementModel.HasFault)
			{
				resolvedAppearance.StateColors.TextColor = resolvedAppearance.BackColor.GetColor();
			}
			if( _primitive != null )
			{
				_primitive.Paint(gr, resolvedAppearance.StateColors);
			}

			if( IsSelected && _primitive != null )
			{
				_primitive.DrawBorder(gr, DiagramElementUI.DefaultMargin, DiagramElementUI.DropIndicatorColor);
			}
		}
		
	}

	/// <summary>
	/// Finds the lifelines the relationship runs between and makes the view of its name.
	/// </summary>
	public override void Update(Dalriza.SDB.ModelUpdateEventType updateType)
	{
		base.Update(updateType);
		RelationshipDefinition element = ElementModel;
		BodyElementUI body = ((FlowElementUI)this).ElementModel();
		// Either lifeline is null when the element, the body, or the matching endpoint can't be
		// found. ComputeContentRectangle then returns an empty rectangle.
		_lifeline = (element == null || body == null) ? null : body.FindLifeline(element.Source);
		_lifeline2 = (element == null || body == null) ? null : body.FindLifeline(element.Destination);
		// The renderer is rebuilt when none exists or when the update is at least a ModelChange.
		// Lighter updates reuse it.
		if (_primitive == null || updateType >= Dalriza.SDB.ModelUpdateEventType.ModelChange)
			_primitive = Diagram == null ? null : Diagram.CreateElementUI(string.Empty, this) as ContentRenderer;
		if (_primitive != null)
		{
			_primitive.Update(updateType);
			_primitive.Text = element == null ? string.Empty : element.Name;
		}
		contentComputed = false;
	}

	/// <summary>
	/// The name stands centred between the two lifelines.
	/// </summary>
	public override Rectangle ComputeContentRectangle(Rectangle parent)
	{
		contentComputed = true;
		if (_lifeline == null || _lifeline2 == null || _primitive == null)
			return Rectangle.Empty;
		int left = System.Math.Min(_lifeline.Location.X, _lifeline2.Location.X);
		int right = System.Math.Max(_lifeline.Location.X, _lifeline2.Location.X);
		Rectangle text = _primitive.Layout(ResolvedAppearance.StateColors, -1);
		// Kept for the guideline height methods below.
		_contentSize = text.Size;
		// Example: lifelines at 100 and 300 with text 80 wide give width 200 and left 100. With
		// text 260 wide, width is 260 and left is 100 + (200 - 260) / 2 = 70, so the text stays
		// centred.
		int width = System.Math.Max(text.Width, right - left);
		return new Rectangle(new Point(left + (right - left - width) / 2, 0), new Size(width, text.Height));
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
		if( _primitive != null )
		{
			_primitive.SetClippingRectangle(ClipInfo);
			_primitive.PositionElements();
		}
	}
	/// <summary>
	/// Called to load the input form based on this item's element
	/// </summary>
	/// <param name="uiForm"></param>
	/// <param name="itemType"></param>
	public override void LoadInputForm(ControlPage uiForm, long itemType)
	{
		RelationshipEditPage dpointUI = uiForm as RelationshipEditPage;
		if( dpointUI != null )
		{
			dpointUI.LoadElement(ElementModel);
		}
	}

	public override int GetHeightGuidelineToBottom()
	{
		return (int)(_contentSize.Height * (1 - 0.8));
	}

	public override int GetHeightTopToGuideline()
	{
		// Puts the guideline about four-fifths of the way down the text, truncated. Text 20 high
		// gives 16 above the guideline.
		return (int)(_contentSize.Height * 0.8);
	}

	public override bool IsCompatibleItemType(long XferItemType)
	{
		switch( XferItemType)
		{
			// Accepts relationship (16) and message (20) item types. Other types are left to the
			// base class.
			case 16:
			case 20:
				return true;
		}

		return base.IsCompatibleItemType (XferItemType);
	}

	#region Public Access Properties & Methods
	public override bool IsClickable
	{
		get
		{
			return true;
		}
	}

	/// <summary>
	/// Hides the base property and is null when the element is not a RelationshipDefinition. The
	/// notice calls use the base model instead.
	/// </summary>
	public new RelationshipDefinition ElementModel
	{
		get
		{
			return Element as RelationshipDefinition;
		}
	}

	public override long ItemType
	{
		get
		{
			 // Matches the type that RelationshipEditPage creates a RelationshipDefinition for.
			 return 16;
		}
	}

	#endregion

	#endregion
}
