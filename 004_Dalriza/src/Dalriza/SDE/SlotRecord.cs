/*
 * Holds one slot's position, size, depth and visible/locked flags as plain mutable values with no
 * checks between them.
 */
using System;

namespace Dalriza.SDE
{
	public class SlotRecord
	{
		private int index = 0;
		private int x = 0;

		private int y = 0;
		private int width = 0;
		private int height = 0;
		private int depth = 0;

		private bool visible = false;
		private bool locked = false;

		/// <summary>
		/// Every value stays at zero or false, so Index is 0 until set.
		/// </summary>
		public SlotRecord()
		{
		}

		/// <summary>
		/// Only index and x are set here; SlotList.Add fills the other values through the
		/// properties afterwards.
		/// </summary>
		public SlotRecord(int index, int x)
		{
			this.index = index;
			this.x = x;
		}

		/// <summary>
		/// Index is settable, so changing it on a listed record breaks its match with that record's
		/// SlotList position.
		/// </summary>
		public int Index
		{
			get
			{
				return index;
			}
			set
			{
				index = value;
			}
		}

		public int X
		{
			get
			{
				return x;
			}
			set
			{
				x = value;
			}
		}

		public int Y
		{
			get
			{
				return y;
			}
			set
			{
				y = value;
			}
		}

		public int Width
		{
			get
			{
				return width;
			}
			set
			{
				width = value;
			}
		}

		public int Height
		{
			get
			{
				return height;
			}
			set
			{
				height = value;
			}
		}

		public int Depth
		{
			get
			{
				return depth;
			}
			set
			{
				depth = value;
			}
		}

		public bool Visible
		{
			get
			{
				return visible;
			}
			set
			{
				visible = value;
			}
		}

		public bool Locked
		{
			get
			{
				return locked;
			}
			set
			{
				locked = value;
			}
		}
	}
}
