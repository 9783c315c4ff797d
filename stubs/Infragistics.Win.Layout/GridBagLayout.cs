// Stand-in for the control suite's Windows Forms base library (Infragistics.Win.Layout): the
// grid-bag layout the grid's row layouts use. Items (ILayoutItem) are placed in the cells of a
// grid by their constraints (origin, span, weight, insets); the manager works out column
// widths and row heights from the items' preferred sizes and hands each item its rectangle.
using System;
using System.Collections;
using System.Drawing;
using System.Windows.Forms;

namespace Infragistics.Win.Layout
{
	public enum AnchorType { Center = 0, Top, TopRight, Right, BottomRight, Bottom, BottomLeft, Left, TopLeft }

	public enum FillType { None = 0, Both, Horizontal, Vertical }

	[Flags]
	public enum GridBagLayoutAllowSpanSizing { None = 0, Horizontal = 1, Vertical = 2, All = 3 }

	public enum GridBagLayoutAllowMoving { None = 0, AllowAll, AllowSwapping }

	/// <summary>Something the layout places.</summary>
	public partial interface ILayoutItem
	{
		Size PreferredSize { get; }
		Size MinimumSize { get; }
		bool IsVisible { get; }
	}

	/// <summary>Where and how big an item is in the grid of cells.</summary>
	public partial interface IGridBagConstraint
	{
		AnchorType Anchor { get; }
		FillType Fill { get; }
		Insets Insets { get; }
		int OriginX { get; }
		int OriginY { get; }
		int SpanX { get; }
		int SpanY { get; }
		float WeightX { get; }
		float WeightY { get; }
	}

	/// <summary>The space around an item inside its cells.</summary>
	[Serializable]
	public partial class Insets
	{
		private int left, top, right, bottom;

		public Insets() { }

		public Insets(int left, int top, int right, int bottom)
		{
			this.left = left;
			this.top = top;
			this.right = right;
			this.bottom = bottom;
		}

		public int Left { get { return this.left; } set { this.left = value; } }
		public int Top { get { return this.top; } set { this.top = value; } }
		public int Right { get { return this.right; } set { this.right = value; } }
		public int Bottom { get { return this.bottom; } set { this.bottom = value; } }

		public void Reset() { this.left = this.top = this.right = this.bottom = 0; }

		public bool ShouldSerialize() { return this.left != 0 || this.top != 0 || this.right != 0 || this.bottom != 0; }
	}

	/// <summary>A grid-bag constraint with its values kept.</summary>
	[Serializable]
	public partial class GridBagConstraint : IGridBagConstraint, ICloneable
	{
		public const int Relative = -1;
		public const int Remainder = 0;

		private AnchorType anchor = AnchorType.Center;
		private FillType fill = FillType.Both;
		private Insets insets = new Insets();
		private int originX = Relative, originY = Relative, spanX = 1, spanY = 1;
		private float weightX, weightY;

		public GridBagConstraint() { }

		public GridBagConstraint(int originX, int originY, int spanX, int spanY)
		{
			this.originX = originX;
			this.originY = originY;
			this.spanX = spanX;
			this.spanY = spanY;
		}

		public GridBagConstraint(int originX, int originY, int spanX, int spanY, float weightX, float weightY)
			: this(originX, originY, spanX, spanY)
		{
			this.weightX = weightX;
			this.weightY = weightY;
		}

		public AnchorType Anchor { get { return this.anchor; } set { this.anchor = value; } }
		public FillType Fill { get { return this.fill; } set { this.fill = value; } }
		public Insets Insets { get { return this.insets; } set { this.insets = value ?? new Insets(); } }
		public int OriginX { get { return this.originX; } set { this.originX = value; } }
		public int OriginY { get { return this.originY; } set { this.originY = value; } }
		public int SpanX { get { return this.spanX; } set { this.spanX = value; } }
		public int SpanY { get { return this.spanY; } set { this.spanY = value; } }
		public float WeightX { get { return this.weightX; } set { this.weightX = value; } }
		public float WeightY { get { return this.weightY; } set { this.weightY = value; } }

