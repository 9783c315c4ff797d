using System;
using System.Collections;
using System.Drawing;
using System.Drawing.Drawing2D;

using Dalriza.SDB;

/// <summary>
/// A node element that allows for multiple text elements. These text
/// elements are specified in row and column format (similar to an HTML table)
/// and can be dynamically changed on-the-fly.
/// </summary>
public partial class ElementGrid: LayoutElement
{
	/// <summary>
	/// An inner subclass definition for a cell.
	/// </summary>
	protected class Cell
	{
		private ContentRenderer m_element					= null;	// The text element associated with this cell	
		private ContentLayout m_textFormat					= null;
		private double	  m_width							= 1.0;	// The relative width of the cell
		private int		  m_minimumWidth					= -1;	// The minimum cell width
		private Rectangle m_rectangle						= Rectangle.Empty;
		private bool	  m_displayed						= true;

		/// <summary>
		/// Constructor for objects of this type. Constructs a new cell with the
		/// specified width.
		/// </summary>
		/// <param name="width">The width of this cell.</param>
		public Cell(double width)
		{
			m_width = width;
		}

		public void UpdateUI(ModelUpdateEventType eventType, IDiagramView model, LayoutElement parentElement)
		{
			if((int)eventType>=3 || m_element==null)
			{
				m_element = model.CreateElementUI(ResourceLookup.GetString("MRNOD001"), parentElement) as ContentRenderer;
			}
			if(m_element!=null)
			    m_element.Update(eventType);
		}

		public void Paint(Graphics graphics, ContentLayout textFormat)
		{
			if(Visible && m_element!=null)
			{
				textFormat = GetEffectiveStyle(textFormat);
				m_element.Paint(graphics, textFormat);
			}
		}

		public void Reset()
		{
			if(m_element!=null)
				m_element.ResetText();
			m_minimumWidth = -1;
			m_rectangle = Rectangle.Empty;
		}

		public void ClearStyle()
		{
			m_textFormat = null;
		}

		/// <summary>
		/// Lays out the text element of this cell and keeps the resulting size
		/// </summary>
		public void Measure(ContentLayout textFormat)
		{
			if(m_element!=null && Visible)
			{
				ContentLayout cellFormat = GetEffectiveStyle(textFormat);
				Rectangle rect = m_element.Layout(cellFormat, m_minimumWidth);
				m_rectangle.Size = rect.Size;
			}
		}

		/// <summary>
		/// Moves the text element to this cell's offset within the given bounds
		/// </summary>
		public void Place(Rectangle bounds)
		{
			if(m_element!=null && Visible)
			{
				m_element.MoveTo(new Point(bounds.Left + m_rectangle.X, bounds.Top + m_rectangle.Y));
			}
		}

		protected ContentLayout GetEffectiveStyle(ContentLayout textFormat)
		{
			if(m_textFormat==null)
			{
				m_textFormat = new ContentLayout();
				m_textFormat.BoxStyle = TextBoxStyle.None;
				m_textFormat.TextFormat.SetSettings(textFormat.TextFormat);
			}
			return m_textFormat;
		}

		/// <summary>
		/// Gets/sets the relative width of this cell
		/// </summary>
		public double Weight { get {return m_width;} set {m_width=value;} }

		/// <summary>
		/// Gets the text element for this cell
		/// </summary>
		public ContentRenderer Element { get {return m_element;} }

		/// <summary>
		/// Gets/sets the layout settings of this cell
		/// </summary>
		public ContentLayout Style { get { return m_textFormat; } set { m_textFormat = value; } }

		/// <summary>
		/// Gets/sets the minimum width of this cell
		/// </summary>
		public int Slot { get {return m_minimumWidth;} set {m_minimumWidth=value;} }

		/// <summary>
		/// Gets/sets the rectangle for this cell
		/// </summary>
		public Rectangle Bounds { get {return m_rectangle;} set {m_rectangle=value;} }

		/// <summary>
		/// Gets/sets the point for the bounds of this cell (offset from the origin)
		/// </summary>
		public Point Location { get {return m_rectangle.Location;} set {m_rectangle.Location=value;} }

		/// <summary>
		/// Gets/sets the size  for this cell
		/// </summary>
		public Size Size { get {return m_rectangle.Size;} set {m_rectangle.Size=value;} }

		/// <summary>
		/// True to display this cell or false to ignore display of this cell
		/// </summary>
		public bool Visible { get {return m_displayed;} set {m_displayed=value;} }
	}

	private Size m_minimumRequiredSize						= Size.Empty; // The minimum required size as last calculated
	private int m_minimumRequiredSizeWidth					= -1;
	private ArrayList m_rows								= new ArrayList();
	private int m_currentRow								= -1;

