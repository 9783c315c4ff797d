// Stand-in for the control suite's Windows Forms base library (Infragistics.Win): the control
// base of the suite's controls (UltraControlBase, a Windows Forms Control that hosts a UI
// element tree, paints/hit-tests through it and performs the keys its element maps), the
// accessible object bases, and the selection manager/strategy contracts. Plain stand-ins
// beyond what the grid calls.
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using Infragistics.Shared;

namespace Infragistics.Win
{
	public abstract partial class UltraControlBase : Control, IUltraControl, IUltraControlElement
	{
		private int updateCount;
		private bool designerChangeNotificationsDisabled;
		private UIElement lastElementEntered;

		protected UltraControlBase()
		{
			this.SetStyle(ControlStyles.AllPaintingInWmPaint | ControlStyles.OptimizedDoubleBuffer | ControlStyles.ResizeRedraw | ControlStyles.UserPaint, true);
		}

		/// <summary>The element at the root of the control's element tree.</summary>
		protected abstract ControlUIElementBase ControlUIElement { get; }

		UIElement IUltraControlElement.MainUIElement { get { return this.ControlUIElement; } }

		public event Infragistics.Shared.PropertyChangedEventHandler PropertyChanged;
		public event UIElementEventHandler MouseEnterElement;
		public event UIElementEventHandler MouseLeaveElement;

		protected void NotifyPropChange(Enum propId)
		{
			this.NotifyPropChange(propId, null);
		}

		/// <summary>Reports a change of one of the control's properties (with the sub-object change that caused it).</summary>
		protected void NotifyPropChange(Enum propId, PropChangeInfo trigger)
		{
			this.OnPropertyChanged(new Infragistics.Shared.PropertyChangedEventArgs(new PropChangeInfo(this, propId, trigger)));
		}

		protected virtual void OnPropertyChanged(Infragistics.Shared.PropertyChangedEventArgs e)
		{
			Infragistics.Shared.PropertyChangedEventHandler handler = this.PropertyChanged;
			if (handler != null)
				handler(this, e);
		}

		protected virtual void OnMouseEnterElement(UIElementEventArgs e)
		{
			UIElementEventHandler handler = this.MouseEnterElement;
			if (handler != null)
				handler(this, e);
		}

		protected virtual void OnMouseLeaveElement(UIElementEventArgs e)
		{
			UIElementEventHandler handler = this.MouseLeaveElement;
			if (handler != null)
				handler(this, e);
		}

		private bool flatMode;
		private bool supportThemes = true;

		/// <summary>True to draw flat (no 3D borders).</summary>
		[DefaultValue(false)]
		public bool FlatMode
		{
			get { return this.flatMode; }
			set
			{
				if (this.flatMode != value)
				{
					this.flatMode = value;
					this.Invalidate();
				}
			}
		}

		/// <summary>True to draw with the system's visual styles where they are on.</summary>
		[DefaultValue(true)]
		public bool SupportThemes
		{
			get { return this.supportThemes; }
			set
			{
				if (this.supportThemes != value)
				{
					this.supportThemes = value;
					this.Invalidate();
				}
			}
		}

		/// <summary>Scrolls a part of the control by redrawing it: the scrolled rectangle (within the clip
		/// rectangle) is invalidated and returned in updateRect. Returns the region type code (1, simple).</summary>
		protected int ScrollControl(int xAmount, int yAmount, Rectangle scrollRect, Rectangle clipRect, ref Rectangle updateRect, bool erase, bool invalidate, bool scrollChildren, short smoothScrollAmount)
		{
			Rectangle area = clipRect.IsEmpty ? scrollRect : Rectangle.Intersect(scrollRect, clipRect);
			updateRect = area;
			if (scrollChildren)
			{
				foreach (Control child in this.Controls)
				{
					if (area.IntersectsWith(child.Bounds))
						child.Location = new Point(child.Left + xAmount, child.Top + yAmount);
				}
			}
			if (invalidate && this.IsHandleCreated)
				this.Invalidate(area, true);
			return 1;
		}

		/// <summary>True while change notifications to the designer are off.</summary>
		protected bool DesignerChangeNotificationsDisabled
		{
			get { return this.designerChangeNotificationsDisabled; }
			set { this.designerChangeNotificationsDisabled = value; }
		}

