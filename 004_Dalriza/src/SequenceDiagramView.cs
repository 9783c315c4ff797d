/*
 * Lays out and paints the title of a sequence diagram. Update drops the cached layout and bounds,
 * then refreshes the text renderer with the model title. LayoutContent sizes and aligns the title
 * inside an area, and Draw paints it only while it is shown. The model is the EditContext reached
 * through the base model's SequenceDiagram.
 */
using System;
using System.Drawing;
using Dalriza.SDB;

public class SequenceDiagramView : DiagramElementUI
{
	private ContentRenderer titleRenderer = null;
	private ContentLayout titleLayout = null;

	public SequenceDiagramView()
	{
	}

	public override void Draw(Graphics g, Rectangle clipRectangle)
	{
		if (IsTitleVisible)
		{
			base.Draw(g, clipRectangle);
			ContentLayout layout = TitleLayout;
			if (titleRenderer != null)
			{
				titleRenderer.Paint(g, layout);
			}
		}
	}

	public override void Update(ModelUpdateEventType updateType)
	{
		base.Update(updateType);
		titleLayout = null;
		// Negative-size bounds stay in place until LayoutContent or PositionElements assigns real
		// ones.
		Bounds = new Rectangle(0, 0, -1, -1);
		if (ElementModel == null)
		{
			return;
		}
		// A new renderer is made when none exists or the update type's numeric value is 3 or more.
		// Otherwise the existing one is updated in place.
		if (titleRenderer == null || (int)updateType >= 3)
		{
			titleRenderer = View.CreateElementUI(StringDecoder.DecodeString(""), this) as ContentRenderer;
		}
		if (titleRenderer != null)
		{
			titleRenderer.Update(updateType);
			titleRenderer.Text = ElementModel.Title;
		}
	}

	public override Size MinimumRequiredSize()
	{
		return Size.Empty;
	}

	public override void PositionElements()
	{
		base.PositionElements();
		if (titleRenderer != null)
		{
			titleRenderer.Bounds = Bounds;
			titleRenderer.PositionElements();
		}
	}

	public void LayoutContent(Rectangle area)
	{
		if (ElementModel != null && titleRenderer != null)
		{
			// A hidden or empty title takes no space, so its bounds become empty.
			if (!IsTitleVisible || titleRenderer.Text.Length == 0)
			{
				Bounds = Rectangle.Empty;
				return;
			}
			ContentLayout layout = TitleLayout;
			int width = area.Width;
			if (!layout.AutoWidth)
			{
				// Unless the layout sizes itself, the scaled maximum width caps the width. For
				// example, an area 500 wide with a scaled maximum of 300 gives 300.
				width = Math.Min(width, View.PerformDUScaling(layout.MaxWidth, false));
			}
			Rectangle titleBounds = titleRenderer.Layout(layout, width);
			// The area is cut to the title's height, so alignment only shifts the title sideways
			// and keeps it at the top.
			area.Height = titleBounds.Height;
			titleBounds = LayoutElement.AlignRectangle(area, titleBounds.Size, 0, layout.HorizontalAlignment, VAlign.Top);
			Bounds = titleBounds;
			titleRenderer.MoveTo(titleBounds.Location);
		}
	}

	public new EditContext ElementModel
	{
		get
		{
			if (base.ElementModel != null)
			{
				return base.ElementModel.SequenceDiagram;
			}
			return null;
		}
	}

	public bool IsTitleVisible
	{
		get
		{
			return ElementModel != null && ElementModel.ShowTitle;
		}
	}

	public ContentLayout TitleLayout
	{
		get
		{
			// Built from the model once and cached until the next Update clears it.
			if (titleLayout == null && ElementModel != null)
			{
				titleLayout = new ContentLayout();
				ElementModel.ApplyTitleLayout(titleLayout);
			}
			return titleLayout;
		}
	}

	public override bool IsSelectable
	{
		get
		{
			return false;
		}
	}

	public override bool IsActivatable
	{
		get
		{
			return false;
		}
	}

	public override bool IsDraggable
	{
		get
		{
			return false;
		}
	}

	public override bool IsEditable
	{
		get
		{
			return false;
		}
	}
}
