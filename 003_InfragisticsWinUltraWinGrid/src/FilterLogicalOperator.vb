''' <summary>
''' FilterLogicalOperator: how a column filter combines its conditions.
''' </summary>
Public Enum FilterLogicalOperator
	[And]
	[Or]
End Enum
