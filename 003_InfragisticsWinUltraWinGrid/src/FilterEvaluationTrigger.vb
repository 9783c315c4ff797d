''' <summary>
''' FilterEvaluationTrigger: when a value typed in the filter row is applied.
''' </summary>
Public Enum FilterEvaluationTrigger
	[Default]
	OnCellValueChange
	OnEnterKeyOrLeaveCell
	OnEnterKeyOrLeaveRow
	OnLeaveCell
	OnLeaveRow
End Enum
