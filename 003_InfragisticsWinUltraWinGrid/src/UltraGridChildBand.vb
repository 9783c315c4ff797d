''' <summary>
''' A child band under one row: the rows of that row's child list in the band.
''' </summary>
Public Class UltraGridChildBand
	Inherits SubObjectBase

	Private ReadOnly parentRowValue As UltraGridRow
	Private ReadOnly bandValue As UltraGridBand
	Private rowsValue As RowsCollection = Nothing

	Friend Sub New(ByVal parentRow As UltraGridRow, ByVal band As UltraGridBand)
		Me.parentRowValue = parentRow
		Me.bandValue = band
	End Sub

	Public ReadOnly Property Band() As UltraGridBand
		Get
			Return Me.bandValue
		End Get
	End Property

	Public ReadOnly Property ParentRow() As UltraGridRow
		Get
			Return Me.parentRowValue
		End Get
	End Property

	Public ReadOnly Property Rows() As RowsCollection
		Get
			If Me.rowsValue Is Nothing Then
				Me.rowsValue = RowsCollection.CreateEmptyRowsCollection()
				Me.rowsValue.Initialize(Me.bandValue, Me.parentRowValue, Nothing)
			End If
			Return Me.rowsValue
		End Get
	End Property

End Class
