// Stand-in for the control suite's editors library (Infragistics.Win.UltraWinEditors): the
// default editor owner over settings, the editor button event arguments (only what the grid names).
using System;

namespace Infragistics.Win.UltraWinEditors
{
	/// <summary>A simple owner over settings given to it; used for editors that stand alone.</summary>
	public partial class DefaultEditorOwner : EmbeddableEditorOwnerBase
	{
		private readonly DefaultEditorOwnerSettings settings;

		public DefaultEditorOwner() : this(new DefaultEditorOwnerSettings()) { }

		public DefaultEditorOwner(DefaultEditorOwnerSettings settings) { this.settings = settings ?? new DefaultEditorOwnerSettings(); }

		public DefaultEditorOwnerSettings Settings { get { return this.settings; } }

		public override object GetValue(object ownerContext) { return ownerContext; }

		public override Type GetDataType(object ownerContext) { return this.settings.DataType ?? base.GetDataType(ownerContext); }

		public override IValueList GetValueList(object ownerContext) { return this.settings.ValueList; }

		public override bool IsReadOnly(object ownerContext) { return this.settings.ReadOnly; }
	}

	public partial class DefaultEditorOwnerSettings
	{
		public Type DataType { get; set; }
		public IValueList ValueList { get; set; }
		public bool ReadOnly { get; set; }
		public string Format { get; set; }
		public int MaxLength { get; set; }
	}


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
