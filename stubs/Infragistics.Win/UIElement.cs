// Stand-in for the control suite's Windows Forms base library (Infragistics.Win): the UI
// element tree the grid lays itself out in (UIElement and its bases, element collections,
// draw parameters, text/image/button elements and the provider interfaces). Plain stand-ins:
// elements keep their rectangle, parent, children and context, find one another (ancestor,
// descendant, element at a point) and hand mouse/paint calls to their overridable members;
// they draw nothing themselves.
using System;
using System.Collections;
using System.Drawing;
using System.Windows.Forms;

namespace Infragistics.Win
{
	/// <summary>A rectangle of a control's surface with its child elements.</summary>
	public abstract partial class UIElement : IDisposable
	{
		/// <summary>The parent element (what Parent returns).</summary>
		protected UIElement parentElement;
		/// <summary>The child elements; Nothing until the first child is added. Elements that rebuild
		/// their children take this collection over as the list of old elements to reuse.</summary>
		protected UIElementsCollection childElementsCollection;
		/// <summary>True when the child elements must be positioned again.</summary>
		protected bool childElementsCollectionDirty = true;
		private Rectangle rect;
		private object primaryContext;
		private bool enabled = true;
		private bool disposed;
		private IToolTipItem toolTipItem;

		protected UIElement() : this(null) { }

		protected UIElement(UIElement parent)
		{
			this.parentElement = parent;
		}

		public UIElement Parent
		{
			get { return this.parentElement; }
			set { this.parentElement = value; }
		}

		public UIElementsCollection ChildElements
		{
			get
			{
				if (this.childElementsCollection == null)
					this.childElementsCollection = new UIElementsCollection();
				return this.childElementsCollection;
			}
		}


		public bool HasChildElements { get { return this.childElementsCollection != null && this.childElementsCollection.Count > 0; } }

		public Rectangle Rect
		{
			get { return this.rect; }
			set
			{
				if (this.rect != value)
				{
					this.rect = value;
					this.childElementsCollectionDirty = true;
				}
			}
		}

		/// <summary>The rectangle less the borders that are drawn.</summary>
		public Rectangle RectInsideBorders
		{
			get
			{
				Rectangle r = this.rect;
				Padding borders = DrawUtility.CalculateBorderWidths(this.BorderStyle, this.BorderSides, this);
				r.X += borders.Left;
				r.Y += borders.Top;
				r.Width -= borders.Horizontal;
				r.Height -= borders.Vertical;
				if (r.Width < 0) r.Width = 0;
				if (r.Height < 0) r.Height = 0;
				return r;
			}
		}

		/// <summary>The part of the rectangle not clipped by the ancestors.</summary>
		public Rectangle ClipRect
		{
			get
			{
				Rectangle r = this.rect;
				for (UIElement p = this.parentElement; p != null; p = p.parentElement)
				{
					if (p.ClipChildren)
						r.Intersect(p.rect);
				}
				return r;
			}
		}

		public virtual Region Region { get { return null; } }

		public virtual Region ThemedElementRegion { get { return null; } }

		public virtual UIElementBorderStyle BorderStyle { get { return UIElementBorderStyle.None; } }

		public virtual Border3DSide BorderSides { get { return Border3DSide.All; } }

		public virtual UIElementButtonStyle ButtonStyle { get { return UIElementButtonStyle.Default; } }

		public object PrimaryContext
		{
			get { return this.primaryContext; }
			set { this.primaryContext = value; }
		}

		public virtual bool Enabled
		{
			get { return this.enabled && (this.parentElement == null || this.parentElement.Enabled); }
			set { this.enabled = value; }
		}

		public IToolTipItem ToolTipItem
		{
			get { return this.toolTipItem; }
			set { this.toolTipItem = value; }
		}

		/// <summary>The element at the root of the tree: the control's element.</summary>
		public virtual ControlUIElementBase ControlElement
		{
			get
			{
				UIElement e = this;
				while (e.parentElement != null)
					e = e.parentElement;
				return e as ControlUIElementBase;
			}
		}

		public virtual Control Control
		{
			get
			{
				ControlUIElementBase c = this.ControlElement;
				return c != null ? c.Control : null;
			}
		}

		public virtual Cursor Cursor { get { return null; } }

		public virtual bool Adjustable { get { return false; } }

		public virtual ISelectableItem SelectableItem { get { return null; } }

		public virtual AccessibleObject AccessibilityInstance { get { return null; } }

