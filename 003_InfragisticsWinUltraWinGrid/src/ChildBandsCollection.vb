''' <summary>
''' The child bands of a row, one for each band under the row's band.
''' </summary>
Public Class ChildBandsCollection
	Inherits SubObjectBase

	Private ReadOnly rowValue As UltraGridRow
	Private ReadOnly childBands As New Hashtable()

	Friend Sub New(ByVal row As UltraGridRow)
		Me.rowValue = row
	End Sub

	Default Public ReadOnly Property Item(ByVal band As UltraGridBand) As UltraGridChildBand
		Get
			Dim childBand As UltraGridChildBand = CType(Me.childBands(band), UltraGridChildBand)
			If childBand Is Nothing Then
				childBand = New UltraGridChildBand(Me.rowValue, band)
				Me.childBands(band) = childBand
			End If
			Return childBand
		End Get
	End Property

	Default Public ReadOnly Property Item(ByVal key As String) As UltraGridChildBand
		Get
			Return Me(Me.rowValue.Band.Layout.Bands(key))
		End Get
	End Property

End Class
