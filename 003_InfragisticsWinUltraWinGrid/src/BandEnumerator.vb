''' <summary>
''' Walks a BandsCollection; Current is typed as a band.
''' </summary>
Public Class BandEnumerator
	Inherits DisposableObjectEnumeratorBase

	Public Sub New(ByVal bands As BandsCollection)
		MyBase.New(bands)
	End Sub

	Public Shadows ReadOnly Property Current() As UltraGridBand
		Get
			Return CType(MyBase.Current, UltraGridBand)
		End Get
	End Property

End Class