		public virtual bool IsAccessibleElement { get { return false; } }

		/// <summary>The accessible object of the deepest accessible element at the screen point.</summary>
		public AccessibleObject HitTest(int x, int y)
		{
			Control control = this.Control;
			if (control == null)
				return null;
			Point point = control.PointToClient(new Point(x, y));
			for (UIElement e = this.ElementFromPoint(point); e != null; e = e.parentElement)
			{
				if (e.IsAccessibleElement && e.AccessibilityInstance != null)
					return e.AccessibilityInstance;
			}
			return null;
		}

		/// <summary>The accessible object of the first (or last) accessible child element.</summary>
		public AccessibleObject Navigate(AccessibleNavigation navdir)
		{
			if (this.childElementsCollection == null)
				return null;
			bool fromEnd = navdir == AccessibleNavigation.LastChild || navdir == AccessibleNavigation.Up || navdir == AccessibleNavigation.Left || navdir == AccessibleNavigation.Previous;
			int count = this.childElementsCollection.Count;
			for (int i = 0; i < count; i++)
			{
				UIElement child = this.childElementsCollection[fromEnd ? count - 1 - i : i];
				if (child != null && child.IsAccessibleElement && child.AccessibilityInstance != null)
					return child.AccessibilityInstance;
			}
			return null;
		}

		public bool Disposed { get { return this.disposed; } }

		private bool drawing;

		/// <summary>True while the element is drawing itself.</summary>
		public virtual bool IsDrawing { get { return this.drawing || (this.parentElement != null && this.parentElement.IsDrawing); } }

		protected virtual bool ClipSelf { get { return false; } }

		protected virtual bool ClipChildren { get { return false; } }

		protected internal virtual bool WantsMouseHoverNotification { get { return false; } }

		protected virtual bool DrawsFocusRect { get { return false; } }

		#region Context and search

		public object GetContext()
		{
			return this.GetContext(null, true);
		}

		public object GetContext(Type type)
		{
			return this.GetContext(type, true);
		}

		/// <summary>The primary context if it is of the type (any context when type is Nothing), else the
		/// parent's when asked to look up.</summary>
		public virtual object GetContext(Type type, bool checkParentElementContexts)
		{
			if (this.primaryContext != null && (type == null || type.IsInstanceOfType(this.primaryContext)))
				return this.primaryContext;
			if (checkParentElementContexts && this.parentElement != null)
				return this.parentElement.GetContext(type, true);
			return null;
		}

		/// <summary>True when the context is this element's (or, when asked, an ancestor's).</summary>
		public bool HasContext(object context, bool checkParentElementContexts)
		{
			if (context == null)
				return false;
			for (UIElement e = this; e != null; e = checkParentElementContexts ? e.parentElement : null)
			{
				if (e.primaryContext == context)
					return true;
			}
			return false;
		}

		/// <summary>True when no ancestor clips any part of the element.</summary>
		public bool IsFullyVisible
		{
			get { return this.ClipRect == this.rect; }
		}

		public static bool IsContextOfType(object context, Type type)
		{
			return context != null && type != null && type.IsInstanceOfType(context);
		}

		/// <summary>True when the element lies (at any depth) below the ancestor.</summary>
		public bool IsDescendantOf(UIElement ancestor)
		{
			for (UIElement e = this.parentElement; e != null; e = e.parentElement)
			{
				if (e == ancestor)
					return true;
			}
			return false;
		}

		public UIElement GetAncestor(Type type)
		{
			for (UIElement e = this.parentElement; e != null; e = e.parentElement)
			{
				if (type.IsInstanceOfType(e))
					return e;
			}
			return null;
		}

		public UIElement GetDescendant(Type type)
		{
			return this.GetDescendant(type, (object[])null);
		}

		public UIElement GetDescendant(Type type, object context)
		{
			return this.GetDescendant(type, context == null ? null : new object[] { context });
		}

		/// <summary>The first element below this one (itself included) of the type whose contexts
		/// include every one given.</summary>
		public virtual UIElement GetDescendant(Type type, object[] contexts)
		{
			if (type.IsInstanceOfType(this) && this.HasContexts(contexts))
				return this;
			if (!this.ContinueDescendantSearch(type, contexts) || this.childElementsCollection == null)
				return null;
			foreach (UIElement child in this.childElementsCollection)
			{
				if (child == null)
					continue;
				UIElement found = child.GetDescendant(type, contexts);
				if (found != null)
					return found;
			}
			return null;
		}

