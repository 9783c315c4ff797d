''' <summary>
''' CommonEventIds: identifies the events that both the grid and the drop-down raise.
''' </summary>
Public Enum CommonEventIds
	AfterColPosChanged
	AfterRowFilterChanged
	AfterSortChange
	BeforeColPosChanged
	BeforeCustomRowFilterDialog
	BeforeRowFilterChanged
	BeforeRowFilterDropDown
	BeforeRowFilterDropDownPopulate
	BeforeSortChange
	FilterCellValueChanged
	FilterRow
	InitializeRowsCollection
End Enum
