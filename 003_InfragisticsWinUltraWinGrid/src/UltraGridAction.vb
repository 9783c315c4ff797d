''' <summary>
''' UltraGridAction: the actions keys are mapped to.
''' </summary>
Public Enum UltraGridAction
	AboveCell
	AboveRow
	ActivateCell
	BelowCell
	BelowRow
	CloseDropdown
	CollapseRow
	CommitRow
	DeactivateCell
	DeleteRows
	EnterEditMode
	EnterEditModeAndDropdown
	ExitEditMode
	ExpandRow
	FirstCellInBand
	FirstCellInGrid
	FirstCellInRow
	FirstRowInBand
	FirstRowInGrid
	LastCellInBand
	LastCellInGrid
	LastCellInRow
	LastRowInBand
	LastRowInGrid
	NextCell
	NextCellByTab
	NextCellInBand
	NextRegion
	NextRow
	NextRowByTab
	PageDown
	PageDownCell
	PageDownRow
	PageUp
	PageUpCell
	PageUpRow
	PrevCell
	PrevCellByTab
	PrevCellInBand
	PrevRegion
	PrevRow
	PrevRowByTab
	ToggleCellSel
	ToggleCheckbox
	ToggleDropdown
	ToggleEditMode
	ToggleRowSel
	UndoCell
	UndoRow
End Enum
