/*
 * Wraps a TypeAheadComboEditor as an Infragistics combo-owner editor and answers every
 * editor-context request with that combo's CurrentIndex, ignoring the context passed in.
 */
using System.Windows.Forms;
using Infragistics.Win.UltraWinEditors;
using Infragistics.Win.UltraWinGrid;

public class ComboOwnerEditor : Infragistics.Win.UltraWinEditors.EditorWithComboOwner
{
	#region Private Section

	private TypeAheadComboEditor _Combo = null;
	#endregion

	public ComboOwnerEditor ( TypeAheadComboEditor parent ) : base ( parent )
	{
		_Combo = parent;
	}

	public override object GetEditorContext(object context)
	{
		return _Combo.CurrentIndex;
	}

}
