''' <summary>
''' UltraComboStyle.
''' </summary>
Public Enum UltraComboStyle
	DropDown
	DropDownList
End Enum
