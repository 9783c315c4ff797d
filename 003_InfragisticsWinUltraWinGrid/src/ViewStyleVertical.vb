''' <summary>
''' All bands, each child band below its parent row.
''' </summary>
Friend Class ViewStyleVertical
	Inherits ViewStyleSingle

	Friend Sub New(ByVal layout As UltraGridLayout)
		MyBase.New(layout)
	End Sub

	Friend Overrides ReadOnly Property IsMultiBandDisplay() As Boolean
		Get
			Return True
		End Get
	End Property

End Class
