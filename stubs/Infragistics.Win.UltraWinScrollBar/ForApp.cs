// Stands in for the control suite's scroll bar (Infragistics.Win.UltraWinScrollBar): the scroll bar
// type that the application's IScrollable views take and ScrollHost places beside its child. A control
// holding a Windows Forms scroll bar of the chosen orientation; its Scroll event is the bar's.
using System;
using System.Drawing;
using System.Windows.Forms;

namespace Infragistics.Win.UltraWinScrollBar
{
	public partial class UltraScrollBar : Control
	{
		private ScrollBar m_bar;
		private Orientation m_orientation = Orientation.Horizontal;

		public event ScrollEventHandler Scroll;

		public UltraScrollBar()
		{
			CreateBar();
		}

		/// <summary>Horizontal or vertical; changing it replaces the bar and keeps its position.</summary>
		public Orientation Orientation
		{
			get { return m_orientation; }
			set
			{
				if (value == m_orientation)
					return;
				m_orientation = value;
				CreateBar();
			}
		}

		public int Minimum
		{
			get { return m_bar.Minimum; }
			set { m_bar.Minimum = value; }
		}

		public int Maximum
		{
			get { return m_bar.Maximum; }
			set { m_bar.Maximum = value; }
		}

		public int LargeChange
		{
			get { return m_bar.LargeChange; }
			set { m_bar.LargeChange = value; }
		}

		public int Value
		{
			get { return m_bar.Value; }
			set { m_bar.Value = value; }
		}

		/// <summary>With AutoSize the bar keeps the system's thickness across its orientation.</summary>
		public override Size GetPreferredSize(Size proposedSize)
		{
			if (m_orientation == Orientation.Horizontal)
				return new Size(Width, SystemInformation.HorizontalScrollBarHeight);
			return new Size(SystemInformation.VerticalScrollBarWidth, Height);
		}

		protected override void OnSizeChanged(EventArgs e)
		{
			base.OnSizeChanged(e);
			if (AutoSize)
			{
				Size preferred = GetPreferredSize(Size);
				if (preferred != Size)
					Size = preferred;
			}
		}

		protected virtual void OnScroll(ScrollEventArgs e)
		{
			ScrollEventHandler handler = Scroll;
			if (handler != null)
				handler(this, e);
		}

		private void CreateBar()
		{
			ScrollBar old = m_bar;
			m_bar = m_orientation == Orientation.Horizontal ? (ScrollBar)new HScrollBar() : new VScrollBar();
			if (old != null)
			{
				m_bar.Value = Math.Max(m_bar.Minimum, Math.Min(m_bar.Maximum, old.Value));
				Controls.Remove(old);
				old.Dispose();
			}
			m_bar.Dock = DockStyle.Fill;
			m_bar.Scroll += delegate(object sender, ScrollEventArgs e) { OnScroll(e); };
			Controls.Add(m_bar);
			if (AutoSize)
				Size = GetPreferredSize(Size);
		}
	}
}
