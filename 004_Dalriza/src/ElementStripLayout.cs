/*
 * Lays out a single row of lanes (RenderState) plus an optional header slot. Each Binding ties a
 * source key to a lane and a width count. AddElement and UpsertElement record bindings and raise
 * lane levels, and InsertLane pushes an occupied lane's binding to a neighbouring lane so a
 * newcomer can take the lane. SyncLaneElements rebuilds lane levels from bindings before
 * MinimumRequiredSize and PositionElements measure and place the lanes with 2-unit gaps, left to
 * right or right to left, followed by the header. Update and ClearAll discard all of this state.
 */
using System;
using System.Collections;
using System.Drawing;
using Dalriza;

public class ElementStripLayout : DiagramElementUI
{
	#region Constructor

    public ElementStripLayout()
    {
    }

    #endregion

	#region Public Methods

	/// <summary>
	/// Draws nothing itself.
	/// </summary>
	public override void Draw(Graphics g, Rectangle clipRect)
	{
	}

    /// <summary>
    /// After the base update, the header, lanes, bindings and selection list are all dropped and
    /// must be rebuilt by later calls.
    /// </summary>
    public override void Update(Dalriza.SDB.ModelUpdateEventType type)
    {
        base.Update (type);

        mBodyElement = null;

        mDistanceElements.Clear();
        mDataElements.Clear();
        mDistanceElementsForDrawing.Clear();
    }

	/// <summary>
	/// Adds Level plus a 2-unit gap for the header and for each lane. A lane whose Pending exceeds
	/// the indent used so far adds the difference, and the last lane's gap is removed. Example:
	/// lanes (Level 10, Pending 0) then (Level 5, Pending 20) give 12, then 7 + 8 (indent 27),
	/// minus 2 = 25. The height is always 1.
	/// </summary>
	public override Size MinimumRequiredSize()
	{
		int width = 0;

		SyncLaneElements();

		if (mBodyElement != null)
			width += mBodyElement.Level + 2;

		int indent = 0;
		foreach (RenderState distanceElement in mDistanceElements)
		{
			width += distanceElement.Level + 2;

			if (indent < distanceElement.Pending)
				width += (distanceElement.Pending - indent);

			indent = Math.Max(indent, distanceElement.Pending) + distanceElement.Level + 2;
		}

		if (mDistanceElements.Count > 0)
			width -= 2;

		width = Math.Max(width, 0);

		return new Size(width, 1);
	}

    /// <summary>
    /// Left-justified, x starts at the left edge, is pushed right by any Pending beyond the indent,
    /// and each lane is placed at x before x moves on by Level + 2. Right-justified, x starts at
    /// the right edge and moves left by the excess Pending and then by Level before placing, so
    /// Bounds.X is the lane's left edge; a 2-unit gap follows. Example, left edge 100: a lane with
    /// Level 10 goes to 100, and a lane with Level 5 and Pending 20 goes to 120.
    /// </summary>
    public override void PositionElements()
    {
		SyncLaneElements();

		//	Start from the left or the right.

		int x;

		if (mLeftJustified)
			x = BoundingRectangle.Left;
		else
			x = BoundingRectangle.Right;

		// Now layout in a single line.

		int indentx = 0;

		foreach (RenderState distanceElement in mDistanceElements)
		{
			if (!mLeftJustified)
			{
				// Right justified
				if (indentx < distanceElement.Pending)
				{
					x -= (distanceElement.Pending - indentx);
					indentx = distanceElement.Pending;
				}

				x -= distanceElement.Level;

				indentx += distanceElement.Level;
			}
			else if (indentx < distanceElement.Pending)
			{
				// Left justified
				x += (distanceElement.Pending - indentx);
				indentx = distanceElement.Pending;
			}

			distanceElement.Bounds = new Rectangle (new Point (x, BoundingRectangle.Y),
				new Size (distanceElement.Level, BoundingRectangle.Height));

			if (mLeftJustified)
			{
				x += distanceElement.Level + 2;
				indentx += distanceElement.Level + 2;
			}
			else
			{
				x -= 2;
				indentx += 2;
			}
		}

		// The header is placed after the lanes, at wherever x ended.
		PositionHeader (ref x);

    }

	/// <summary>
	/// Creates the header slot on the first call and raises its level by width.
	/// </summary>
	public void GetInsertionPositionLinesAt(int width)
	{
		if (mBodyElement == null)
			mBodyElement = new RenderState();

		mBodyElement.RaiseLevel(width);
	}

	/// <summary>
	/// Returns the header slot's bounds, or Rectangle.Empty when there is no header.
	/// </summary>
	public Rectangle ElementModel()
	{
		if (mBodyElement != null)
			return mBodyElement.Bounds;

		return Rectangle.Empty;
	}

