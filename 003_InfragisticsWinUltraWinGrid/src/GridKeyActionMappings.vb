''' <summary>
''' The grid's keys: which key, in which grid state (UltraGridState) and with which modifier
''' keys, performs which grid action. The grid's element performs every mapping that takes
''' the key in the grid's current state, in order.
''' </summary>
Public Class GridKeyActionMappings
	Inherits KeyActionMappingsBase

	''' <summary>
	''' Creates the collection with the grid's default mappings.
	''' </summary>
	Public Sub New()
		MyBase.New(20)
		For Each mapping As GridKeyActionMapping In GridKeyActionMappings.DefaultMappings()
			Me.Add(mapping)
		Next
	End Sub

	Default Public Shadows ReadOnly Property Item(ByVal index As Integer) As GridKeyActionMapping
		Get
			Return CType(MyBase.Item(index), GridKeyActionMapping)
		End Get
	End Property

	Private Shared Function DefaultMappings() As GridKeyActionMapping()
		Return New GridKeyActionMapping() { _
			New GridKeyActionMapping(Keys.Delete, UltraGridAction.DeleteRows, UltraGridState.InEdit, 0, SpecialKeys.All, 0), _
			New GridKeyActionMapping(Keys.F2, UltraGridAction.ToggleEditMode, 0, UltraGridState.Cell, SpecialKeys.All, 0), _
			New GridKeyActionMapping(Keys.Enter, UltraGridAction.CommitRow, 0, UltraGridState.Row, SpecialKeys.All, 0), _
			New GridKeyActionMapping(Keys.Escape, UltraGridAction.UndoCell, 0, UltraGridState.InEdit, SpecialKeys.All, 0), _
			New GridKeyActionMapping(Keys.Right, UltraGridAction.NextCell, UltraGridState.InEdit, UltraGridState.Cell, SpecialKeys.Alt, 0), _
			New GridKeyActionMapping(Keys.Left, UltraGridAction.PrevCell, UltraGridState.InEdit, UltraGridState.Cell, SpecialKeys.Alt, 0), _
			New GridKeyActionMapping(Keys.Down, UltraGridAction.BelowCell, UltraGridState.InEdit, UltraGridState.Cell, SpecialKeys.Alt, 0), _
			New GridKeyActionMapping(Keys.Up, UltraGridAction.AboveCell, UltraGridState.InEdit, UltraGridState.Cell, SpecialKeys.Alt, 0), _
			New GridKeyActionMapping(Keys.Down, UltraGridAction.BelowRow, UltraGridState.Cell, UltraGridState.Row, SpecialKeys.Alt, 0), _
			New GridKeyActionMapping(Keys.Up, UltraGridAction.AboveRow, UltraGridState.Cell, UltraGridState.Row, SpecialKeys.Alt, 0), _
			New GridKeyActionMapping(Keys.Tab, UltraGridAction.NextCellByTab, 0, UltraGridState.Cell, SpecialKeys.All, 0), _
			New GridKeyActionMapping(Keys.Tab, UltraGridAction.PrevCellByTab, 0, UltraGridState.Cell, SpecialKeys.AltCtrl, SpecialKeys.Shift), _
			New GridKeyActionMapping(Keys.Home, UltraGridAction.FirstCellInRow, UltraGridState.InEdit, UltraGridState.Cell, SpecialKeys.All, 0), _
			New GridKeyActionMapping(Keys.End, UltraGridAction.LastCellInRow, UltraGridState.InEdit, UltraGridState.Cell, SpecialKeys.All, 0), _
			New GridKeyActionMapping(Keys.F4, UltraGridAction.ToggleDropdown, 0, UltraGridState.Cell, SpecialKeys.All, 0) _
		}
	End Function

End Class
