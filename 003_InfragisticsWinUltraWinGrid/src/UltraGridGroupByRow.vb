''' <summary>
''' A row that groups the rows having the same value of a group-by column.
''' </summary>
Public Class UltraGridGroupByRow
	Inherits UltraGridRow

	Private ReadOnly columnValue As UltraGridColumn
	Private ReadOnly valueField As Object

	Friend Sub New(ByVal parentCollection As RowsCollection, ByVal column As UltraGridColumn, ByVal value As Object)
		MyBase.New(parentCollection.Band, parentCollection)
		Me.columnValue = column
		Me.valueField = value
	End Sub

	Public ReadOnly Property Column() As UltraGridColumn
		Get
			Return Me.columnValue
		End Get
	End Property

	''' <summary>
	''' The value the grouped rows share.
	''' </summary>
	Public ReadOnly Property Value() As Object
		Get
			Return Me.valueField
		End Get
	End Property

	Public Overrides ReadOnly Property IsDataRow() As Boolean
		Get
			Return False
		End Get
	End Property

	Friend Property EditorContext() As Object

End Class
