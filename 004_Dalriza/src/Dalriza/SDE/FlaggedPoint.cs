/*
 * Pairs a System.Drawing.Point with an on/off flag and orders such pairs by ascending Y alone.
 */
using System;
using System.Drawing;

namespace Dalriza.SDE
{
	public class FlaggedPoint : IComparable {
		private bool active = true;
		private System.Drawing.Point location = System.Drawing.Point.Empty;

		public FlaggedPoint(bool active, System.Drawing.Point location)
		{
			this.active = active;
			this.location = location;
		}

		public bool Active
		{
			get
			{
				return active;
			}
			set
			{
				active = value;
			}
		}

		public System.Drawing.Point Location
		{
			get
			{
				return location;
			}
			set
			{
				location = value;
			}
		}

		#region IComparable

		/// <summary>
		/// Only Y is compared, so points on one row compare equal whatever their X or Active;
		/// against null or any non-FlaggedPoint this instance reports itself as smaller.
		/// </summary>
		public int CompareTo(object obj)
		{
			FlaggedPoint other = obj as FlaggedPoint;
			if ( other != null )
			{
				return location.Y.CompareTo (other.location.Y);
			}
			return -1;
		}

		#endregion
	}
}
