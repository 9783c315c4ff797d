''' <summary>
''' FilterOperandStyle.
''' </summary>
Public Enum FilterOperandStyle
	[Default]
	None
	Disabled
	UseColumnEditor
	Combo
	DropDownList
End Enum
