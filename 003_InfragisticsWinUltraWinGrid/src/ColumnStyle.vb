''' <summary>
''' ColumnStyle: the editor a column's cells use.
''' </summary>
Public Enum ColumnStyle
	[Default]
	Edit
	EditButton
	CheckBox
	TriStateCheckBox
	DropDown
	DropDownList
	DropDownValidate
	DropDownCalendar
	Button
End Enum