		public object Clone()
		{
			GridBagConstraint copy = (GridBagConstraint)this.MemberwiseClone();
			copy.insets = new Insets(this.insets.Left, this.insets.Top, this.insets.Right, this.insets.Bottom);
			return copy;
		}

		/// <summary>A constraint with the values of any IGridBagConstraint.</summary>
		public static GridBagConstraint From(IGridBagConstraint source)
		{
			GridBagConstraint gc = source as GridBagConstraint;
			if (gc != null)
				return gc;
			gc = new GridBagConstraint(source.OriginX, source.OriginY, source.SpanX, source.SpanY, source.WeightX, source.WeightY);
			gc.anchor = source.Anchor;
			gc.fill = source.Fill;
			if (source.Insets != null)
				gc.insets = source.Insets;
			return gc;
		}
	}

	/// <summary>Where a layout manager puts its items.</summary>
	public partial interface ILayoutContainer
	{
		Rectangle GetBounds(object containerContext);
		void PositionItem(ILayoutItem item, Rectangle itemBounds, object containerContext);
	}

	/// <summary>A layout manager's items, each with its constraint.</summary>
	public partial class LayoutItemsCollection : IEnumerable
	{
		private readonly ArrayList items = new ArrayList();
		private readonly Hashtable constraints = new Hashtable();

		public int Count { get { return this.items.Count; } }

		public ILayoutItem this[int index] { get { return (ILayoutItem)this.items[index]; } }

		public void Add(ILayoutItem item, object constraint)
		{
			if (!this.items.Contains(item))
				this.items.Add(item);
			this.constraints[item] = constraint;
		}

		public void Remove(ILayoutItem item)
		{
			this.items.Remove(item);
			this.constraints.Remove(item);
		}

		public void Clear()
		{
			this.items.Clear();
			this.constraints.Clear();
		}

		public bool Contains(ILayoutItem item) { return this.items.Contains(item); }

		public object GetConstraint(ILayoutItem item) { return this.constraints[item]; }

		public IEnumerator GetEnumerator() { return this.items.GetEnumerator(); }
	}

	public abstract partial class LayoutManagerBase
	{
		private readonly LayoutItemsCollection layoutItems = new LayoutItemsCollection();

		public LayoutItemsCollection LayoutItems { get { return this.layoutItems; } }

		public abstract Size CalculatePreferredSize(ILayoutContainer container, object containerContext);

		public abstract Size CalculateMinimumSize(ILayoutContainer container, object containerContext);

		public abstract void LayoutContainer(ILayoutContainer container, object containerContext);

		public virtual void InvalidateLayout() { }
	}

	/// <summary>The position of one item in the resolved grid, with its rectangle relative to the container.</summary>
	public partial class GridBagLayoutItemDimensions
	{
		private readonly int originX, originY, spanX, spanY;
		private readonly Rectangle bounds;

		public GridBagLayoutItemDimensions(int originX, int originY, int spanX, int spanY, Rectangle bounds)
		{
			this.originX = originX;
			this.originY = originY;
			this.spanX = spanX;
			this.spanY = spanY;
			this.bounds = bounds;
		}

		public int OriginX { get { return this.originX; } }
		public int OriginY { get { return this.originY; } }
		public int SpanX { get { return this.spanX; } }
		public int SpanY { get { return this.spanY; } }
		public Rectangle Bounds { get { return this.bounds; } }
	}

	public partial class GridBagLayoutItemDimensionsCollection : IEnumerable
	{
		private readonly Hashtable dimensions = new Hashtable();
		private readonly ArrayList order = new ArrayList();
		private int[] columnWidths = new int[0];
		private int[] rowHeights = new int[0];

		public GridBagLayoutItemDimensions this[ILayoutItem item] { get { return (GridBagLayoutItemDimensions)this.dimensions[item]; } }

		public int Count { get { return this.order.Count; } }

		public bool Exists(ILayoutItem item) { return this.dimensions.ContainsKey(item); }

		public int[] ColumnWidths { get { return this.columnWidths; } }

		internal void Add(ILayoutItem item, GridBagLayoutItemDimensions dims)
		{
			this.dimensions[item] = dims;
			this.order.Add(item);
		}

		internal void SetMetrics(int[] widths, int[] heights)
		{
			this.columnWidths = widths;
			this.rowHeights = heights;
		}