		private bool HasContexts(object[] contexts)
		{
			if (contexts == null)
				return true;
			foreach (object context in contexts)
			{
				if (context == null)
					continue;
				if (this.GetContext(context.GetType(), true) != context)
					return false;
			}
			return true;
		}

		protected virtual bool ContinueDescendantSearch(Type type, object[] contexts)
		{
			return true;
		}

		/// <summary>The deepest element that contains the point.</summary>
		public UIElement ElementFromPoint(Point point)
		{
			return this.ElementFromPoint(point, false);
		}

		public UIElement ElementFromPoint(Point point, bool ignoreClipping)
		{
			if (!this.Contains(point, ignoreClipping))
				return null;
			this.VerifyChildElements(this.ControlElement, false);
			if (this.childElementsCollection != null)
			{
				for (int i = this.childElementsCollection.Count - 1; i >= 0; i--)
				{
					UIElement child = this.childElementsCollection[i];
					UIElement found = child != null ? child.ElementFromPoint(point, ignoreClipping) : null;
					if (found != null)
						return found;
				}
			}
			return this;
		}

		public bool Contains(Point point)
		{
			return this.Contains(point, false);
		}

		public virtual bool Contains(Point point, bool ignoreClipping)
		{
			return (ignoreClipping ? this.rect : this.ClipRect).Contains(point);
		}

		/// <summary>Takes the first element of the type (and context) out of a list of old child
		/// elements so it can be used again.</summary>
		/// <summary>Takes the first element of the type out of a list of old elements (or only finds it).</summary>
		public static object ExtractExistingElement(IList elements, Type type, bool removeExtractedElement)
		{
			if (elements == null)
				return null;
			for (int i = 0; i < elements.Count; i++)
			{
				object e = elements[i];
				if (e != null && e.GetType() == type)
				{
					if (removeExtractedElement)
						elements.RemoveAt(i);
					return e;
				}
			}
			return null;
		}

		public static UIElement ExtractExistingElement(UIElementsCollection elements, Type type, bool ignoreContext)
		{
			return ExtractExistingElement(elements, type, null, ignoreContext);
		}

		public static UIElement ExtractExistingElement(UIElementsCollection elements, Type type, object context)
		{
			return ExtractExistingElement(elements, type, context, context == null);
		}

		private static UIElement ExtractExistingElement(UIElementsCollection elements, Type type, object context, bool ignoreContext)
		{
			if (elements == null)
				return null;
			for (int i = 0; i < elements.Count; i++)
			{
				UIElement e = elements[i];
				if (e != null && e.GetType() == type && (ignoreContext || e.primaryContext == context))
				{
					elements.RemoveAt(i);
					return e;
				}
			}
			return null;
		}

		/// <summary>The working area of the screen that holds the rectangle.</summary>
		public static Rectangle GetDeskTopWorkArea(Rectangle rect)
		{
			return Screen.GetWorkingArea(rect);
		}

		#endregion

		#region Layout

		/// <summary>Marks the child elements to be positioned again.</summary>
		public void DirtyChildElements()
		{
			this.DirtyChildElements(true);
		}

		public virtual void DirtyChildElements(bool invalidate)
		{
			this.childElementsCollectionDirty = true;
			if (invalidate)
				this.Invalidate();
		}

		/// <summary>Positions the child elements when they are marked dirty.</summary>
		public void VerifyChildElements()
		{
			this.VerifyChildElements(false);
		}

		public void VerifyChildElements(bool recursive)
		{
			this.VerifyChildElements(this.ControlElement, recursive);
		}

		protected virtual void VerifyChildElements(ControlUIElementBase controlElement, bool recursive)
		{
			if (this.childElementsCollectionDirty)
			{
				this.childElementsCollectionDirty = false;
				this.PositionChildElements();
			}
			if (recursive && this.childElementsCollection != null)
			{
				foreach (UIElement child in this.childElementsCollection)
				{
					if (child != null)
						child.VerifyChildElements(controlElement, true);
				}
			}
		}

		protected virtual void PositionChildElements() { }

		public void Offset(int deltaX, int deltaY)
		{
			this.Offset(deltaX, deltaY, true);
		}

		public void Offset(Point delta)
		{
			this.Offset(delta.X, delta.Y, true);
		}

		public virtual void Offset(int deltaX, int deltaY, bool recursive)
		{
			this.rect.Offset(deltaX, deltaY);
			if (recursive && this.childElementsCollection != null)
			{
				foreach (UIElement child in this.childElementsCollection)
				{
					if (child != null)
						child.Offset(deltaX, deltaY, true);
				}
			}
		}

