// Stand-in for the control suite's Windows Forms base library (Infragistics.Win): the tool tip
// window the grid shows over cells and summaries (text, font, margins, shown over a screen
// rectangle and hidden again). It shows through the framework's own tool tip.
using System;
using System.Drawing;
using System.Windows.Forms;

namespace Infragistics.Win
{
	public partial class ToolTip : IDisposable
	{
		private readonly Control owner;
		private System.Windows.Forms.ToolTip tip;
		private string toolTipText;
		private Font font;
		private Padding margin;
		private bool visible;

		public ToolTip(Control owner)
		{
			this.owner = owner;
		}

		public Control Owner { get { return this.owner; } }

		public string ToolTipText
		{
			get { return this.toolTipText; }
			set { this.toolTipText = value; }
		}

		public Font Font
		{
			get { return this.font ?? (this.owner != null ? this.owner.Font : Control.DefaultFont); }
			set { this.font = value; }
		}

		public bool IsVisible { get { return this.visible; } }

		public void SetMargin(int left, int top, int right, int bottom)
		{
			this.margin = new Padding(left, top, right, bottom);
		}

		/// <summary>Shows the text over the screen rectangle; autoPopDelay 0 keeps it up until Hide.</summary>
		public void Show(Rectangle rectInScreenCoords, int autoPopDelay, bool adjustForCursor, bool adjustForScreen, bool activate, Rectangle excludeRect, bool preferAbove, bool transparent)
		{
			if (this.owner == null || this.owner.IsDisposed || string.IsNullOrEmpty(this.toolTipText))
				return;
			if (this.tip == null)
				this.tip = new System.Windows.Forms.ToolTip();
			Point location = this.owner.PointToClient(rectInScreenCoords.Location);
			location.Offset(this.margin.Left, this.margin.Top);
			if (autoPopDelay > 0)
				this.tip.Show(this.toolTipText, this.owner, location, autoPopDelay);
			else
				this.tip.Show(this.toolTipText, this.owner, location);
			this.visible = true;
		}

		/// <summary>Shows the value an editor would show, over the screen rectangle.</summary>
		public void Show(Rectangle rectInScreenCoords, bool adjustForCursor, bool adjustForScreen, bool activate, Rectangle excludeRect, bool preferAbove, bool transparent, EmbeddableEditorBase editor, EmbeddableEditorOwnerBase owner, object ownerContext)
		{
			if (editor != null && owner != null && string.IsNullOrEmpty(this.toolTipText))
				this.toolTipText = editor.DataValueToText(owner.GetValue(ownerContext), owner, ownerContext);
			this.Show(rectInScreenCoords, 0, adjustForCursor, adjustForScreen, activate, excludeRect, preferAbove, transparent);
		}

		public void Hide()
		{
			if (this.tip != null && this.owner != null && !this.owner.IsDisposed)
				this.tip.Hide(this.owner);
			this.visible = false;
		}

		public void Dispose()
		{
			this.Hide();
			if (this.tip != null)
			{
				this.tip.Dispose();
				this.tip = null;
			}
		}
	}
}