		public IEnumerator GetEnumerator() { return this.order.GetEnumerator(); }
	}

	/// <summary>Lays its items out in a grid of cells: each column as wide as its widest item (an
	/// item spanning columns shares its width among them), each row as tall as its tallest, extra
	/// space given out by weight.</summary>
	public partial class GridBagLayoutManager : LayoutManagerBase
	{
		private int[] columnWidths = new int[0];
		private int[] rowHeights = new int[0];

		public int[] ColumnWidths { get { return this.columnWidths; } }
		public int[] RowHeights { get { return this.rowHeights; } }

		private sealed partial class Placed
		{
			public ILayoutItem Item;
			public int X, Y, SpanX, SpanY;
			public GridBagConstraint Constraint;
		}

		private ArrayList Place()
		{
			ArrayList placed = new ArrayList();
			int nextX = 0, nextY = 0;
			foreach (ILayoutItem item in this.LayoutItems)
			{
				if (!item.IsVisible)
					continue;
				object c = this.LayoutItems.GetConstraint(item) ?? item as IGridBagConstraint;
				GridBagConstraint gc = c is IGridBagConstraint ? GridBagConstraint.From((IGridBagConstraint)c) : new GridBagConstraint();
				Placed p = new Placed();
				p.Item = item;
				p.Constraint = gc;
				p.X = gc.OriginX >= 0 ? gc.OriginX : nextX;
				p.Y = gc.OriginY >= 0 ? gc.OriginY : nextY;
				p.SpanX = Math.Max(1, gc.SpanX);
				p.SpanY = Math.Max(1, gc.SpanY);
				nextX = p.X + p.SpanX;
				nextY = p.Y;
				placed.Add(p);
			}
			return placed;
		}

		private void Measure(ArrayList placed, bool minimum)
		{
			int cols = 0, rows = 0;
			foreach (Placed p in placed)
			{
				cols = Math.Max(cols, p.X + p.SpanX);
				rows = Math.Max(rows, p.Y + p.SpanY);
			}
			int[] widths = new int[cols];
			int[] heights = new int[rows];
			foreach (Placed p in placed)
			{
				Size size = minimum ? p.Item.MinimumSize : p.Item.PreferredSize;
				Insets ins = p.Constraint.Insets;
				int w = size.Width + ins.Left + ins.Right;
				int h = size.Height + ins.Top + ins.Bottom;
				int share = (int)Math.Ceiling(w / (double)p.SpanX);
				for (int i = p.X; i < p.X + p.SpanX; i++)
					widths[i] = Math.Max(widths[i], share);
				share = (int)Math.Ceiling(h / (double)p.SpanY);
				for (int i = p.Y; i < p.Y + p.SpanY; i++)
					heights[i] = Math.Max(heights[i], share);
			}
			this.columnWidths = widths;
			this.rowHeights = heights;
		}

		private static int Sum(int[] values, int start, int count)
		{
			int total = 0;
			for (int i = start; i < start + count && i < values.Length; i++)
				total += values[i];
			return total;
		}

		public override Size CalculatePreferredSize(ILayoutContainer container, object containerContext)
		{
			ArrayList placed = this.Place();
			this.Measure(placed, false);
			return new Size(Sum(this.columnWidths, 0, this.columnWidths.Length), Sum(this.rowHeights, 0, this.rowHeights.Length));
		}

		public Size CalculatePreferredSize(Size containerSize, object containerContext)
		{
			return this.CalculatePreferredSize((ILayoutContainer)null, containerContext);
		}

		public override Size CalculateMinimumSize(ILayoutContainer container, object containerContext)
		{
			ArrayList placed = this.Place();
			this.Measure(placed, true);
			return new Size(Sum(this.columnWidths, 0, this.columnWidths.Length), Sum(this.rowHeights, 0, this.rowHeights.Length));
		}

