using System.Collections;
using System.Drawing;
using System.Windows.Forms;
using Dalriza.Controller;

/// <summary>A host whose items can be dragged.</summary>
public interface IItemDragHost
{
	bool PrepareForDragItem(IControllerItem item, ref ControllerMouseEvent mouseEvent, bool overrideDrag);
	bool OnDragItemStart(Point p, bool controlPressed);
	void OnDragItemMove(Point p, bool controlPressed);
	void OnDragItemEnd(Point p, bool controlPressed, bool cancelled);
	void NoDragPerformed();
	void DragKeyDown(KeyEventArgs e);
	void DragKeyUp(KeyEventArgs e);
}

/// <summary>A host with a tool (a pen) that clicks and drags on it.</summary>
public interface IToolHost
{
	void ItemToolMouseMove(Point p);
	void ItemToolClick(Point p);
	bool ItemToolDragStart(Point p, bool controlPressed);
	void ItemToolDragMove(Point p, bool controlPressed);
	void ItemToolDragEnd(Point p, bool controlPressed, bool cancelled);
	void ItemToolDragKeyDown(KeyEventArgs e);
	void ItemToolDragKeyUp(KeyEventArgs e);
}

/// <summary>A host that scrolls while something is dragged near its edges.</summary>
public interface IClipboardHandler
{
	bool DoesDragNeedScrollHorizontal(IControllerItem item, Point p, out int interval, out bool forward);
	bool DoesDragNeedScrollVertical(IControllerItem item, Point p, out int interval, out bool forward);
	void DoDragScrollHorizontal(int distance, bool forward);
	void DoDragScrollVertical(int distance, bool forward);
	Point AdjustDragScrollPoint(IControllerItem item, Point p);
}

/// <summary>A host whose items are edited in place.</summary>
public interface IScrollHandler
{
	bool ShouldEditItem(IControllerItem item, EnterEditModeReason reason);
	Control EditItem(IControllerItem item);
	void ExitEditMode(IControllerItem item, Control editor);
	void CancelEdit(IControllerItem item, Control editor);
	void ClearEdit(IControllerItem item, Control editor);
}

/// <summary>A host whose items are selected.</summary>
public interface IDragHandler
{
	bool HasSelection { get; }
	IControllerItem SelectItemHitTest(Point p, IControllerItem current);
	IControllerItem TranslateItem(IControllerItem item);
	bool IsItemSelected(IControllerItem item);
	bool IsItemSelectableWithCurrentSelection(IControllerItem item);
	bool IsMaxSelectedItemsExceeded(IControllerItem item);
	bool CanChangeSelection(ref bool canDrag);
	void SelectItem(IControllerItem item, bool extend);
	void UnselectItem(IControllerItem item, bool extend);
}

/// <summary>A host that selects ranges of items from a pivot item.</summary>
public interface IPivotHost
{
	IControllerItem GetPivotItem();
	void SetPivotItem(IControllerItem item);
	void SelectRange(IControllerItem from, IControllerItem to, bool extend);
}

/// <summary>A host told when the mouse enters, moves over and leaves its items.</summary>
public interface cR
{
	void MouseEnterItem(IControllerItem item);
	void MouseOverItem(IControllerItem item, Point p);
	void MouseLeaveItem(IControllerItem item);
}

/// <summary>A host that the mouse wheel scrolls and (with Ctrl) zooms.</summary>
public interface IWheelHost
{
	void MouseWheelScroll(int lines, double notches);
	void MouseWheelZoom(int steps, double notches);
}

/// <summary>A host with context menus.</summary>
public interface IContextMenuHost
{
	void ShowContextMenu(Point p, IControllerItem item, object memento);
	void ShowKeyboardContextMenu();
	void ContextDragEnd(Point p, bool controlPressed);
}

/// <summary>A host told about clicks on its items (to show data tips).</summary>
public interface IDataTipHandler
{
	void ItemClicked(IControllerItem item, Point p, bool controlPressed);
	void ItemDoubleClicked(IControllerItem item, Point p, bool controlPressed);
}

/// <summary>A host whose items are stepped through with the Tab key.</summary>
public interface ITabHost
{
	ArrayList GetSelectedItems();
	IControllerItem GetNextTabItem(IControllerItem item);
	IControllerItem GetPreviousTabItem(IControllerItem item);
	void SelectItem(IControllerItem item, bool extend);
	void ScrollTabItemIntoView(IControllerItem item);
	void TabItemSelected(IControllerItem item, bool activate);
}

/// <summary>A host with an insertion point (a caret between items) that the keys and the mouse move.</summary>
public interface IInsertionPositionHandler
{
	IComparableMatch GetInsertionPosition(Point p, bool selectRows);
	IComparableMatch GetCurrentInsertionPosition();
	void SetCurrentInsertionPosition(IComparableMatch position);
	void SetCurrentInsertionPosition(IComparableMatch position, bool scroll);
	IComparableMatch GetPivotInsertionPosition();
	void SetPivotInsertionPosition(IComparableMatch position);
	IComparableMatch MoveInsertionPositionUp(IComparableMatch position, bool control, bool shift);
	IComparableMatch MoveInsertionPositionDown(IComparableMatch position, bool control, bool shift);
	IComparableMatch MoveInsertionPositionLeft(IComparableMatch position, bool control, bool shift);
	IComparableMatch MoveInsertionPositionRight(IComparableMatch position, bool control, bool shift);
	IComparableMatch MoveInsertionPositionPageUp(IComparableMatch position, bool control, bool shift);
	IComparableMatch MoveInsertionPositionPageDown(IComparableMatch position, bool control, bool shift);
	IComparableMatch MoveInsertionPositionHome(IComparableMatch position, bool control, bool shift);
	IComparableMatch MoveInsertionPositionEnd(IComparableMatch position, bool control, bool shift);
	void SelectPositionRange(IComparableMatch from, IComparableMatch to, IComparableMatch pivot, bool selectRows, bool select);
	void UnselectPositionRange(IComparableMatch from, IComparableMatch to, IComparableMatch pivot, bool selectRows, bool select);
	bool InsertionPositionDragStarted();
	void InsertionPositionDragCompleted();
}

/// <summary>An insertion position: positions compare by their order.</summary>
public interface IComparableMatch : System.IComparable
{
	bool Matches(IComparableMatch other);
}

/// <summary>An item that says whether its drag may be cancelled and whether the right button drags it.</summary>
public interface cA
{
	bool IsDragCancellable { get; }
	bool IsRightButtonDraggable { get; }
}

/// <summary>An item told when the mouse enters, moves over and leaves it.</summary>
public interface IMouseTrackable
{
	void OnMouseEnter();
	void OnMouseOver(Point p, ControllerHost host);
	void OnMouseLeave();
}

/// <summary>An item that handles its own clicks.</summary>
public interface IClickHandler
{
	bool IsClickRegion(Point p, bool controlPressed, ControllerHost host);
	void ItemClicked(Point p, bool controlPressed, ControllerHost host);
	void ItemDoubleClicked(Point p, bool controlPressed, ControllerHost host);
}

/// <summary>An item that gives its context menu something to remember it by.</summary>
public interface IContextMenuProvider
{
	object GetContextMenuMemento(Point p, ControllerHost host);
}