	/// <summary>
	/// Creates the first lane if none exists. It targets the first lane when top is true and the
	/// last lane otherwise. An active target lane first has its binding moved out by InsertLane. A
	/// ready binding is then added to the lane, and the lane's level is raised and the lane marked
	/// active.
	/// </summary>
	public void AddElement(bool top,
		object typeKey, object subTypeKey, int width)
	{
		RenderState distanceElement = null;

		if (mDistanceElements.Count == 0)
			mDistanceElements.Add(new RenderState());

		//	Get the first/last element.
		if (top)
			distanceElement = (RenderState) mDistanceElements[0];
		else
			distanceElement = (RenderState) mDistanceElements[mDistanceElements.Count - 1];

		if (distanceElement.IsActive)
			InsertLane(top, distanceElement);

		Binding dataElement = new Binding(typeKey, subTypeKey, width);

		mDataElements.Add(dataElement);

		dataElement.State = distanceElement;
		dataElement.IsReady = true;

		distanceElement.RaiseLevel(width);
		distanceElement.IsActive = true;
	}

	/// <summary>
	/// A null type is ignored. The first ready binding whose Source matches is widened, together
	/// with its lane; otherwise AddElement creates a new binding. Deactivated bindings are not
	/// reused, so re-adding their source creates a second binding.
	/// </summary>
	public void UpsertElement(bool top,
		object type, object subType, int width)
	{
		if (type == null)
			return;

		bool found = false;

		// Look for existing one.
		foreach (Binding dataElement in mDataElements)
		{
			if (dataElement.IsReady && dataElement.Source == type)
			{
				dataElement.RaiseCount(width);

				if (dataElement.State != null)
					dataElement.State.RaiseLevel(width);

				found = true;
				break;
			}
		}

		if (!found)
			AddElement(top, type, subType, width);
	}

	/// <summary>
	/// Matches on Target. Each ready match becomes not ready and its lane inactive, so AddElement
	/// can reuse the lane. The binding itself stays in the list and still counts in
	/// SyncLaneElements.
	/// </summary>
	public void DeactivateElement(object type)
	{
		foreach (Binding dataElement in mDataElements)
		{
			if (dataElement.IsReady && dataElement.Target == type)
			{
				dataElement.IsReady = false;

				if (dataElement.State != null)
				{
					dataElement.State.IsActive = false;
				}
			}
		}
	}

	/// <summary>
	/// Performs the same reset as Update, without the base update.
	/// </summary>
	public void ClearAll()
	{
		mBodyElement = null;

		mDataElements.Clear();
		mDistanceElements.Clear();
		mDistanceElementsForDrawing.Clear();
	}

	/// <summary>
	/// The first binding whose Source matches supplies its lane's bounds.
	/// </summary>
	public Rectangle GetElementBounds(object type)
	{
		foreach (Binding dataElement in mDataElements)
		{
			if (dataElement.Source == type)
				return dataElement.State.Bounds;
		}

		return Rectangle.Empty;
	}

	/// <summary>
	/// Puts the first binding whose Source matches at the front of the selection list. Repeated
	/// calls add duplicates.
	/// </summary>
	public void SelectElement(object sDataType)
	{
		foreach (Binding dataElement in mDataElements)
		{
			if (dataElement.Source == sDataType)
			{
				mDistanceElementsForDrawing.Insert(0, dataElement);
				break;
			}
		}
	}

	/// <summary>
	/// With left true, the front entry (the latest selection) has its lane's Pending raised;
	/// otherwise the back entry (the earliest) does. An empty list or an entry without a lane
	/// changes nothing.
	/// </summary>
	public void ResizeSelection(bool left, int type)
	{
		if (left)
		{
			if (mDistanceElementsForDrawing.Count > 0)
			{
				Binding dataElement = (Binding) mDistanceElementsForDrawing[0];
				if (dataElement.State != null)
				{
					dataElement.State.RaisePending(type);
					return;
				}
			}
		}
		else if (mDistanceElementsForDrawing.Count > 0)
		{
			Binding dataElement = (Binding) mDistanceElementsForDrawing[
				mDistanceElementsForDrawing.Count - 1];

			if (dataElement.State != null)
				dataElement.State.RaisePending(type);
		}
	}

	/// <summary>
	/// Removes every entry whose Target matches, restarting the scan after each removal. The loop
	/// ends after a full pass removes nothing.
	/// </summary>
	public void DeselectElement(object target)
	{
		bool done = false;

		while (!done && mDistanceElementsForDrawing.Count > 0)
		{
			done = true;

			for (int index = mDistanceElementsForDrawing.Count - 1; index >= 0; index--)
			{
				Binding dataElement = (Binding) mDistanceElementsForDrawing[index];

				if (dataElement.Target == target)
				{
					mDistanceElementsForDrawing.Remove(dataElement);
					done = false;
					break;
				}
			}
		}
	}