		/// <summary>Each item's cells and rectangle inside the container's bounds.</summary>
		public GridBagLayoutItemDimensionsCollection GetLayoutItemDimensions(ILayoutContainer container, object containerContext)
		{
			ArrayList placed = this.Place();
			this.Measure(placed, false);
			Rectangle bounds = container != null ? container.GetBounds(containerContext) : new Rectangle(Point.Empty, new Size(Sum(this.columnWidths, 0, this.columnWidths.Length), Sum(this.rowHeights, 0, this.rowHeights.Length)));
			this.Stretch(placed, bounds.Size);
			GridBagLayoutItemDimensionsCollection result = new GridBagLayoutItemDimensionsCollection();
			foreach (Placed p in placed)
			{
				Rectangle r = new Rectangle(
					bounds.X + Sum(this.columnWidths, 0, p.X), bounds.Y + Sum(this.rowHeights, 0, p.Y),
					Sum(this.columnWidths, p.X, p.SpanX), Sum(this.rowHeights, p.Y, p.SpanY));
				result.Add(p.Item, new GridBagLayoutItemDimensions(p.X, p.Y, p.SpanX, p.SpanY, r));
			}
			result.SetMetrics(this.columnWidths, this.rowHeights);
			return result;
		}

		private void Stretch(ArrayList placed, Size available)
		{
			this.Spread(this.columnWidths, available.Width, placed, true);
			this.Spread(this.rowHeights, available.Height, placed, false);
		}

		private void Spread(int[] sizes, int available, ArrayList placed, bool horizontal)
		{
			int extra = available - Sum(sizes, 0, sizes.Length);
			if (extra <= 0 || sizes.Length == 0)
				return;
			bool anyWeight = false;
			foreach (Placed p in placed)
				anyWeight |= (horizontal ? p.Constraint.WeightX : p.Constraint.WeightY) > 0;
			if (!anyWeight)
				return;
			double[] weights = new double[sizes.Length];
			double total = 0;
			foreach (Placed p in placed)
			{
				double w = horizontal ? p.Constraint.WeightX : p.Constraint.WeightY;
				int start = horizontal ? p.X : p.Y, span = horizontal ? p.SpanX : p.SpanY;
				for (int i = start; i < start + span; i++)
					weights[i] = Math.Max(weights[i], w / span);
			}
			foreach (double w in weights)
				total += w;
			if (total <= 0)
			{
				for (int i = 0; i < weights.Length; i++)
					weights[i] = 1;
				total = weights.Length;
			}
			int given = 0;
			for (int i = 0; i < sizes.Length; i++)
			{
				int add = i == sizes.Length - 1 ? extra - given : (int)(extra * weights[i] / total);
				sizes[i] += add;
				given += add;
			}
		}

		/// <summary>Gives every item its rectangle in the container.</summary>
		public override void LayoutContainer(ILayoutContainer container, object containerContext)
		{
			if (container == null)
				return;
			GridBagLayoutItemDimensionsCollection dims = this.GetLayoutItemDimensions(container, containerContext);
			foreach (ILayoutItem item in dims)
			{
				Rectangle r = dims[item].Bounds;
				object c = this.LayoutItems.GetConstraint(item);
				if (c is IGridBagConstraint && ((IGridBagConstraint)c).Insets != null)
				{
					Insets ins = ((IGridBagConstraint)c).Insets;
					r = new Rectangle(r.X + ins.Left, r.Y + ins.Top, Math.Max(0, r.Width - ins.Left - ins.Right), Math.Max(0, r.Height - ins.Top - ins.Bottom));
				}
				container.PositionItem(item, r, containerContext);
			}
		}
	}

	/// <summary>What a control gives the grid-bag drag strategy when the user drags or spans an item.</summary>
	public partial interface IGridBagLayoutDragManager
	{
		UltraControlBase Control { get; }
		object GetContainerElementContext();
		Type GetContainerElementType();
		UIElement[] GetLayoutItemElementsFromPoint(Point point);
		ILayoutItem GetLayoutItemFromElement(UIElement element);
		ILayoutItem ItemBeingDragged { get; }
		Hashtable GetResolvedGCs();
		void SetResolvedGCs(Hashtable hash);
		ILayoutItem[] GetVisibleLayoutItems();
		void GetDragItemSpans(ref int spanX, ref int spanY);
		GridBagLayoutItemDimensionsCollection GetLayoutItemDimensions(ILayoutContainer layoutContainer, object containerContext);
		Rectangle GetLayoutContainerRect(UIElement layoutContainerElement);
		Size GetPreferredSize(ILayoutItem layoutItem);
		void SetConstraintsOfDragItem(GridBagConstraint newConstraint);
		bool SetSpanGC(ILayoutItem itemBeingDragged, int spanX, int spanY, int labelSpanX, int labelSpanY, int preferredLabelWidth, int preferredLabelHeight, int preferredCellWidth, int preferredCellHeight);
		GridBagLayoutAllowMoving GetAllowMovingResolved(ILayoutItem layoutItem);
		GridBagLayoutAllowSpanSizing GetAllowSpanSizingResolved(ILayoutItem layoutItem);
	}

