''' <summary>
''' One band shown.
''' </summary>
Friend Class ViewStyleSingle
	Inherits ViewStyleBase

	Friend Sub New(ByVal layout As UltraGridLayout)
		MyBase.New(layout)
	End Sub

End Class
