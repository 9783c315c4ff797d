/*
 * Drags freely placed diagram items as dashed reversible frames and moves them on drop.
 * PrepareForDrag fixes the grabbed item and each other item's offset from it, and StartDrag resets
 * the frames. Each ContinueDrag erases the last frames, redraws them at the pointer and, every 40
 * moves, requests a repaint. EndDrag erases the frames, moves the items to the final frames unless
 * cancelled, and repaints. m_frames_cleared tells whether frames on screen still need erasing.
 */
using System;
using System.Collections;
using System.Drawing;
using System.Windows.Forms;

/// <summary>
/// Drag tool that previews moved elements as reversible outline frames.
/// </summary>
public class GhostDragTool : EffectDragHandler
{
	private ArrayList m_elements;
	private DiagramElementUI m_primary;
	private Hashtable m_offsets;
	private Point m_grab_offset;
	private Rectangle[] m_frames;
	private bool m_frames_cleared;
	private int m_move_count;
	private Point m_last_point;

	public GhostDragTool(DragContext context) : base(context, true)
	{
		m_elements = new ArrayList();
		m_primary = null;
		m_offsets = new Hashtable();
		m_grab_offset = Point.Empty;
		m_frames_cleared = true;
		m_move_count = 0;
	}

	/// <summary>
	/// A new drag starts with no frames, so the first move draws without erasing.
	/// </summary>
	/// <summary>
	/// Takes the freely placed items of the selection along with the target, each keeping its
	/// offset from the target; false when there is nothing to move.
	/// </summary>
	public virtual bool PrepareForDrag(SelectionHistory selection, DiagramElementUI target, Point pt)
	{
		m_elements.Clear();
		m_offsets.Clear();
		if (target == null || !target.IsFreeElementUI)
			return false;
		m_primary = target;
		Rectangle primaryBounds = ((LayoutElement)target).Bounds;
		// The grab offset is the item's corner relative to the pointer. Bounds at (100,50) grabbed
		// at (110,65) give (-10,-15), so the frame keeps the same grip as the pointer moves.
		m_grab_offset = new Point(primaryBounds.X - pt.X, primaryBounds.Y - pt.Y);
		m_elements.Add(target);
		// The grabbed item goes first with a zero offset. The other items keep their distance from
		// its corner, and the Contains check skips duplicates.
		m_offsets[target] = Point.Empty;
		foreach (DiagramElementUI ui in selection.Items)
		{
			if (ui != target && ui.IsFreeElementUI && !m_elements.Contains(ui))
			{
				Rectangle bounds = ((LayoutElement)ui).Bounds;
				m_elements.Add(ui);
				m_offsets[ui] = new Point(bounds.X - primaryBounds.X, bounds.Y - primaryBounds.Y);
			}
		}
		return true;
	}

	public override bool StartDrag(Point pt, bool copy)
	{
		base.StartDrag(pt, copy);
		m_last_point = View.ConvertClientToLogical(pt);
		// Dropping the old frames makes the first DrawFrames allocate a fresh array, and
		// CurrentEffect erases nothing until frames exist.
		m_frames = null;
		return true;
	}

	public override void ContinueDrag(Point pt, bool copy)
	{
		base.ContinueDrag(pt, copy);
		Point logical = View.ConvertClientToLogical(pt);
		CurrentEffect();
		DrawFrames(logical);
		m_last_point = logical;

		m_move_count++;
		// Once the repaint is requested, the frames are treated as cleared, so the next move does
		// not try to erase them.
		if (m_move_count >= 40)
		{
			m_frames_cleared = true;
			((Control)View).Invalidate();
			m_move_count = 0;
		}
	}

	public override void EndDrag(Point pt, bool copy, bool cancelled)
	{
		base.EndDrag(pt, copy, cancelled);
		CurrentEffect();
		if (!cancelled)
		{
			Rectangle[] frames = ComputeFrameRects(View.ConvertClientToLogical(pt));
			View.MoveElements(m_elements, frames, copy);
		}
		((Control)View).Invalidate(true);
	}

	public override void Draw(Graphics g)
	{
		// A paint of the view is taken to have removed the frames, so the next erase pass is
		// skipped.
		m_frames_cleared = true;
	}

	protected void DrawFrames(Point pt)
	{
		Rectangle[] rects = ComputeFrameRects(pt);
		if (m_frames == null)
			m_frames = new Rectangle[rects.Length];

		for (int i = 0; i < rects.Length; i++)
		{
			m_frames[i] = View.DrawReversibleFrame(rects[i], FrameStyle.Dashed);
		}
		m_frames_cleared = false;
	}

	protected void CurrentEffect()
	{
		if (!m_frames_cleared && m_frames != null)
		{
			foreach (Rectangle frame in m_frames)
			{
				View.ClearReversibleFrame(frame, FrameStyle.Dashed);
			}
		}
	}

	protected Rectangle[] ComputeFrameRects(Point pt)
	{
		// The grabbed frame follows the pointer plus the grab offset, clamped to zero: pointer
		// (5,8) with offset (-10,-15) places it at (0,0). Each item then takes its own size and
		// offset, and any negative corner is clamped to zero as well.
		Rectangle origin = new Rectangle(new Point(Math.Max(0, pt.X + m_grab_offset.X), Math.Max(0, pt.Y + m_grab_offset.Y)), ((LayoutElement)m_primary).Bounds.Size);
		Rectangle[] rects = new Rectangle[m_elements.Count];
		int index = 0;

		foreach (DiagramElementUI ui in m_elements)
		{
			Point offset = (Point)m_offsets[ui];
			Rectangle rect = new Rectangle(origin.Location, ((LayoutElement)ui).Bounds.Size);
			rect.Offset(offset);
			if (rect.Location.X < 0 || rect.Location.Y < 0)
			{
				rect.Location = new Point(Math.Max(0, rect.Location.X), Math.Max(0, rect.Location.Y));
			}
			rects[index++] = rect;
		}
		return rects;
	}
}