		public void Invalidate()
		{
			this.Invalidate(true);
		}

		public virtual void Invalidate(bool invalidateChildren)
		{
			Control control = this.Control;
			if (control != null && !control.IsDisposed)
				control.Invalidate(this.ClipRect, invalidateChildren);
		}

		public void Refresh()
		{
			this.Invalidate();
		}

		#endregion

		#region Appearance and drawing

		protected virtual void InitAppearance(ref AppearanceData appearance, ref AppearancePropFlags requestedProps) { }

		/// <summary>Resolves the asked-for appearance properties for this element.</summary>
		public void ResolveAppearance(ref AppearanceData appearance, ref AppearancePropFlags requestedProps)
		{
			this.InitAppearance(ref appearance, ref requestedProps);
		}

		/// <summary>Draws the element and its children on the graphics.</summary>
		public void Draw(Graphics graphics, Rectangle invalidRectangle, bool doubleBuffer, AlphaBlendMode alphaBlendMode)
		{
			this.drawing = true;
			try
			{
				this.DrawSelf(graphics, invalidRectangle);
			}
			finally
			{
				this.drawing = false;
			}
		}

		private void DrawSelf(Graphics graphics, Rectangle invalidRectangle)
		{
			this.VerifyChildElements(false);
			UIElementDrawParams drawParams = new UIElementDrawParams(this, graphics, invalidRectangle);
			AppearanceData data = new AppearanceData();
			AppearancePropFlags flags = AppearancePropFlags.AllRender;
			this.InitAppearance(ref data, ref flags);
			drawParams.AppearanceData = data;
			this.OnBeforeDraw();
			if (!this.DrawTheme(ref drawParams))
			{
				this.DrawBackColor(ref drawParams);
				this.DrawImageBackground(ref drawParams);
				this.DrawImage(ref drawParams);
				this.DrawBorders(ref drawParams);
			}
			this.DrawForeground(ref drawParams);
			this.DrawChildElements(ref drawParams);
			this.DrawFocus(ref drawParams);
			this.OnAfterDraw(ref drawParams);
		}

		protected virtual bool DrawTheme(ref UIElementDrawParams drawParams) { return false; }
		protected virtual void DrawBackColor(ref UIElementDrawParams drawParams) { }
		protected virtual void DrawImageBackground(ref UIElementDrawParams drawParams) { }
		protected virtual void DrawImage(ref UIElementDrawParams drawParams) { }
		protected virtual void DrawBorders(ref UIElementDrawParams drawParams) { }
		protected virtual void DrawForeground(ref UIElementDrawParams drawParams) { }
		protected virtual void DrawFocus(ref UIElementDrawParams drawParams) { }
		protected virtual void OnBeforeDraw() { }
		protected virtual void OnAfterDraw(ref UIElementDrawParams drawParams) { }

		protected virtual void DrawChildElements(ref UIElementDrawParams drawParams)
		{
			if (this.childElementsCollection == null)
				return;
			foreach (UIElement child in this.childElementsCollection)
			{
				if (child != null && child.rect.IntersectsWith(drawParams.InvalidRect))
					child.Draw(drawParams.Graphics, drawParams.InvalidRect, false, AlphaBlendMode.Standard);
			}
		}

		protected virtual Rectangle IntersectInvalidRect(Rectangle invalidRect)
		{
			return Rectangle.Intersect(invalidRect, this.rect);
		}

		#endregion

		#region Input

		protected internal virtual bool WantsInputNotification(UIElementInputType inputType, Point point) { return true; }

		protected internal virtual bool OnMouseDown(MouseEventArgs e, bool adjustableArea, ref UIElement captureMouseForElement) { return false; }
		protected internal virtual bool OnMouseUp(MouseEventArgs e) { return false; }
		protected internal virtual void OnMouseMove(MouseEventArgs e) { }
		protected internal virtual void OnMouseEnter() { }
		protected internal virtual void OnMouseLeave() { }
		protected internal virtual void OnMouseHover() { }
		protected internal virtual void OnClick() { }
		protected internal virtual void OnDoubleClick(bool adjustableArea) { }

