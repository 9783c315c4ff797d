using System;
using System.Drawing;
using Dalriza.SDB;
using Dalriza.SDB.Sequence;

/// <summary>
/// The view of a lifeline's head in the header: a box with the lifeline's name, from which its
/// lifeline runs down the body.
/// </summary>
public class LifelineElementUI : ElementUI
{
	/// <summary>The least width of a head.</summary>
	public static readonly Colour DefaultMinimumWidth = Colour.Create(0.75, Colour.INCH);

	private ContentRenderer m_nameUI;

	public LifelineElementUI()
	{
	}

	public override void Update(ModelUpdateEventType type)
	{
		base.Update(type);
		if (Diagram == null)
			return;
		if (m_nameUI == null || type >= ModelUpdateEventType.ModelChange)
			m_nameUI = Diagram.CreateElementUI(string.Empty, this) as ContentRenderer;
		if (m_nameUI != null)
		{
			m_nameUI.Update(type);
			m_nameUI.Text = GetElementName();
			if (ElementModel != null && ElementModel.DisplayClassifierName && ElementModel.Classifier != null)
				m_nameUI.Text = GetElementName() + " : " + ElementModel.Classifier.ClassifierName;
		}
	}

	/// <summary>
	/// The format of the name: centred in a box with a border.
	/// </summary>
	protected virtual ContentLayout NameLayout
	{
		get
		{
			ContentLayout layout = ResolvedAppearance == null ? new ContentLayout() : ResolvedAppearance.TextAppearance.Clone();
			if (layout.BoxStyle == TextBoxStyle.None || layout.BoxStyle == TextBoxStyle.Default)
				layout.BoxStyle = HeadBoxStyle;
			if (layout.Border.IsNull)
				layout.Border = new LineStyle(Color.Black, 1f);
			if (layout.Fill.IsEmpty)
				layout.Fill = new DiagramColor(Color.White);
			if (layout.HorizontalAlignment == HAlign.Default)
				layout.HorizontalAlignment = HAlign.Center;
			layout.MinNodeWidth = DefaultMinimumWidth;
			return layout;
		}
	}

	/// <summary>
	/// The box the head is drawn in.
	/// </summary>
	protected virtual TextBoxStyle HeadBoxStyle
	{
		get {return TextBoxStyle.Rectangle;}
	}

	public override Size MinimumRequiredSize()
	{
		if (m_nameUI == null)
			return Size.Empty;
		return m_nameUI.Layout(NameLayout, -1).Size;
	}

	public override void ComputeRectangle(int indent, ElementGroupUI group)
	{
		Size size = MinimumRequiredSize();
		Bounds = new Rectangle(indent, group.Rectangle.Top, size.Width, size.Height);
	}

	public override void PositionElements()
	{
		if (m_nameUI != null)
		{
			m_nameUI.Layout(NameLayout, Bounds.Width);
			m_nameUI.MoveTo(Bounds.Location);
		}
	}

	public override int GetLifelineOffset()
	{
		return Bounds.Height;
	}

	public override bool HasLifeline
	{
		get {return true;}
	}

	public override void Draw(Graphics graphics, Rectangle clippingRect)
	{
		if (m_nameUI != null)
		{
			m_nameUI.Paint(graphics, NameLayout);
			if (IsSelected)
				m_nameUI.DrawBorder(graphics, DefaultMargin, DropIndicatorColor);
		}
	}
}
