''' <summary>
''' UltraComboStyle: whether a combo's text can be edited.
''' </summary>
Public Enum UltraComboStyle
	DropDownList
End Enum
