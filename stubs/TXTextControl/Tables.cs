// Stands in for the text control library (TXTextControl): tables. A table sits at the text position where it was
// added; its cells keep their own text; the control writes tables out as rich text tables when saved.
using System;
using System.Collections;

namespace TXTextControl
{
	public partial class TableCellFormat
	{
		public int TopBorderWidth { get; set; }
		public int BottomBorderWidth { get; set; }
		public int LeftBorderWidth { get; set; }
		public int RightBorderWidth { get; set; }
	}

	public partial class TableCell
	{
		internal readonly Table table;
		private TableCellFormat cellFormat = new TableCellFormat();

		internal TableCell(Table table)
		{
			this.table = table;
			Text = string.Empty;
		}

		public string Text { get; set; }

		/// <summary>Width in twips.</summary>
		public int Width { get; set; } = 2000;

		public TableCellFormat CellFormat
		{
			get { return cellFormat; }
		}

		/// <summary>Zero-based text position of the cell (the position of its table).</summary>
		public int Start
		{
			get { return table.Position; }
		}
	}

	public partial class TableRow
	{
		internal readonly Table table;
		internal readonly ArrayList cells = new ArrayList();

		internal TableRow(Table table, int columns)
		{
			this.table = table;
			for (int i = 0; i < columns; i++)
				cells.Add(new TableCell(table));
		}

		/// <summary>One-based number of the row in its table.</summary>
		public int Row
		{
			get { return table.rows.IndexOf(this) + 1; }
		}

		/// <summary>Makes the row the selected one (TableRowCollection.Remove removes it).</summary>
		public void Select()
		{
			table.selectedRow = this;
		}
	}

	public partial class TableRowCollection : IEnumerable
	{
		private readonly Table table;

		internal TableRowCollection(Table table)
		{
			this.table = table;
		}

		public int Count
		{
			get { return table.rows.Count; }
		}

		/// <summary>Gets the row of the one-based number.</summary>
		public TableRow GetItem(int row)
		{
			return (TableRow)table.rows[row - 1];
		}

		/// <summary>Adds rows before or after the selected row (after the last when none is selected).</summary>
		public bool Add(TableAddPosition position, int count)
		{
			int index = table.selectedRow != null ? table.rows.IndexOf(table.selectedRow) : table.rows.Count - 1;
			if (position == TableAddPosition.After)
				index++;
			index = Math.Max(0, Math.Min(index, table.rows.Count));
			for (int i = 0; i < count; i++)
				table.rows.Insert(index + i, new TableRow(table, table.columns));
			return true;
		}

		/// <summary>Removes the selected row.</summary>
		public bool Remove()
		{
			if (table.selectedRow == null)
				return false;
			table.rows.Remove(table.selectedRow);
			table.selectedRow = null;
			return true;
		}

		public IEnumerator GetEnumerator()
		{
			return table.rows.GetEnumerator();
		}
	}

	public partial class TableCellCollection
	{
		private readonly Table table;

		internal TableCellCollection(Table table)
		{
			this.table = table;
		}

		/// <summary>Gets the cell of the one-based row and column.</summary>
		public TableCell GetItem(int row, int column)
		{
			return (TableCell)((TableRow)table.rows[row - 1]).cells[column - 1];
		}
	}

	public partial class Table
	{
		internal readonly ArrayList rows = new ArrayList();
		internal readonly int columns;
		internal TableRow selectedRow;

		internal Table(int id, int rowCount, int columns, int position)
		{
			ID = id;
			this.columns = columns;
			Position = position;
			for (int i = 0; i < rowCount; i++)
				rows.Add(new TableRow(this, columns));
		}

		public int ID { get; private set; }

		/// <summary>Zero-based text position the table sits at.</summary>
		public int Position { get; internal set; }

		public TableRowCollection Rows
		{
			get { return new TableRowCollection(this); }
		}

		public TableCellCollection Cells
		{
			get { return new TableCellCollection(this); }
		}
	}

	public partial class TableCollection : IEnumerable
	{
		private readonly TextControl owner;
		internal readonly ArrayList tables = new ArrayList();

		internal TableCollection(TextControl owner)
		{
			this.owner = owner;
		}

		public int Count
		{
			get { return tables.Count; }
		}

		/// <summary>Adds a table of the given size and id at the caret.</summary>
		public bool Add(int rows, int columns, int id)
		{
			if (GetItem(id) != null)
				return false;
			tables.Add(new Table(id, rows, columns, owner.SelectionStart));
			return true;
		}

		/// <summary>Gets the table of the given id, or null.</summary>
		public Table GetItem(int id)
		{
			foreach (Table table in tables)
				if (table.ID == id)
					return table;
			return null;
		}

		public IEnumerator GetEnumerator()
		{
			return tables.GetEnumerator();
		}
	}
}