	/// <summary>
	/// Clears Pending on every lane. Levels and bindings are left as they are.
	/// </summary>
	public void ResetLanes()
	{
		foreach (RenderState distanceElement in mDistanceElements)
			distanceElement.ClearPending();
	}

	/// <summary>
	/// Matches Source across all bindings, ready or not. ContainsTarget does the same for Target.
	/// </summary>
	public bool ContainsElement(object type)
	{
		foreach (Binding dataElement in mDataElements)
		{
			if (dataElement.Source == type)
				return true;
		}

		return false;
	}

	public bool ContainsTarget(object target)
	{
		foreach (Binding dataElement in mDataElements)
		{
			if (dataElement.Target == target)
				return true;
		}

		return false;
	}

	/// <summary>
	/// True while at least one binding has not been deactivated.
	/// </summary>
	public bool HasActiveElements()
	{
		foreach (Binding dataElement in mDataElements)
		{
			if (dataElement.IsReady)
				return true;
		}

		return false;
	}

	#endregion

	#region Private Methods

	/// <summary>
	/// Places the header slot at x with the same step rule as a lane: right-justified, x first
	/// moves left by Level. Afterwards x moves past the slot plus a 2-unit gap. Without a header, x
	/// is unchanged.
	/// </summary>
	protected void PositionHeader(ref int x)
	{
		if (mBodyElement != null)
		{
			if (!mLeftJustified)
				x -= mBodyElement.Level;

			mBodyElement.Bounds = new Rectangle(
				new Point(x, BoundingRectangle.Y),
				new Size (mBodyElement.Level, BoundingRectangle.Height));
					
			if (mLeftJustified)
				x += mBodyElement.Level + 2;
			else
				x -= 2;
		}
	}

	/// <summary>
	/// Resets each lane with ClearLevel and then raises it by the Count of every binding attached
	/// to it, ready or not. A lane that InsertLane moved a binding off therefore no longer carries
	/// that binding's width.
	/// </summary>
	protected void SyncLaneElements()
	{
		foreach (RenderState distanceElement in mDistanceElements)
		{
			distanceElement.ClearLevel();

			foreach (Binding dataElement in mDataElements)
			{
				if (dataElement.State == distanceElement)
					distanceElement.RaiseLevel(dataElement.Count);
			}
		}
	}

	/// <summary>
	/// Moves the last ready binding on the lane one step inward: to the next index for top, or the
	/// previous index otherwise. When no lane exists there, one is appended or prepended. An active
	/// neighbour is shifted first, recursively. Example: with a single active lane A,
	/// AddElement(top) appends lane B, moves A's binding to B and frees A for the new binding.
	/// </summary>
	protected void InsertLane(bool top,
		RenderState distanceElement)
	{
		Binding movedElement = null;

		foreach (Binding dataElement in mDataElements)
		{
			if (dataElement.IsReady && dataElement.State == distanceElement)
				movedElement = dataElement;
		}

		int index = mDistanceElements.IndexOf(distanceElement);
		int newIndex;

		if (top)
			newIndex = index + 1;
		else
			newIndex = index - 1;

		RenderState newDistanceElement;

		if (newIndex < 0 || newIndex >= mDistanceElements.Count)
		{
			newDistanceElement = new RenderState();

			if (top)
				mDistanceElements.Add(newDistanceElement);
			else
				mDistanceElements.Insert(0, newDistanceElement);
		}
		else
			newDistanceElement = (RenderState) mDistanceElements[newIndex];

		if (newDistanceElement.IsActive)
			InsertLane(top, newDistanceElement);

		movedElement.State = newDistanceElement;
		newDistanceElement.RaiseLevel(movedElement.Count);
		newDistanceElement.IsActive = true;
		distanceElement.IsActive = false;
	}

	#endregion

	#region Private Data

	/// <summary>
	/// Header slot; null until GetInsertionPositionLinesAt creates it.
	/// </summary>
	private RenderState mBodyElement = null;
	private bool mLeftJustified = true;
	/// <summary>
	/// Bindings in the order they were added. Lookups by Source or Target return the earliest
	/// match.
	/// </summary>
	private ArrayList mDataElements = new StrictArrayList(typeof(Binding));
	private ArrayList mDistanceElements = new StrictArrayList(typeof(RenderState));
	/// <summary>
	/// Selection list, with the most recent SelectElement at index 0.
	/// </summary>
	private ArrayList mDistanceElementsForDrawing = new StrictArrayList(typeof(Binding));

	#endregion

	#region Properties

	public bool LeftToRight
	{
		get
		{
			return mLeftJustified;
		}
		set
		{
			mLeftJustified = value;
		}
	}

	public bool HasHeader
	{
		get
		{
			return (mBodyElement != null);
		}
	}

	#endregion

}
