''' <summary>
''' One band, rows grouped by the group-by columns.
''' </summary>
Friend Class ViewStyleOutlookGroupBySingle
	Inherits ViewStyleSingle

	Friend Sub New(ByVal layout As UltraGridLayout)
		MyBase.New(layout)
	End Sub

	Friend Overrides ReadOnly Property SupportsGroupByRows() As Boolean
		Get
			Return True
		End Get
	End Property

End Class