	/// <summary>
	/// Updates this element to reflect any changes that have
	/// occurred in the state of the underlying node of the model.
	/// </summary>
	/// <param name="eventType">The event type of the model update
	/// event.</param>
	public override void Update(ModelUpdateEventType eventType)
	{
		// Reset dependencies
		Reset();

		// Allow sub-elements
		foreach(ArrayList row in m_rows)
		{
			foreach(Cell cell in row)
			{
				cell.UpdateUI(eventType, Model, this);
			}
		}

		// Then, allow further changes
		base.Update(eventType);
	}

	/// <summary>
	/// Resets the row/column information in this object.
	/// </summary>
	public void ClearGroups()
	{
		m_currentRow = -1;
		m_rows.Clear();
	}

	/// <summary>
	/// Adds a new row.
	/// </summary>
	public void BeginGroup()
	{
		m_currentRow++;
		m_rows.Add(new ArrayList());
	}

	/// <summary>
	/// Adds a new column.
	/// </summary>
	/// <param name="width">The width of the new column. Widths should be
	/// relatively specified with values being in the range 0.0 to 1.0. The
	/// final width of a column will be a proportion of the sum of all
	/// values.</param>
	/// <exception cref="System.ArgumentException">The specified width is
	/// not valid.</exception>
	public void AddWeighted(double width)
	{
		if(width<=0)
			throw new System.ArgumentException(ResourceLookup.GetString("MRNOD002"), ResourceLookup.GetString("MRNOD003"));
		ArrayList vCurrentRow = GetGroup(m_currentRow);
		if(vCurrentRow!=null)
		{
			vCurrentRow.Add(new Cell(width));
		}
	}

	/// <summary>
	/// Sets the text element at a certain row/column index
	/// </summary>
	/// <param name="rowIndex">The row index of the element in interest.</param>
	/// <param name="columnIndex">The column index of the element in interest.</param>
	/// <param name="text">The text to assign to this text element.</param>
	public void SetText(int rowIndex, int columnIndex, string text)
	{
		Cell vCell = GetElement(rowIndex,columnIndex);
		if(vCell!=null)
		{
			vCell.Element.Text = text;
		}
	}

	/// <summary>
	/// Sets the layout settings of the cell at a certain row/column index
	/// </summary>
	/// <param name="rowIndex">The row index of the element in interest.</param>
	/// <param name="columnIndex">The column index of the element in interest.</param>
	/// <param name="style">The layout settings to assign to the cell.</param>
	public void SetStyle(int rowIndex, int columnIndex, ContentLayout style)
	{
		Cell vCell = GetElement(rowIndex,columnIndex);
		if(vCell!=null)
		{
			vCell.Style = style;
		}
	}

	/// <summary>
	/// Resets the row/column text formatting (i.e. behavior and alignment)
	/// </summary>
	public void ResetStyles()
	{
		foreach(ArrayList row in m_rows)
		{
			foreach(Cell cell in row)
			{
				cell.ClearStyle();
			}
		}
	}

	/// <summary>
	/// Returns the minimum required output size of this node.
	/// </summary>
	/// <returns></returns>
	public override Size MinimumRequiredSize()
	{
		return Size.Empty;
	}

	public Rectangle Layout(ContentLayout textFormat, int minimumWidth)
	{
		// Determine if our calculation is dependent
		if(minimumWidth!=m_minimumRequiredSizeWidth)
		{
			// Reset, because we are
			// going to resize things
			Reset();

			m_minimumRequiredSizeWidth = minimumWidth;
		}
		else if(m_minimumRequiredSize.Width>=0 && m_minimumRequiredSize.Height>=0)
		{
			// Return the calculated rectangle
			return new Rectangle(this.Rectangle.Location, m_minimumRequiredSize);
		}

		int preferredWidth = minimumWidth;
		if(minimumWidth<0 && !textFormat.IgnorePreferredWidth)
		{
			preferredWidth = this.Diagram.PerformDUScaling(textFormat.PreferredNodeWidth, false);
		}
		int minWidth = preferredWidth;

		if(preferredWidth>0 && !textFormat.NodeSizeDP)
			minWidth -= this.Diagram.PerformDUScaling(textFormat.InternalMargin, false);
			
		// Do dimensions
		DistributeWidth(minWidth);

		// Measure the cells
		UpdateLayout(textFormat);

		// Allocate remaining bounds
		Size boundSize   = MeasureSize(textFormat, preferredWidth);
		Rectangle bounds = new Rectangle(new Point(0,0), boundSize);
		m_minimumRequiredSize = boundSize;
		OffsetCellPositions(bounds, textFormat);
		
		// Size the overall element
		SetSize(new Rectangle(this.Rectangle.Location, bounds.Size));

		// Return the bounds
		return bounds;
	}

	public void MoveTo(Point location)
	{
		// Update our position
		SetSize(new Rectangle(location, this.Rectangle.Size));

		// Position our sub-elements
		PositionElements();
	}

