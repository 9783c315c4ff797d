''' <summary>
''' CommonEventIds.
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
