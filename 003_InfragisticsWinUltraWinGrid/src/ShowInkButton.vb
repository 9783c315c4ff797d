''' <summary>
''' ShowInkButton: when a column's cells show the ink button. The grid hands the value to its
''' editors as Infragistics.Win.ShowInkButton, member for member.
''' </summary>
Public Enum ShowInkButton
	[Default]
	Always
	Never
	WhenInkAvailable
End Enum