		/// <summary>Stops painting until EndUpdate.</summary>
		public virtual void BeginUpdate()
		{
			this.updateCount++;
		}

		public void EndUpdate()
		{
			this.EndUpdate(true);
		}

		public virtual void EndUpdate(bool invalidate)
		{
			if (this.updateCount > 0)
				this.updateCount--;
			if (this.updateCount == 0 && invalidate)
				this.Invalidate();
		}

		/// <summary>At design time, True when a click at the point goes to the control.</summary>
		protected virtual bool IsPointDesignTimeActive(Point pt)
		{
			return false;
		}

		/// <summary>The child control that has the focus, if any.</summary>
		protected Control GetFocusedChildControl()
		{
			foreach (Control child in this.Controls)
			{
				if (child.ContainsFocus)
					return child;
			}
			return null;
		}

		/// <summary>Moves the focus to the next (or previous) control in the tab order.</summary>
		protected void SetFocusToNextControl(bool forward)
		{
			Control parent = this.Parent;
			while (parent != null && !(parent is ContainerControl) && parent.Parent != null)
				parent = parent.Parent;
			if (parent != null)
				parent.SelectNextControl(this, forward, true, true, true);
		}

		protected override void OnPaint(PaintEventArgs e)
		{
			base.OnPaint(e);
			ControlUIElementBase element = this.ControlUIElement;
			if (element != null && this.updateCount == 0)
			{
				element.Rect = this.ClientRectangle;
				element.Draw(e.Graphics, e.ClipRectangle, false, AlphaBlendMode.Standard);
			}
		}

		/// <summary>A key the control element maps in its current state performs its actions; any other key is raised as usual.</summary>
		protected override void OnKeyDown(KeyEventArgs e)
		{
			ControlUIElementBase root = this.ControlUIElement;
			if (root != null && root.ProcessKeyDown(e))
			{
				e.Handled = true;
				return;
			}
			base.OnKeyDown(e);
		}

		/// <summary>The keys the control element maps in its current state are the control's own, not the form's.</summary>
		protected override bool IsInputKey(Keys keyData)
		{
			ControlUIElementBase root = this.ControlUIElement;
			return (root != null && root.IsKeyMapped(keyData)) || base.IsInputKey(keyData);
		}

		private UIElement mouseDownElement;
		private UIElement captureElement;

		private UIElement ElementAt(Point point)
		{
			ControlUIElementBase root = this.ControlUIElement;
			return root != null ? root.ElementFromPoint(point) : null;
		}

		/// <summary>Hands the press to the element under the mouse, or the first of its ancestors that takes it.</summary>
		protected override void OnMouseDown(MouseEventArgs e)
		{
			base.OnMouseDown(e);
			this.mouseDownElement = null;
			this.captureElement = null;
			ControlUIElementBase root = this.ControlUIElement;
			if (root == null)
				return;
			MouseMessageInfo info = new MouseMessageInfo(e, e.Clicks);
			if (root.OnPreMouseDown(ref info))
				return;
			for (UIElement element = this.ElementAt(e.Location); element != null; element = element.Parent)
			{
				if (!element.Enabled || !element.WantsInputNotification(UIElementInputType.MouseDown, e.Location))
					continue;
				UIElement capture = null;
				bool adjustableArea = element.Adjustable && (element.SupportsLeftRightAdjustmentsFromPoint(e.Location) || element.SupportsUpDownAdjustmentsFromPoint(e.Location));
				bool handled = element.OnMouseDown(e, adjustableArea, ref capture);
				if (this.mouseDownElement == null || handled)
					this.mouseDownElement = element;
				if (capture != null)
					this.captureElement = capture;
				if (handled)
					break;
			}
		}

		/// <summary>Hands the release to the element that took the press; a release over it is a click.</summary>
		protected override void OnMouseUp(MouseEventArgs e)
		{
			base.OnMouseUp(e);
			UIElement target = this.captureElement ?? this.mouseDownElement;
			UIElement pressed = this.mouseDownElement;
			this.captureElement = null;
			this.mouseDownElement = null;
			if (target == null)
				return;
			target.OnMouseUp(e);
			if (pressed != null && !(pressed is ButtonUIElementBase))
			{
				for (UIElement element = this.ElementAt(e.Location); element != null; element = element.Parent)
				{
					if (element == pressed)
					{
						pressed.OnClick();
						break;
					}
				}
			}
		}

