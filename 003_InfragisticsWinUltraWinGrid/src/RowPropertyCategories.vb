''' <summary>
''' RowPropertyCategories (flags): the row properties kept when rows are recreated.
''' </summary>
<Flags()> _
Public Enum RowPropertyCategories
	None = 0
	All = -1
End Enum
