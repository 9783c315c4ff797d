''' <summary>
''' GridEventIds: identifies the grid's events.
''' </summary>
Public Enum GridEventIds
	AfterCellListCloseUp
	AfterColPosChanged
	AfterEnterEditMode
	AfterExitEditMode
	AfterRowFilterChanged
	AfterRowInsert
	AfterRowLayoutItemResized
	AfterRowUpdate
	AfterRowsDeleted
	AfterSelectChange
	AfterSortChange
	BeforeAutoSizeEdit
	BeforeCellListDropDown
	BeforeColPosChanged
	BeforeEnterEditMode
	BeforeExitEditMode
	BeforeRowFilterChanged
	BeforeRowLayoutItemResized
	BeforeRowsDeleted
	BeforeSelectChange
	BeforeSortChange
	CellChange
	CellListSelect
	DoubleClickCell
	DoubleClickRow
	[Error]
	FilterCellValueChanged
	FilterRow
	InitializeLayout
	InitializeRow
	InitializeRowsCollection
	SummaryValueChanged
End Enum