		protected override void OnDoubleClick(EventArgs e)
		{
			base.OnDoubleClick(e);
			UIElement element = this.ElementAt(this.PointToClient(Control.MousePosition));
			for (; element != null; element = element.Parent)
			{
				if (element.WantsInputNotification(UIElementInputType.MouseDoubleClick, this.PointToClient(Control.MousePosition)))
				{
					element.OnDoubleClick(false);
					break;
				}
			}
		}

		protected override void OnMouseHover(EventArgs e)
		{
			base.OnMouseHover(e);
			for (UIElement element = this.lastElementEntered; element != null; element = element.Parent)
			{
				if (element.WantsMouseHoverNotification)
				{
					element.OnMouseHover();
					break;
				}
			}
		}

		protected override void OnMouseMove(MouseEventArgs e)
		{
			base.OnMouseMove(e);
			UIElement element = this.ElementAt(e.Location);
			if (element != this.lastElementEntered)
			{
				if (this.lastElementEntered != null)
				{
					this.lastElementEntered.OnMouseLeave();
					this.OnMouseLeaveElement(new UIElementEventArgs(this.lastElementEntered));
				}
				this.lastElementEntered = element;
				if (element != null)
				{
					element.OnMouseEnter();
					this.OnMouseEnterElement(new UIElementEventArgs(element));
				}
			}
			UIElement target = this.captureElement ?? element;
			if (target != null)
				target.OnMouseMove(e);
		}

		protected override void OnMouseLeave(EventArgs e)
		{
			base.OnMouseLeave(e);
			if (this.lastElementEntered != null)
			{
				this.lastElementEntered.OnMouseLeave();
				this.OnMouseLeaveElement(new UIElementEventArgs(this.lastElementEntered));
				this.lastElementEntered = null;
			}
		}

		/// <summary>The accessible object of a control with an element tree.</summary>
		public partial class UltraControlAccessibleObject : ControlAccessibleObject
		{
			public UltraControlAccessibleObject(Control owner) : base(owner) { }

			/// <summary>The accessible object of the child control that has the focus.</summary>
			protected AccessibleObject GetFocusedChildControl()
			{
				foreach (Control child in this.Owner.Controls)
				{
					if (child.ContainsFocus)
						return child.AccessibilityObject;
				}
				return null;
			}
		}
	}

	/// <summary>An accessible object that stands for a part of a control (a row, a header).</summary>
	public abstract partial class AccessibleObjectWrapper : AccessibleObject
	{
		protected AccessibleObjectWrapper() { }

		/// <summary>The accessible object handed to accessibility clients: the wrapper itself.</summary>
		public AccessibleObject AccessibleObject { get { return this; } }

		/// <summary>The control whose thread the object's calls run on.</summary>
		protected virtual Control GetMarshallingControl()
		{
			return null;
		}
	}

	#region Selection

	/// <summary>What a control does for its selection strategies: selecting, activating, pivot, dragging.</summary>
	public partial interface ISelectionManager
	{
		bool ActivateItem(ISelectableItem item);
		void ClearInitialSelection();
		void DoDragScrollHorizontal(int timerInterval);
		bool DoesDragNeedScrollHorizontal(Point mouseLoc, ref int timerInterval);
		bool DoesDragNeedScrollVertical(Point mouseLoc, ref int timerInterval);
		void DoDragScrollVertical(int timerInterval);
		void EnterSnakingMode(ISelectableItem item);
		Control GetControl();
		ISelectableItem GetPivotItem(ISelectableItem item);
		ISelectionStrategy GetSelectionStrategy(ISelectableItem item);
		bool IsItemSelectableWithCurrentSelection(ISelectableItem item);
		bool IsMaxSelectedItemsExceeded(ISelectableItem item);
		ISelectableItem ItemNearestPoint(Point point, ISelectableItem lastItem);
		void OnDragEnd(bool cancelled);
		void OnDragMove(ref MouseMessageInfo msginfo);
		bool OnDragStart(ISelectableItem item, Point mousePosition);
		void OnMouseUp(ref MouseMessageInfo msginfo);
		bool SelectItem(ISelectableItem item, bool clearExistingSelection);
		bool SelectRange(ISelectableItem item, bool clearExistingSelection);
		void SetInitialSelection(ISelectableItem item);
		void SetPivotItem(ISelectableItem item, bool isRangeSelect);
		void TranslateItem(ref ISelectableItem item);
		bool UnselectItem(ISelectableItem item, bool clearExistingSelection);
		bool UnselectRange(ISelectableItem item, bool clearExistingSelection);
	}