	/// <summary>
	/// Renders this object.
	/// </summary>
	/// <param name="graphics"></param>
	/// <param name="textFormat"></param>
	public void Paint(Graphics graphics, ContentLayout textFormat)
	{
		GraphicsPath path   = null;

		try
		{
			path = ContentRenderer.CreateOutline(this.Rectangle, textFormat);

			// Set the clip mode appropriately
			GraphicsState gs		= graphics.Save();
			try
			{
				if (textFormat.BoxStyle != TextBoxStyle.None)
					graphics.SetClip(path, CombineMode.Intersect);

				// Allow background fill
				PaintBackground(graphics, textFormat);
			}
			finally
			{
				graphics.Restore(gs);
			}
			
			// Allow sub-elements
			foreach(ArrayList row in m_rows)
			{
				foreach(Cell cell in row)
				{
					if(cell.Visible)
					{
						cell.Paint(graphics, textFormat);
					}
				}
			}

			// Allow the border
			DrawOutline(graphics, textFormat, path);
		}
		finally
		{
			if (path != null) path.Dispose();
		}
	}

	/// <summary>
	/// Renders a shadow of this object at a given depth.
	/// </summary>
	/// <param name="graphics"></param>
	/// <param name="shadowDepth"></param>
	/// <param name="shadowColor"></param>
	public void DrawBorder(Graphics graphics, int shadowDepth, Color shadowColor)
	{
		LayoutElement.RenderShadow(graphics, this.Rectangle, shadowDepth, shadowColor);
	}

	/// <summary>
	/// Positions any sub-elements within this object. This is
	/// a secondary positioning method that is called by all elements
	/// during layout (namely when the user is dragging this element
	/// around the diagram).
	/// </summary>
	public override void PositionElements()
	{
		base.PositionElements();
		foreach(ArrayList row in m_rows)
		{
			foreach(Cell cell in row)
			{
				cell.Place(this.Rectangle);
			}
		}
	}

	/// <summary>
	/// Do a hit test on this element to see if an element contains a point. If
	/// so, return the row and cell index of the element hit
	/// </summary>
	/// <param name="point"></param>
	/// <param name="rowIndex"></param>
	/// <param name="cellIndex"></param>
	/// <returns></returns>
	public bool HitTest(Point point, out int rowIndex, out int cellIndex)
	{
		rowIndex = 0;
		cellIndex = 0;
		foreach(ArrayList row in m_rows)
		{
			cellIndex = 0;
			foreach(Cell cell in row)
			{
				if (cell.Visible && cell.Element != null)
				{
					Rectangle rect = cell.Element.Rectangle;
					if(rect.Contains(point))
					{
						return true;
					}
				}

				cellIndex++;
			}

			rowIndex++;
		}

		return false;
	}
	
	/// <summary>
	/// Set the cell at some row/column index to be displayed
	/// </summary>
	/// <param name="rowIndex"></param>
	/// <param name="cellIndex"></param>
	public void Show(int rowIndex, int cellIndex)
	{
		Cell vCell = GetElement(rowIndex,cellIndex);
		if(vCell!=null)
			vCell.Visible = true;
	}

	/// <summary>
	/// Set the cell at some row/column index to NOT be displayed
	/// </summary>
	/// <param name="rowIndex"></param>
	/// <param name="cellIndex"></param>
	public void Hide(int rowIndex, int cellIndex)
	{
		Cell vCell = GetElement(rowIndex,cellIndex);
		if(vCell!=null)
			vCell.Visible = false;
	}

	/// <summary>
	/// Return the row at a row index
	/// </summary>
	/// <param name="rowIndex"></param>
	/// <returns></returns>
	protected ArrayList GetGroup(int rowIndex)
	{
		return (ArrayList)m_rows[rowIndex];
	}

	protected void PaintBackground(Graphics graphics, ContentLayout textFormat)
	{
		Rectangle rect = this.Rectangle;
		BackgroundPainter.Paint(graphics, textFormat.Fill, rect, this.Diagram.DiagramBackgroundColor);
	}

	protected void DrawOutline(Graphics graphics, ContentLayout textFormat, GraphicsPath path)
	{
		using (Pen pen = textFormat.Border.CreatePen())
		{
			graphics.DrawPath(pen, path);
		}
	}

	/// <summary>
	/// Return the cell at a row/column index
	/// </summary>
	/// <param name="rowIndex"></param>
	/// <param name="cellIndex"></param>
	/// <returns></returns>
	protected Cell GetElement(int rowIndex, int cellIndex)
	{
		ArrayList vRow = GetGroup(rowIndex);
		if(vRow!=null)
		{
			if(cellIndex>=0 && cellIndex<vRow.Count)
			{
				return (Cell)vRow[cellIndex];
			}
		}

		return null;
	}

