''' <summary>
''' DropDownEventIds: identifies the events of the drop-down.
''' </summary>
Public Enum DropDownEventIds
	AfterCloseUp
	AfterColPosChanged
	AfterDropDown
	AfterRowFilterChanged
	AfterSortChange
	BeforeColPosChanged
	BeforeCustomRowFilterDialog
	BeforeDropDown
	BeforeRowFilterChanged
	BeforeRowFilterDropDown
	BeforeRowFilterDropDownPopulate
	BeforeSortChange
	FilterCellValueChanged
	FilterRow
	InitializeLayout
	InitializeRow
	InitializeRowsCollection
	MouseEnterElement
	MouseLeaveElement
	RowSelected
End Enum
