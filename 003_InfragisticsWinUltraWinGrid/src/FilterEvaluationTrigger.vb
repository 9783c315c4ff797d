''' <summary>
''' FilterEvaluationTrigger.
''' </summary>
Public Enum FilterEvaluationTrigger
	[Default]
	OnCellValueChange
	OnEnterKey
	OnEnterKeyOrLeaveCell
	OnEnterKeyOrLeaveRow
	OnLeaveCell
	OnLeaveRow
End Enum
