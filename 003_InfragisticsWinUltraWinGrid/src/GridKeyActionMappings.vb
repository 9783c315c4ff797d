''' <summary>
''' The grid's keys: which key, in which grid state (UltraGridState) and with which modifier
''' keys, performs which grid action. UltraGrid.OnKeyDown performs the first mapping that
''' matches the key in the grid's current state.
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
			New GridKeyActionMapping(Keys.Delete, UltraGridAction.DeleteRows, UltraGridState.InEdit, 0, SpecialKeys.All, 0) _
		}
	End Function

End Class
