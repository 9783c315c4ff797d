''' <summary>
''' FixedRowIndicator: what the row selectors show to fix or unfix a row.
''' </summary>
Public Enum FixedRowIndicator
	[Default]
	Button
End Enum
