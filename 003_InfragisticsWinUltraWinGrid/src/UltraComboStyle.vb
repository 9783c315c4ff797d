''' <summary>
''' UltraComboStyle: whether a combo's text can be edited.
''' </summary>
Public Enum UltraComboStyle
	DropDown
	DropDownList
End Enum