		public virtual bool SupportsLeftRightAdjustmentsFromPoint(Point point) { return false; }
		public virtual bool SupportsUpDownAdjustmentsFromPoint(Point point) { return false; }
		public virtual Cursor GetAdjustableCursor(Point point) { return null; }
		public virtual void ApplyAdjustment(Point delta) { }
		public virtual void GetAdjustmentRange(Point point, ref UIElementAdjustmentRangeParams range) { }
		public virtual void OnElementAdjustmentAborted() { }

		#endregion

		public void Dispose()
		{
			if (this.disposed)
				return;
			this.disposed = true;
			this.OnDispose();
		}

		protected virtual void OnDispose()
		{
			if (this.childElementsCollection != null)
			{
				foreach (UIElement child in this.childElementsCollection)
				{
					if (child != null)
						child.Dispose();
				}
				this.childElementsCollection.Clear();
			}
		}
	}

	public enum AlphaBlendMode { Optimized = 0, Standard = 1, Disabled = 2 }

	/// <summary>An element's child elements, in drawing order.</summary>
	public partial class UIElementsCollection : IEnumerable
	{
		private readonly ArrayList list = new ArrayList();

		public int Count { get { return this.list.Count; } }

		public UIElement this[int index]
		{
			get { return (UIElement)this.list[index]; }
			set { this.list[index] = value; }
		}

		public void Add(UIElement element) { this.list.Add(element); }
		public void Insert(int index, UIElement element) { this.list.Insert(index, element); }
		public void Remove(UIElement element) { this.list.Remove(element); }
		public void RemoveAt(int index) { this.list.RemoveAt(index); }
		public void Clear() { this.list.Clear(); }
		public bool Contains(UIElement element) { return this.list.Contains(element); }
		public int IndexOf(UIElement element) { return this.list.IndexOf(element); }
		public void AddRange(UIElementsCollection elements) { if (elements != null) this.list.AddRange(elements.list); }
		public UIElement[] All { get { return (UIElement[])this.list.ToArray(typeof(UIElement)); } }
		public IEnumerator GetEnumerator() { return this.list.GetEnumerator(); }
	}

	/// <summary>What an element draws with.</summary>
	public partial struct UIElementDrawParams
	{
		private UIElement element;
		private Graphics graphics;
		private Rectangle invalidRect;
		private AppearanceData appearanceData;

		public UIElementDrawParams(UIElement element, Graphics graphics, Rectangle invalidRect)
		{
			this.element = element;
			this.graphics = graphics;
			this.invalidRect = invalidRect;
			this.appearanceData = new AppearanceData();
		}

		public UIElement Element { get { return this.element; } }
		public Graphics Graphics { get { return this.graphics; } }
		public Rectangle InvalidRect { get { return this.invalidRect; } }
		public Rectangle ElementDrawingRect { get { return this.element != null ? this.element.Rect : Rectangle.Empty; } }

		public AppearanceData AppearanceData
		{
			get { return this.appearanceData; }
			set { this.appearanceData = value; }
		}

		public void DrawImage(Image image, Rectangle rect, bool scaleImage, ImageAttributesHolder attributes)
		{
			if (image != null && this.graphics != null)
				this.graphics.DrawImage(image, rect);
		}

		public void DrawImage(Image image, Rectangle rect, bool scaleImage, System.Drawing.Imaging.ImageAttributes attributes, bool preserveAspectRatio)
		{
			if (image == null || this.graphics == null)
				return;
			if (attributes == null)
				this.graphics.DrawImage(image, rect);
			else
				this.graphics.DrawImage(image, rect, 0, 0, image.Width, image.Height, GraphicsUnit.Pixel, attributes);
		}

		public void DrawImage(Image image, Rectangle rect, bool scaleImage)
		{
			this.DrawImage(image, rect, scaleImage, null);
		}

		public void DrawFocusRectangle(Rectangle rect, Color foreColor, Color backColor)
		{
			if (this.graphics != null)
				ControlPaint.DrawFocusRectangle(this.graphics, rect, foreColor, backColor);
		}

		public void DrawFocusRectangle(Rectangle rect)
		{
			if (this.graphics != null)
				ControlPaint.DrawFocusRectangle(this.graphics, rect);
		}
	}

	public partial class ImageAttributesHolder { }

	public partial class UIElementEventArgs : EventArgs
	{
		private readonly UIElement element;

		public UIElementEventArgs(UIElement element) { this.element = element; }

		public UIElement Element { get { return this.element; } }
	}

