''' <summary>
''' ComboSelectedItemChangeContext: which property of a combo changed its selected item.
''' </summary>
Public Enum ComboSelectedItemChangeContext
	SelectedRow
	SelectedIndex
End Enum
