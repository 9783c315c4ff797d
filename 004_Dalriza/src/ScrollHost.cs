/*
 * Hosts a single child control and, when the child implements IScrollable, adds two
 * UltraScrollBars along the bottom and right edges. The child fills the rest of the client area.
 * The bars are handed to the child through SetScrollInfo, and their Scroll events are forwarded to
 * the child's scroll methods. When the child raises ScrollInfoChanged, the bars are handed over
 * again. LayoutContents places the bars and sizes the child on load and on every resize.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using Infragistics.Win.UltraWinScrollBar;

public class ScrollHost : UserControl
{
	private IContainer components = null;
	/// <summary>
	/// Despite its name, this is the horizontal bar at the bottom edge; m_hScrollBar is the
	/// vertical bar at the right edge.
	/// </summary>
	private UltraScrollBar m_vScrollBar = null;
	private UltraScrollBar m_hScrollBar = null;
	private Control m_child = null;
	/// <summary>
	/// True only when the child implements IScrollable, which is what makes the casts in the scroll
	/// handlers valid.
	/// </summary>
	private bool m_scrollChild = false;


	public ScrollHost(Control child)
	{
		m_child = child;
		child.Parent = this;
		if (child is IScrollable)
		{
			m_scrollChild = true;
			IScrollable sc = (IScrollable)child;

			m_vScrollBar = new UltraScrollBar();
			m_vScrollBar.Parent = this;
			m_vScrollBar.Orientation = Orientation.Horizontal;
			m_vScrollBar.AutoSize = true;
			m_vScrollBar.Visible = true;

			m_hScrollBar = new UltraScrollBar();
			m_hScrollBar.Parent = this;
			m_hScrollBar.Orientation = Orientation.Vertical;
			m_hScrollBar.AutoSize = true;
			m_hScrollBar.Visible = true;

			// The value true pairs the bottom (horizontal) bar and false pairs the right
			// (vertical) bar, and UpdateScrollInfo keeps the same pairing.
			sc.SetScrollInfo(true, m_vScrollBar);
			sc.SetScrollInfo(false, m_hScrollBar);
			sc.ScrollInfoChanged += new EventHandler(OnScrollInfoChanged);
			m_vScrollBar.Scroll += new ScrollEventHandler(OnHorizontalScroll);
			m_hScrollBar.Scroll += new ScrollEventHandler(OnVerticalScroll);
		}
		InitializeComponent();
	}

	/// <summary>
	/// Worked example for a 300x200 client area with 17-pixel bars: the bottom bar sits at y = 183
	/// with width 300 - 17 + 1 = 284, and the right bar sits at x = 283 with height 184. The child
	/// gets 283x183. A child that is not scrollable gets the full client size.
	/// </summary>
	protected void LayoutContents()
	{
		Rectangle rWnd = this.ClientRectangle;

		if (m_scrollChild == true)
		{
			bool scrollV = false;
			bool scrollH = false;
			if (m_vScrollBar != null &&
				m_vScrollBar.Visible == true)
			{
				m_vScrollBar.Location = new Point(0, ClientRectangle.Bottom - m_vScrollBar.Height);
				scrollV = true;
				rWnd.Height -= m_vScrollBar.Height;
			}


			if (m_hScrollBar != null &&
				m_hScrollBar.Visible == true)
			{
				m_hScrollBar.Location = new Point(ClientRectangle.Right - m_hScrollBar.Width, 0);
				scrollH = true;
				rWnd.Width -= m_hScrollBar.Width;
			}


			if (m_vScrollBar != null &&
				m_vScrollBar.Visible == true)
			{
				if (scrollH == true)
				{
					// The +1 makes the two bars overlap by one pixel at the corner.
					m_vScrollBar.Width = ClientSize.Width - m_hScrollBar.Width + 1; 
				}
			}

	
			if (m_hScrollBar != null &&
				m_hScrollBar.Visible == true)
			{
				if (scrollV == true)
				{
					m_hScrollBar.Height = ClientSize.Height - m_vScrollBar.Height + 1;
				}
			}

		}

		if (m_child != null)
		{
			m_child.Location = new Point(0, 0);
			m_child.ClientSize = rWnd.Size;
			// Resizing the child changes its visible extent, so the bars are handed to it again
			// afterwards.
			UpdateScrollInfo();
		}

	}
	protected void OnScrollInfoChanged(object sender, EventArgs e)
	{
		UpdateScrollInfo();

	}
	protected void OnHorizontalScroll(object sender, ScrollEventArgs e)
	{
		if (m_scrollChild == true &&
			m_child != null)
		{
			IScrollable scrollHost = (IScrollable)m_child;
			scrollHost.PerformHorizontalScroll(e);
		}
	}
	protected void OnVerticalScroll(object sender, ScrollEventArgs e)
	{

		if (m_scrollChild == true &&
			m_child != null)
		{
			IScrollable scrollHost = (IScrollable)m_child;
			scrollHost.PerformVerticalScroll(e);
		}
	}
	protected void UpdateScrollInfo()
	{
		if (m_scrollChild == true &&
			m_child != null)
		{
			IScrollable scrollHost = (IScrollable)m_child;
			scrollHost.SetScrollInfo(true, m_vScrollBar);
			scrollHost.SetScrollInfo(false, m_hScrollBar);
		}
	}
	protected override void OnLoad(EventArgs e)
	{
		// Layout runs before the base handler so the child is sized when Load subscribers run.
		LayoutContents();
		base.OnLoad (e);
	}
	protected override void OnResize(EventArgs e)
	{
		LayoutContents();
		base.OnResize (e);
	}

	/// <summary>
	/// Clean up any resources being used.
	/// </summary>
	protected override void Dispose( bool disposing )
	{
		if( disposing && components != null )
			components.Dispose();

		base.Dispose( disposing );
	}

	private void InitializeComponent()
	{
		this.components = new System.ComponentModel.Container();
	}
}
