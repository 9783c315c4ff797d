''' <summary>
''' The bands a layout was loaded with (from a stream or the designer), kept until the grid is
''' bound and they are applied to the bands of the data.
''' </summary>
Public Class BandsSerializer
	Inherits BandsCollection

	Friend Sub New(ByVal layout As UltraGridLayout)
		MyBase.New(layout)
	End Sub

End Class
