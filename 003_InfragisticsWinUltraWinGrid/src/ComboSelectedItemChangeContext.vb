''' <summary>
''' ComboSelectedItemChangeContext.
''' </summary>
Public Enum ComboSelectedItemChangeContext
	SelectedRow
	SelectedIndex
End Enum