	/// <summary>How far an adjustment may go each way, and where the bars are drawn while it goes.</summary>
	public partial struct UIElementAdjustmentRangeParams
	{
		public int maxDeltaLeft;
		public int maxDeltaRight;
		public int maxDeltaUp;
		public int maxDeltaDown;
		public Rectangle upDownAdjustmentBar;
		public Rectangle leftRightAdjustmentBar;
	}

	/// <summary>The accessible object of an element.</summary>
	public partial class UIElementAccessibleObject
	{
		private readonly UIElement element;
		private readonly AccessibleRole role;
		private readonly string name;
		private AccessibleObject accessibleObject;

		public UIElementAccessibleObject(UIElement element, AccessibleRole role, string name)
		{
			this.element = element;
			this.role = role;
			this.name = name;
		}

		public UIElement UIElement { get { return this.element; } }

		/// <summary>The framework accessible object that stands for the element.</summary>
		public AccessibleObject AccessibleObject
		{
			get
			{
				if (this.accessibleObject == null)
					this.accessibleObject = new ElementAccessibleObject(this);
				return this.accessibleObject;
			}
		}

		private sealed partial class ElementAccessibleObject : AccessibleObject
		{
			private readonly UIElementAccessibleObject owner;

			public ElementAccessibleObject(UIElementAccessibleObject owner) { this.owner = owner; }

			public override string Name { get { return this.owner.name; } set { } }
			public override AccessibleRole Role { get { return this.owner.role; } }

			public override System.Drawing.Rectangle Bounds
			{
				get
				{
					UIElement e = this.owner.element;
					Control c = e != null ? e.Control : null;
					return c != null ? c.RectangleToScreen(e.Rect) : Rectangle.Empty;
				}
			}
		}
	}

	/// <summary>The base of text elements.</summary>
	public abstract partial class TextUIElementBase : UIElement
	{
		protected TextUIElementBase(UIElement parent) : base(parent) { }

		public virtual bool MultiLine { get; set; }
		public virtual bool Vertical { get; set; }
		public virtual bool WrapText { get; set; }
	}

	/// <summary>An element the user can size by dragging its edge.</summary>
	public abstract partial class AdjustableUIElement : UIElement
	{
		private readonly bool supportsLeftRightAdjustments;
		private readonly bool supportsUpDownAdjustments;

		protected AdjustableUIElement(UIElement parent, bool supportsLeftRightAdjustments, bool supportsUpDownAdjustments) : base(parent)
		{
			this.supportsLeftRightAdjustments = supportsLeftRightAdjustments;
			this.supportsUpDownAdjustments = supportsUpDownAdjustments;
		}

		public override bool Adjustable { get { return this.supportsLeftRightAdjustments || this.supportsUpDownAdjustments; } }

		public override bool SupportsLeftRightAdjustmentsFromPoint(Point point) { return this.supportsLeftRightAdjustments; }

		public override bool SupportsUpDownAdjustmentsFromPoint(Point point) { return this.supportsUpDownAdjustments; }

		protected virtual bool CanStartAdjustment(MouseEventArgs e) { return true; }

		protected virtual bool DrawAdjustmentBarWhileSizing { get { return true; } }

		protected virtual void OnNewDeltaX(int newDeltaX) { }

		protected virtual void OnNewDeltaY(int newDeltaY) { }
	}

	/// <summary>The element at the root of a control's element tree.</summary>
	public partial class ControlUIElementBase : UIElement
	{
		private readonly Control control;

		public ControlUIElementBase(Control control) : base(null)
		{
			this.control = control;
		}

		public ControlUIElementBase(Control control, IUltraControl ultraControl) : this(control)
		{
			this.ultraControl = ultraControl;
		}

		private readonly IUltraControl ultraControl;

		public IUltraControl UltraControl { get { return this.ultraControl; } }

		public override Control Control { get { return this.control; } }

		public override ControlUIElementBase ControlElement { get { return this; } }

		protected virtual long CurrentState { get { return 0; } }

		protected virtual KeyActionMappingsBase KeyActionMappings { get { return null; } }

		protected virtual bool PerformKeyAction(Enum actionCode, bool shiftKeyDown, bool ctlKeyDown) { return false; }

		/// <summary>True when a mapping takes the key in the current state.</summary>
		internal bool IsKeyMapped(Keys keyData)
		{
			KeyActionMappingsBase mappings = this.KeyActionMappings;
			return mappings != null && mappings.IsKeyMapped(keyData, this.CurrentState);
		}