	/// <summary>Moves and spans items of a grid-bag layout while the user drags.</summary>
	public partial class GridBagLayoutDragStrategy
	{
		private readonly IGridBagLayoutDragManager manager;

		public GridBagLayoutDragStrategy(IGridBagLayoutDragManager manager) { this.manager = manager; }

		public IGridBagLayoutDragManager Manager { get { return this.manager; } }

		private static GridBagConstraint GC(Hashtable resolvedGCs, ILayoutItem item)
		{
			object c = resolvedGCs[item];
			return c is IGridBagConstraint ? GridBagConstraint.From((IGridBagConstraint)c) : null;
		}

		private static bool Overlaps(GridBagConstraint a, GridBagConstraint b)
		{
			return a.OriginX < b.OriginX + b.SpanX && b.OriginX < a.OriginX + a.SpanX
				&& a.OriginY < b.OriginY + b.SpanY && b.OriginY < a.OriginY + a.SpanY;
		}

		/// <summary>Moves every other item that overlaps the item out of its way (down, or right when asked).</summary>
		public void EnsureItemDoesntOverlap(ILayoutItem item, ILayoutItem[] allItems, Hashtable resolvedGCs, bool moveVertically, bool moveHorizontally, bool preferVertical)
		{
			GridBagConstraint fixedGC = GC(resolvedGCs, item);
			if (fixedGC == null || allItems == null)
				return;
			foreach (ILayoutItem other in allItems)
			{
				if (other == item)
					continue;
				GridBagConstraint gc = GC(resolvedGCs, other);
				if (gc == null || !Overlaps(fixedGC, gc))
					continue;
				gc = (GridBagConstraint)gc.Clone();
				if (preferVertical && moveVertically || !moveHorizontally)
					gc.OriginY = fixedGC.OriginY + fixedGC.SpanY;
				else
					gc.OriginX = fixedGC.OriginX + fixedGC.SpanX;
				resolvedGCs[other] = gc;
			}
		}

		/// <summary>Closes empty rows and columns left between items.</summary>
		public void PackLayout(Hashtable resolvedGCs)
		{
			this.Pack(resolvedGCs, true);
			this.Pack(resolvedGCs, false);
		}

		private void Pack(Hashtable resolvedGCs, bool horizontal)
		{
			ArrayList keys = new ArrayList(resolvedGCs.Keys);
			int max = 0;
			foreach (object key in keys)
			{
				GridBagConstraint gc = GC(resolvedGCs, (ILayoutItem)key);
				if (gc != null)
					max = Math.Max(max, horizontal ? gc.OriginX + gc.SpanX : gc.OriginY + gc.SpanY);
			}
			for (int line = max - 1; line >= 0; line--)
			{
				bool used = false;
				foreach (object key in keys)
				{
					GridBagConstraint gc = GC(resolvedGCs, (ILayoutItem)key);
					if (gc == null)
						continue;
					int start = horizontal ? gc.OriginX : gc.OriginY, span = horizontal ? gc.SpanX : gc.SpanY;
					if (line >= start && line < start + span)
					{
						used = true;
						break;
					}
				}
				if (used)
					continue;
				foreach (object key in keys)
				{
					GridBagConstraint gc = GC(resolvedGCs, (ILayoutItem)key);
					if (gc == null)
						continue;
					int start = horizontal ? gc.OriginX : gc.OriginY;
					if (start > line)
					{
						gc = (GridBagConstraint)gc.Clone();
						if (horizontal) gc.OriginX--; else gc.OriginY--;
						resolvedGCs[key] = gc;
					}
				}
			}
		}
	}
}