	/// <summary>
	/// Calculate the width of each column
	/// </summary>
	/// <param name="minimumWidth"></param>
	protected void DistributeWidth(int minimumWidth)
	{
		double vTotalWidth;
		int vDisplayedCount;

		// Determine total off cell widths
		foreach(ArrayList row in m_rows)
		{
			vTotalWidth = 0;
			vDisplayedCount = 0;
			foreach(Cell cell in row)
			{
				if(cell.Visible)
				{
					vTotalWidth += cell.Weight;
					vDisplayedCount++;
				}
			}
			
			// Based on the ratios and the minimum width 
			// and the total width determine each cell width
			foreach(Cell cell in row)
			{
				if(cell.Visible)
				{
					if(minimumWidth>=0)
					{
						if(vTotalWidth>0)
						{
							cell.Slot = (int)(minimumWidth*(cell.Weight/vTotalWidth));
						}
						else
						{
							cell.Slot = minimumWidth/vDisplayedCount;
						}
					}
					else
					{
						cell.Slot = minimumWidth;
					}
				}
			}
		}
	}

	protected void UpdateLayout(ContentLayout textFormat)
	{
		foreach(ArrayList row in m_rows)
		{
			foreach(Cell cell in row)
			{
				if(cell.Visible)
				{
					cell.Measure(textFormat);
				}
			}
		}
	}

	protected Size MeasureSize(ContentLayout textFormat, int preferredWidth)
	{
		Size size = Size.Empty;
		int vTotalHeight, vTotalWidth;
		int vMargin, vTextWidth, vTextHeight;
		foreach(ArrayList row in m_rows)
		{
			vTotalHeight = 0;
			vTotalWidth  = 0;
			foreach(Cell cell in row)
			{
				if(cell.Visible)
				{
					vTotalWidth += cell.Size.Width;
					vTotalHeight = Math.Max(vTotalHeight, cell.Size.Height);
				}
			}
	
			// Build up the size of this element by row
			size.Width = Math.Max(size.Width, vTotalWidth);
			size.Height += vTotalHeight;
		}
	
		// Add internal margin
		vMargin = 0;
		if(!textFormat.NodeSizeDP)
		{
			vMargin = this.Diagram.PerformDUScaling(textFormat.InternalMargin, false);
		}
		size.Width += 2*vMargin;
		size.Height += 2*vMargin;
	
		// Autofit the width to our desired value if applicable
		if(!textFormat.IgnoreMinWidth)
		{
			vTextWidth = this.Diagram.PerformDUScaling(textFormat.MinNodeWidth, false);
			size.Width = Math.Max(vTextWidth, size.Width);
		}
	
		if(!textFormat.IgnoreMinHeight)
		{
			vTextHeight = this.Diagram.PerformDUScaling(textFormat.MinNodeHeight, true);
			size.Height = Math.Max(vTextHeight, size.Height);
		}

		return size;
	}

	protected void AlignElements(Rectangle rect, ArrayList row, HAlign defaultAlignment)
	{
		int vRight = 0;
		int vCenter = 0;
		bool vCenterPulled = false;
		bool vRightPulled = false;
		int vRightSize = 0;
		int vCenterSize = 0;
		HAlign vAlignment;
		foreach(Cell cell in row)
		{
			if(cell.Visible)
			{
				vAlignment = defaultAlignment;
				if(cell.Element!=null && !cell.Element.HasFormatLabel)
				{
					vAlignment = cell.Element.Alignment;
				}
		
				if(!vCenterPulled && vAlignment==HAlign.Center)
				{
					vCenterPulled = true;
				}
				else if(!vRightPulled && vAlignment==HAlign.Far)
				{
					vRightPulled = true;
				}
		
				if(vRightPulled)
				{
					vRightSize += cell.Size.Width;
				}
				else if(vCenterPulled)
				{
					vCenterSize += cell.Size.Width;
				}		
			}
		}
	
		vCenter = (rect.Width-vCenterSize)/2;
		vRight = rect.Width-vRightSize;
		vCenterPulled = false;
		vRightPulled = false;
		int vLeft = rect.Left;
		foreach(Cell cell in row)
		{
			if(cell.Visible)
			{
				vAlignment = defaultAlignment;
				if(cell.Element!=null && !cell.Element.HasFormatLabel)
				{
					vAlignment = cell.Element.Alignment;
				}
		
				if(!vCenterPulled && vAlignment==HAlign.Center)
				{
					vCenterPulled = true;
					vLeft = vCenter;
				}
				else if(!vRightPulled && vAlignment==HAlign.Far)
				{
					vRightPulled = true;
					vLeft = vRight;
				}
		
				// Assign cell location
				cell.Location = new Point(vLeft, rect.Top);
				vLeft += cell.Size.Width;
			}
		}
	}
}