		/// <summary>Performs, in order, the action of each mapping that takes the key in the state the control is in
		/// when the key is pressed; true when one was performed.</summary>
		internal bool ProcessKeyDown(KeyEventArgs e)
		{
			KeyActionMappingsBase mappings = this.KeyActionMappings;
			if (mappings == null)
				return false;
			long state = this.CurrentState;
			bool performed = false;
			foreach (KeyActionMappingBase mapping in mappings)
			{
				if (mapping.Matches(e.KeyData, state) && this.PerformKeyAction(mapping.ActionCode, e.Shift, e.Control))
					performed = true;
			}
			return performed;
		}

		protected internal virtual bool OnPreMouseDown(ref MouseMessageInfo msgInfo) { return false; }

		/// <summary>The element the mouse was last over.</summary>
		public UIElement LastElementEntered { get; set; }
	}

	/// <summary>A control of the suite, as its control element knows it.</summary>
	public partial interface IUltraControl
	{
	}

	/// <summary>A mouse message handed to the control element before the element under the mouse.</summary>
	public partial struct MouseMessageInfo
	{
		private MouseEventArgs args;
		private int clickCount;

		public MouseMessageInfo(MouseEventArgs args, int clickCount)
		{
			this.args = args;
			this.clickCount = clickCount;
		}

		public MouseEventArgs MouseEventArgs { get { return this.args; } }
		public int X { get { return this.args != null ? this.args.X : 0; } }
		public int Y { get { return this.args != null ? this.args.Y : 0; } }
		public Point Location { get { return new Point(this.X, this.Y); } }
		public MouseButtons Button { get { return this.args != null ? this.args.Button : MouseButtons.None; } }
		public int ClickCount { get { return this.clickCount; } }
	}

	/// <summary>Supplies the text of a dependent text element.</summary>
	public partial interface IUIElementTextProvider
	{
		string GetText(DependentTextUIElement element);
		bool IsMultiLine(DependentTextUIElement element);
		bool WrapText(DependentTextUIElement element);
		void GetTextPadding(DependentTextUIElement element, ref Size padding);
		bool IsVertical(DependentTextUIElement element);
		void AdjustTextDisplayRect(DependentTextUIElement element, ref Rectangle displayRect);
		System.Drawing.Text.HotkeyPrefix HotkeyPrefix(DependentTextUIElement element);
	}

	/// <summary>Supplies the border, cursor and appearance of an element.</summary>
	public partial interface IUIElementProvider
	{
		UIElementBorderStyle GetBorderStyle(UIElement element);
		Cursor GetCursor(UIElement element);
		Border3DSide GetBorderSides(UIElement element);
		void InitElementAppearance(UIElement element, ref AppearanceData appearance, ref AppearancePropFlags requestedProps);
	}

	/// <summary>Something that shows a tool tip over an element.</summary>
	public partial interface IToolTipItem
	{
		ToolTipInfo GetToolTipInfo(Point mousePosition, UIElement element, UIElement previousToolTipElement, ToolTipInfo toolTipInfoDefault);
	}

	public partial class ToolTipInfo
	{
		public ToolTipInfo() { }

		public string ToolTipText { get; set; }
	}

	/// <summary>Something the user can select (row, cell, column).</summary>
	public partial interface ISelectableItem
	{
		bool IsDraggable { get; }
		bool IsSelectable { get; }
		bool IsSelected { get; }
		bool IsTabStop { get; }
	}

	/// <summary>A text element that asks its provider for its text.</summary>
	public partial class DependentTextUIElement : TextUIElementBase
	{
		private readonly IUIElementTextProvider provider;

		public DependentTextUIElement(UIElement parent, IUIElementTextProvider provider) : base(parent)
		{
			this.provider = provider;
		}

		public IUIElementTextProvider Provider { get { return this.provider; } }

		public string Text { get { return this.provider != null ? this.provider.GetText(this) : null; } }
	}

	/// <summary>An element showing a text.</summary>
	public partial class TextUIElement : TextUIElementBase
	{
		private string text;

		public TextUIElement(UIElement parent, string text) : base(parent)
		{
			this.text = text;
		}

		public string Text
		{
			get { return this.text; }
			set { this.text = value; }
		}

	}

	/// <summary>An element showing an image.</summary>
	public partial class ImageUIElement : UIElement
	{
		private Image image;

		public ImageUIElement(UIElement parent, Image image) : base(parent)
		{
			this.image = image;
		}

		public Image Image
		{
			get { return this.image; }
			set { this.image = value; }
		}

		public bool Scaled { get; set; }
	}

