// Stand-in for the control suite's editors library (Infragistics.Win.UltraWinEditors): the
// editor button and its event arguments (only what the grid names).
using System;

namespace Infragistics.Win.UltraWinEditors
{
	public delegate void EditorButtonEventHandler(object sender, EditorButtonEventArgs e);

	public partial class EditorButtonEventArgs : EventArgs
	{
		private readonly object button;
		private readonly object context;

		public EditorButtonEventArgs(object button, object context)
		{
			this.button = button;
			this.context = context;
		}

		public object ButtonObject { get { return this.button; } }
		public object Context { get { return this.context; } }
	}
}

namespace Infragistics.Win
{
	/// <summary>A button shown at the side of an editor.</summary>
	public partial class EditorButton
	{
		private int width = -1;

		public EditorButton() { }

		public EditorButton(string key) { this.Key = key; }

		public string Key { get; set; }
		public int Width { get { return this.width; } set { this.width = value; } }
		public bool Visible { get; set; }
		public object Tag { get; set; }
	}
}
