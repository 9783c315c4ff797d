/*
 * Lays out a horizontal row of child element views inside a sequence header, with one lifeline
 * marker at the group's left edge and one at its right edge. MinimumRequiredSize adds up the
 * widths of visible children with spacing and padding. PositionElements picks a spacing from the
 * header's layout rule, aligns the row and places each visible child from left to right through
 * ComputeRectangle. The spacing, row offset and tallest lifeline offset it works out are kept in
 * fields and read back later, for example by a child's ComputeRectangle through GetLifelineHeight,
 * so they hold values only after PositionElements has run. The markers are created in
 * BuildElementUIs and are searched only after the children in every lookup.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using Infragistics.Shared;
using Dalriza.SDB;
using Dalriza.SDB.Sequence;
using System.Drawing.Drawing2D;

public partial class ElementGroupUI : DiagramElementUI
{
	/// <summary>
	/// Fallback height, scaled by PerformDUScaling, used when no visible child reports a positive
	/// height.
	/// </summary>
	public static readonly Colour DefaultHeight = Colour.Create(1.3125, Colour.INCH);

	/// <summary>
	/// Spacing chosen by the last PositionElements call, returned by GetLifelineSpacing.
	/// </summary>
	private int _headerWidth = 0;
	/// <summary>
	/// Distance of the first child from the group's left edge, set by PositionElements.
	/// </summary>
	private int _headerOffset = 0;
	/// <summary>
	/// Largest lifeline offset among visible children at the last layout, returned by
	/// GetLifelineHeight.
	/// </summary>
	private int _headerHeight = 0;

	public ElementGroupUI()
	{
		subElementUIList = new Dalriza.StrictArrayList(typeof(ElementUI));
	}

	public override Size MinimumRequiredSize()
	{
		Size minSize = new Size(0, 0);

		SequenceHeader info = ElementModel;
		int spacing = 0;
		if (info != null)
		{
			// JustFit and EvenlySpaced can shrink down to the minimum spacing, so the minimum size
			// is measured with it; every other layout is measured with the full header spacing.
			spacing = Diagram.PerformDUScaling((info.HeaderLayout == SequenceHeader.HeaderLayoutAlgorithm.JustFit || info.HeaderLayout == SequenceHeader.HeaderLayoutAlgorithm.EvenlySpaced) ? info.MinimumSpacing : info.HeaderSpacing, false);
		}
		minSize.Width += spacing;

		foreach (ElementUI elem in subElementUIList)
		{
			if (!elem.IsVisible)
				continue;
	
			Size elemSize = elem.MinimumRequiredSize();

			int leftPadding;
			int rightPadding;
			elem.GetPadding(out leftPadding, out rightPadding);

			if (elemSize.Height > minSize.Height)
				minSize.Height = elemSize.Height;

			minSize.Width += elemSize.Width;
			// Only the part of each padding beyond half the spacing is added, so left padding 15
			// with spacing 20 adds 5.
			minSize.Width += Math.Max(0, leftPadding-(spacing/2));
			minSize.Width += Math.Max(0, rightPadding-(spacing/2));
			minSize.Width += spacing;
		}

		if (minSize.Height <= 0)
			minSize.Height = Diagram.PerformDUScaling(DefaultHeight, true);
		// Drops the spacing added after the last child. With spacing 20 and two 50-wide children
		// without padding, the width is 20 + 70 + 70 - 20 = 140; with no visible children it is 0.
		minSize.Width -= spacing;

		return minSize;
	}

	public override void PositionElements()
	{
		SequenceHeader info = ElementModel;
		if (info == null)
			return;

		if (_endMarker != null)
		{
			_endMarker.SetLeft(Rectangle.Left);
		}
		if (_startMarker != null)
		{
			_startMarker.SetLeft(Rectangle.Right);
		}

		int spacing = Diagram.PerformDUScaling(info.HeaderSpacing, false);
		int minSpacing = Diagram.PerformDUScaling(info.MinimumSpacing, false);

		// Visible children report their own width and slot count, and one child may count as more
		// than one slot.
		int totalWidth = 0;
		int totalCount = 0;
		foreach (ElementUI elem in subElementUIList)
		{
			if (elem.IsVisible)
			{
				totalWidth += elem.GetSpacingElementWidth();
				totalCount += elem.GetSpacingElementCount();
			}
		}

		// Even share of the free width per slot, clamped between minSpacing and spacing; Min runs
		// last, so spacing wins if the two conflict. Width 500, totalWidth 300 and 4 slots give
		// 50, kept when the limits are 10 and 60. A count of zero divides by 1.
		int singleSpacing = (Rectangle.Width - totalWidth) / ((totalCount > 0) ? totalCount : 1);
		singleSpacing = Math.Max(singleSpacing, minSpacing);
		singleSpacing = Math.Min(singleSpacing, spacing);

		int newSpacing = singleSpacing;
		// JustFit always uses the minimum spacing and FarAsPossible the full spacing; any other
		// layout keeps the clamped even share.
		if (info.HeaderLayout == SequenceHeader.HeaderLayoutAlgorithm.JustFit)
		{
			newSpacing = minSpacing;
		}
		else if (info.HeaderLayout == SequenceHeader.HeaderLayoutAlgorithm.FarAsPossible)
		{
			newSpacing = spacing;
		}
		else if (info.HeaderLayout == SequenceHeader.HeaderLayoutAlgorithm.EvenlySpaced)
		{
			// EvenlySpaced first widens totalWidth by each child's padding adjustment at the trial
			// spacing, then recomputes and reclamps the share.
			foreach (ElementUI elem in subElementUIList)
			{
				if (elem.IsVisible)
					totalWidth += elem.AdjustTotalWidthForPadding(singleSpacing);
			}
			singleSpacing = (Rectangle.Width - totalWidth) / ((totalCount > 0) ? totalCount : 1);
			singleSpacing = Math.Max(singleSpacing, minSpacing);
			singleSpacing = Math.Min(singleSpacing, spacing);
			newSpacing = singleSpacing;
		}

		_headerWidth = newSpacing;
		// Extent of the whole row, that is the elements plus one spacing between each pair: 300 +
		// 3 * 50 = 450 for four slots.
		int gaps = totalWidth + ((totalCount-1) * newSpacing);

		Size headerOffset = new Size(0, 0);
		// Left starts half a spacing in, Center centres the row plus one pixel, and any other
		// alignment ends the row half a spacing before the right edge.
		if (info.Alignment == SequenceHeader.HeaderAlignment.Left)
		{
			headerOffset.Width = newSpacing/2;
		}
		else if (info.Alignment == SequenceHeader.HeaderAlignment.Center)
		{
			headerOffset.Width = Rectangle.Width/2-gaps/2 + 1;
		}
		else
		{
			headerOffset.Width =  Rectangle.Width-gaps-(newSpacing/2);
		}

		_headerOffset = headerOffset.Width;

		foreach (ElementUI elem in subElementUIList)
		{
			if (elem.IsVisible)
				headerOffset.Height = Math.Max(headerOffset.Height, elem.GetLifelineOffset());
		}
		_headerHeight = headerOffset.Height;

		int previousRight = _headerOffset;
		int halfSpacing = _headerWidth/2;

		// The first child's left padding is reduced by the row offset and later ones by half the
		// spacing, so only padding beyond that moves a child right.
		bool firstPassNotComplete = true;
		foreach (ElementUI elem in subElementUIList)
		{
			if (elem.IsVisible)
			{
				int leftPadding;
				int rightPadding;
				elem.GetPadding(out leftPadding, out rightPadding);

				if (!firstPassNotComplete)
					previousRight += Math.Max(0, leftPadding-halfSpacing);
				else
					previousRight += Math.Max(0, leftPadding-_headerOffset);
					
				// The child's rectangle is set before its own layout runs, and its width is read
				// only after both.
				elem.ComputeRectangle(previousRight, this);
				elem.PositionElements();
				// Advance past the child, then one spacing, then any right padding beyond half the
				// spacing.
				previousRight += elem.Rectangle.Width + _headerWidth;
				previousRight += Math.Max(0, rightPadding-halfSpacing);
				firstPassNotComplete = false;
			}
		}

		base.PositionElements ();
	}

	public ElementUIList GetLifelinedElements(bool includeEndLifeLines)
	{
		ElementUIList list = new ElementUIList(subElementUIList.Count);
		foreach (ElementUI elem in subElementUIList)
		{
			elem.AddLifelinedElements(list);
		}

		// The left marker goes at index 0 and the right marker at the end, so they bracket the
		// children.
		if (includeEndLifeLines)
		{
			if (_endMarker != null)
				list.Insert(0, _endMarker);

			if (_startMarker != null)
				list.Add(_startMarker);
		}
		return list;
	}

	public ElementUIList GetAllLifelinedElements()
	{
		return GetLifelinedElements(false);
	}

	public LifelineElementUI FindLifelinedElementUI(ElementData data)
	{
		LifelineElementUI found = null;
		// Children are searched in order and the first match wins; the markers are tried only if
		// every child misses.
		foreach (ElementUI elem in subElementUIList)
		{
			found = elem.GetLifelinedElementUI(data);
			if (found != null)
				break;
		}

		if (found == null && _endMarker != null)
			found = _endMarker.GetLifelinedElementUI(data);

		if (found == null && _startMarker != null)
			found = _startMarker.GetLifelinedElementUI(data);

		return found;
	}

	
	public void DrawClipped(int pageToDraw, Size diagramSize, Graphics graphics,
							Size printArea, int yAdjust, ZLayer levelToDraw)
	{
		GraphicsState saveState = graphics.Save();
		try
		{
			// Page numbers arrive 1-based. diagramSize.Height is used as pages per column, so with
			// Height 2, page 5 becomes index 4, column 2, and the drawing shifts left by two print
			// widths.
			pageToDraw--;

			int horztalPageNum = pageToDraw/diagramSize.Height;
			int vertalPageNum = pageToDraw%diagramSize.Height;

			int xAdjust = horztalPageNum*printArea.Width;

			graphics.TranslateTransform(-xAdjust, 0);
			graphics.TranslateTransform(0, -yAdjust);

			// Clips to one page width and to the group's height plus a pixel above and below,
			// intersected with any clip already set.
			graphics.SetClip(new Rectangle(xAdjust, Rectangle.Top-1, printArea.Width, Rectangle.Height+2), CombineMode.Intersect);

			Draw (graphics, Rectangle.Empty, levelToDraw);
		}
		finally
		{
			// Restoring in finally undoes the transforms and the clip even if Draw throws.
			graphics.Restore(saveState);
		}
	}

	public override DiagramElementUI GetMatchingElementUI(DiagramElement element)
	{
		DiagramElementUI node = base.GetMatchingElementUI (element);
		if(node==null && _endMarker != null)
			node = _endMarker.GetMatchingElementUI (element);
		if(node==null && _startMarker != null)
			node = _startMarker.GetMatchingElementUI (element);
		return node;
	}
	
	public void DrawBodyPortions(Graphics graphics, BodyElementUI node, ZLayer inputLayerLevel)
	{
		foreach (ElementUI elem in subElementUIList)
		{
			elem.DrawBodyPortion(graphics, node, inputLayerLevel);
		}
	}

	protected override void BuildElementUIs(ModelUpdateEventType type)
	{
		SequenceHeader info = ElementModel;
		if (info != null)
		{
			// Both markers are recreated on every build, before the base class builds the
			// children.
			_endMarker = (LifelineUI) Diagram.CreateElementUI(StringDecoder.DecodeString("\u0012?;>?(\u001F4,3(547?4."), this); 
			_endMarker.Element = info.StartMarker;

			_startMarker = (LifelineUI) Diagram.CreateElementUI(StringDecoder.DecodeString("\u0012?;>?(\u001F4,3(547?4."), this); 
			_startMarker.Element = info.EndMarker;
		}
		
		base.BuildElementUIs(type);
	}

	protected override void UpdateElementUIs(ModelUpdateEventType type)
	{
		base.UpdateElementUIs(type);

		if (_endMarker != null)
			_endMarker.Update(type);
		if (_startMarker != null)
			_startMarker.Update(type);
	}

	protected override Point[] GetInsertionPositionLines(DiagramElementUI previous, DiagramElementUI next)
	{
		int left = Rectangle.Left;
		int right = Rectangle.Right;
		if (previous != null)
			left = previous.Rectangle.Right;
		if (next != null)
			right = next.Rectangle.Left;

		// The insertion line runs vertically midway between the neighbours, defaulting to the
		// group's edges; previous right 100 and next left 160 give x = 130.
		int middle = left + (right - left) / 2;
		return new Point[] { new Point(middle, Rectangle.Top), new Point(middle, Rectangle.Bottom) };
	}

	protected override bool DoesElementUIContainIPPoint(DiagramElementUI elementUI, Point point, bool includeChildren)
	{
		// A point counts only in the left half of a displayable element.
		if (!elementUI.IsDisplayable)
			return false;

		Rectangle rect = elementUI.Rectangle;
		int center = (rect.Right + rect.Left) / 2;
		return point.X < center;
	}

	public new SequenceHeader ElementModel
	{
		get { return (SequenceHeader) Element; }
	}

	public void SetHeaderElement(SequenceHeader header)
	{
		Element = header;
	}

	public int GetLifelineSpacing()
	{
		return _headerWidth;
	}

	public int GetHeaderOffset()
	{
		return _headerOffset;
	}

	public int GetLifelineHeight()
	{
		return _headerHeight;
	}

	public int GetElementCount()
	{
		return subElementUIList.Count;
	}

	public LifelineUI GetLeftLifeline()
	{
		return _endMarker;
	}

	public LifelineUI GetRightLifeline()
	{
		return _startMarker;
	}

	public override bool IsSelectable
	{
		get { return false; }
	}

	public override bool IsActivatable
	{
		get { return false; }
	}

	public override bool IsDraggable
	{
		get { return false; }
	}

	public override bool IsEditable
	{
		get { return false; }
	}
}
