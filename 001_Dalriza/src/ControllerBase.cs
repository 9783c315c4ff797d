using System;
using System.Windows.Forms;

/// <summary>
/// Base of the controllers: holds the host, sends mouse downs and ups to the handler of their button, and hands
/// out the host under each interface the controllers call it through.
/// </summary>
public abstract class ControllerBase : IMouseController, IDisposable
{
	/// <summary>The host whose events this controller handles.</summary>
	protected ControllerHost atx;

	protected ControllerBase(ControllerHost host)
	{
		atx = host;
	}

	/// <summary>The host whose events this controller handles.</summary>
	public ControllerHost ControllerClient
	{
		get { return atx; }
	}

	/// <summary>Whether this controller holds the mouse (the host control has the mouse captured).</summary>
	public virtual bool HasCapture
	{
		get { return atx != null && atx.GetControl() != null && atx.GetControl().Capture; }
	}

	public virtual void SetCurrentControllerItem(IControllerItem item)
	{
	}

	/// <summary>Sends the press to the handler of its button.</summary>
	public virtual bool OnMouseDown(ref ControllerMouseEvent mouseEvent)
	{
		if (mouseEvent.Button == MouseButtons.Left)
			return OnLeftMouseButtonDown(ref mouseEvent);
		if (mouseEvent.Button == MouseButtons.Right)
			return OnRightMouseButtonDown(ref mouseEvent);
		return false;
	}

	/// <summary>Sends the release to the handler of its button.</summary>
	public virtual void OnMouseUp(ref ControllerMouseEvent mouseEvent)
	{
		if (mouseEvent.Button == MouseButtons.Left)
			OnLeftMouseButtonUp(ref mouseEvent);
		else if (mouseEvent.Button == MouseButtons.Right)
			OnRightMouseButtonUp(ref mouseEvent);
	}

	public virtual void OnMouseMove(ref ControllerMouseEvent mouseEvent)
	{
	}

	public virtual void OnMouseLeave(ref ControllerMouseEvent mouseEvent)
	{
	}

	public virtual void OnMouseWheel(MouseEventArgs e)
	{
	}

	public virtual bool OnKeyDown(KeyEventArgs e)
	{
		return false;
	}

	public virtual bool OnKeyUp(KeyEventArgs e)
	{
		return false;
	}

	public virtual void OnDoubleClick()
	{
	}

	public virtual void OnCancelMode()
	{
	}

	public virtual void OnLostCapture()
	{
	}

	public virtual void OnClientDisposed()
	{
	}

	protected virtual bool OnLeftMouseButtonDown(ref ControllerMouseEvent mouseEvent)
	{
		return false;
	}

	protected virtual void OnLeftMouseButtonUp(ref ControllerMouseEvent mouseEvent)
	{
	}

	protected virtual bool OnRightMouseButtonDown(ref ControllerMouseEvent mouseEvent)
	{
		return false;
	}

	protected virtual void OnRightMouseButtonUp(ref ControllerMouseEvent mouseEvent)
	{
	}

	/// <summary>Releases the mouse; when cancelling, the controller's operation is cancelled first.</summary>
	protected virtual void TerminateCapture(bool cancel)
	{
		if (cancel)
			OnCancelMode();
		if (atx != null && atx.GetControl() != null)
			atx.GetControl().Capture = false;
	}

	public void Dispose()
	{
		Dispose(true);
		GC.SuppressFinalize(this);
	}

	protected virtual void Dispose(bool disposing)
	{
	}

	/// <summary>The host as the insertion point handler.</summary>
	protected IInsertionPositionHandler c()
	{
		return atx as IInsertionPositionHandler;
	}

	/// <summary>The host as the host of dragged items.</summary>
	protected IItemDragHost e()
	{
		return atx as IItemDragHost;
	}

	/// <summary>The host as the selection handler.</summary>
	protected IDragHandler f()
	{
		return atx as IDragHandler;
	}

	/// <summary>The host as the pivot (range selection) host.</summary>
	protected IPivotHost g()
	{
		return atx as IPivotHost;
	}

	/// <summary>The host as the in-place edit host.</summary>
	protected IScrollHandler j()
	{
		return atx as IScrollHandler;
	}

	/// <summary>The host as the context menu host.</summary>
	protected IContextMenuHost k()
	{
		return atx as IContextMenuHost;
	}

	/// <summary>The host as the drag scroll handler.</summary>
	protected IClipboardHandler l()
	{
		return atx as IClipboardHandler;
	}

	/// <summary>The host as the tab navigation host.</summary>
	protected ITabHost m()
	{
		return atx as ITabHost;
	}

	/// <summary>The host as the hover host.</summary>
	protected cR p()
	{
		return atx as cR;
	}

	/// <summary>The host as the mouse wheel host.</summary>
	protected IWheelHost q()
	{
		return atx as IWheelHost;
	}

	/// <summary>The host as the tool host.</summary>
	protected IToolHost r()
	{
		return atx as IToolHost;
	}
}
