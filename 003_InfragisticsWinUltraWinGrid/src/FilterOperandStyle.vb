''' <summary>
''' FilterOperandStyle: how a filter row cell takes its operand.
''' </summary>
Public Enum FilterOperandStyle
	[Default]
	None
	Disabled
	UseColumnEditor
	Combo
	DropDownList
End Enum
