''' <summary>
''' All bands, each child band beside its parent row.
''' </summary>
Friend Class ViewStyleHorizontal
	Inherits ViewStyleBase

	Friend Sub New(ByVal layout As UltraGridLayout)
		MyBase.New(layout)
	End Sub

	Friend Overrides ReadOnly Property IsMultiBandDisplay() As Boolean
		Get
			Return True
		End Get
	End Property

End Class