	/// <summary>How items are selected with mouse and keys.</summary>
	public partial interface ISelectionStrategy
	{
		bool IsMultiSelect { get; }
		bool IsSingleSelect { get; }
		bool CanItemBeNavigatedTo(ISelectableItem item, bool shiftKeyDown, bool ctlKeyDown);
		bool ProcessKeyBoardItem(ISelectableItem item, bool shiftKeyDown, bool ctlKeyDown, bool forceToggle);
	}

	/// <summary>Hands out the selection strategy for each kind of item.</summary>
	public partial interface ISelectionStrategyProvider
	{
		SelectionStrategyBase SelectionStrategyCell { get; }
		SelectionStrategyBase SelectionStrategyRow { get; }
		SelectionStrategyBase SelectionStrategyColumn { get; }
		SelectionStrategyBase SelectionStrategyGroupByRow { get; }
	}

	public abstract partial class SelectionStrategyBase : ISelectionStrategy
	{
		private readonly ISelectionManager manager;

		protected SelectionStrategyBase(ISelectionManager manager) { this.manager = manager; }

		public ISelectionManager SelectionManager { get { return this.manager; } }

		public abstract bool IsMultiSelect { get; }
		public abstract bool IsSingleSelect { get; }

		/// <summary>Any selectable item can be navigated to.</summary>
		public virtual bool CanItemBeNavigatedTo(ISelectableItem item, bool shiftKeyDown, bool ctlKeyDown)
		{
			return item != null && item.IsTabStop;
		}

		/// <summary>Keyboard navigation to the item: activates it and selects it as the strategy allows
		/// (Shift extends, Ctrl moves without selecting, a toggle command flips the item). The manager's
		/// ActivateItem and select members answer whether they were cancelled; true when the item was
		/// activated.</summary>
		public virtual bool ProcessKeyBoardItem(ISelectableItem item, bool shiftKeyDown, bool ctlKeyDown, bool forceToggle)
		{
			if (item == null || this.manager == null || this.manager.ActivateItem(item))
				return false;
			if (!item.IsSelectable || (!this.IsMultiSelect && !this.IsSingleSelect))
				return true;
			if (forceToggle)
			{
				if (item.IsSelected)
					this.manager.UnselectItem(item, false);
				else
					this.manager.SelectItem(item, !this.IsMultiSelect);
			}
			else if (this.IsMultiSelect && shiftKeyDown)
				this.manager.SelectRange(item, !ctlKeyDown);
			else if (!this.IsMultiSelect || !ctlKeyDown)
			{
				this.manager.SetPivotItem(item, false);
				this.manager.SelectItem(item, true);
			}
			return true;
		}
	}

	/// <summary>Nothing can be selected.</summary>
	public partial class SelectionStrategyNone : SelectionStrategyBase
	{
		public SelectionStrategyNone(ISelectionManager manager) : base(manager) { }
		public override bool IsMultiSelect { get { return false; } }
		public override bool IsSingleSelect { get { return false; } }
	}

	/// <summary>One item at a time.</summary>
	public partial class SelectionStrategySingle : SelectionStrategyBase
	{
		public SelectionStrategySingle(ISelectionManager manager) : base(manager) { }
		public override bool IsMultiSelect { get { return false; } }
		public override bool IsSingleSelect { get { return true; } }
	}

	/// <summary>Several items, with Shift for ranges and Ctrl to add.</summary>
	public partial class SelectionStrategyExtended : SelectionStrategyBase
	{
		public SelectionStrategyExtended(ISelectionManager manager) : base(manager) { }
		public override bool IsMultiSelect { get { return true; } }
		public override bool IsSingleSelect { get { return false; } }
	}

	#endregion
}
