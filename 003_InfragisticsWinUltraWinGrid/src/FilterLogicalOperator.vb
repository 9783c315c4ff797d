''' <summary>
''' FilterLogicalOperator.
''' </summary>
Public Enum FilterLogicalOperator
	[And]
	[Or]
End Enum
