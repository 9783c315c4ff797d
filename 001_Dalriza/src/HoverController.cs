/*
 * Tracks which item is under the pointer and turns successive mouse moves into enter, over and
 * leave notifications, sent to the item when it is IMouseTrackable and to p() when atx is a cR.
 * Each move resolves a candidate, by HitTest unless SetCurrentControllerItem supplied one, and
 * compares it with the previous hot item using Matches. The candidate then becomes the new hot
 * item.
 */
using System;
using System.Drawing;

using Dalriza.Controller;

public class HoverController : ControllerBase
{
	IControllerItem pendingHotItem;

	public HoverController(ControllerHost client)
		: base(client)
	{
		if (client == null)
		{
			throw new ArgumentException(StringTable.a(""), StringTable.a("963?4."));
		}
	}

	public override void OnMouseMove(ref ControllerMouseEvent e)
	{
		// An item given through SetCurrentControllerItem replaces the hit test for this one move,
		// even when it is null. A null item then counts as no item, so any current hot item gets
		// MouseLeave.
		if (this.pendingHotItem == null && !this.hotItemAssigned)
		{
			this.pendingHotItem = this.ControllerClient.HitTest(e.Location);
		}
		if (this.pendingHotItem == null)
		{
			if (this.hotItem != null)
			{
				this.MouseLeave(this.hotItem);
			}
		}
		else if (this.hotItem != null)
		{
			if (this.pendingHotItem.Matches(this.hotItem))
			{
				this.MouseOver(this.hotItem, e.Location);
			}
			else
			{
				this.MouseLeave(this.hotItem);
				this.MouseEnter(this.pendingHotItem);
			}
		}
		else
		{
			this.MouseEnter(this.pendingHotItem);
		}
		this.hotItem = this.pendingHotItem;
		this.pendingHotItem = null;
		this.hotItemAssigned = false;
	}

	public override void OnMouseLeave(ref ControllerMouseEvent e)
	{
		if (this.hotItem != null)
		{
			this.MouseLeave(this.hotItem);
		}
		this.hotItem = null;
	}

	public override void SetCurrentControllerItem(IControllerItem hotItem)
	{
		this.hotItemAssigned = true;
		this.pendingHotItem = hotItem;
	}

	protected virtual void MouseLeave(IControllerItem item)
	{
		if (item is IMouseTrackable)
		{
			((IMouseTrackable)item).OnMouseLeave();
		}
		if (this.atx is cR)
		{
			this.p().MouseLeaveItem(item);
		}
	}

	protected virtual void MouseOver(IControllerItem item, Point p)
	{
		if (item is IMouseTrackable)
		{
			((IMouseTrackable)item).OnMouseOver(p, this.atx);
		}
		if (this.atx is cR)
		{
			this.p().MouseOverItem(item, p);
		}
	}

	protected virtual void MouseEnter(IControllerItem item)
	{
		if (item is IMouseTrackable)
		{
			((IMouseTrackable)item).OnMouseEnter();
		}
		if (this.atx is cR)
		{
			this.p().MouseEnterItem(item);
		}
	}

	private bool hotItemAssigned = false;

	private IControllerItem hotItem = null;
}