	/// <summary>A button element: clicked by mouse down and up inside it.</summary>
	public abstract partial class ButtonUIElementBase : UIElement
	{
		private bool pressed;

		protected ButtonUIElementBase(UIElement parent) : base(parent) { }

		public bool IsButtonDown { get { return this.pressed; } }

		public event UIElementEventHandler ElementClick;

		protected internal override bool OnMouseDown(MouseEventArgs e, bool adjustableArea, ref UIElement captureMouseForElement)
		{
			if (e.Button != MouseButtons.Left)
				return false;
			this.pressed = true;
			captureMouseForElement = this;
			return true;
		}

		protected internal override bool OnMouseUp(MouseEventArgs e)
		{
			bool wasPressed = this.pressed;
			this.pressed = false;
			if (wasPressed && this.Rect.Contains(e.X, e.Y))
				this.OnClick();
			return wasPressed;
		}

		protected internal override void OnClick()
		{
			if (!this.ButtonClick())
			{
				UIElementEventHandler handler = this.ElementClick;
				if (handler != null)
					handler(this, new UIElementEventArgs(this));
			}
		}

		/// <summary>Handles a click; True when handled.</summary>
		protected virtual bool ButtonClick() { return false; }
	}

	public delegate void UIElementEventHandler(object sender, UIElementEventArgs e);

	/// <summary>A button element with an image and a text, placed side by side inside its borders.</summary>
	public partial class ImageAndTextButtonUIElement : ButtonUIElementBase
	{
		private UIElementButtonStyle style;
		private bool useTextPlacement = true;
		private ScaleImage scaleImage = ScaleImage.Never;

		public ImageAndTextButtonUIElement(UIElement parent) : base(parent) { }

		public Image Image { get; set; }
		public string Text { get; set; }

		public UIElementButtonStyle Style { get { return this.style; } set { this.style = value; } }

		public override UIElementButtonStyle ButtonStyle { get { return this.style; } }

		/// <summary>True to place the image where the text placement says; False centres it.</summary>
		public bool UseTextPlacement { get { return this.useTextPlacement; } set { this.useTextPlacement = value; } }

		public ScaleImage ScaleImage { get { return this.scaleImage; } set { this.scaleImage = value; } }

		protected override void PositionChildElements()
		{
			UIElementsCollection old = this.childElementsCollection;
			this.childElementsCollection = null;
			Rectangle work = this.RectInsideBorders;
			if (this.Image != null)
			{
				ImageUIElement imageElement = ExtractExistingElement(old, typeof(ImageUIElement), true) as ImageUIElement ?? new ImageUIElement(this, this.Image);
				imageElement.Image = this.Image;
				Size size = this.Image.Size;
				if (this.scaleImage == ScaleImage.Always || (this.scaleImage == ScaleImage.OnlyWhenNeeded && (size.Width > work.Width || size.Height > work.Height)))
				{
					int side = Math.Min(work.Width, work.Height);
					size = new Size(side, side);
					imageElement.Scaled = true;
				}
				Rectangle r = new Rectangle(Point.Empty, size);
				DrawUtility.AdjustHAlign(this.useTextPlacement && !string.IsNullOrEmpty(this.Text) ? HAlign.Left : HAlign.Center, ref r, work);
				DrawUtility.AdjustVAlign(VAlign.Middle, ref r, work);
				imageElement.Rect = r;
				this.ChildElements.Add(imageElement);
				if (this.useTextPlacement)
				{
					work.X = r.Right;
					work.Width = Math.Max(0, this.RectInsideBorders.Right - r.Right);
				}
			}
			if (!string.IsNullOrEmpty(this.Text))
			{
				TextUIElement textElement = ExtractExistingElement(old, typeof(TextUIElement), true) as TextUIElement ?? new TextUIElement(this, this.Text);
				textElement.Text = this.Text;
				textElement.Rect = work;
				this.ChildElements.Add(textElement);
			}
		}
	}

	/// <summary>The plus/minus sign that opens and closes something: a click toggles it.</summary>
	public partial class ExpansionIndicatorUIElement : UIElement
	{
		public ExpansionIndicatorUIElement(UIElement parent) : base(parent) { }

		/// <summary>True while what the indicator stands for is open.</summary>
		public virtual bool IsOpen { get { return false; } }

		/// <summary>Opens what is closed and closes what is open.</summary>
		protected virtual void Toggle() { }

		protected internal override void OnClick()
		{
			this.Toggle();
			this.Invalidate();
		}
	}
}
