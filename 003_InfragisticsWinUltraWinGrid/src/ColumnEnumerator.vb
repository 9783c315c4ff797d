''' <summary>
''' Walks a ColumnsCollection; Current is typed as a column.
''' </summary>
Public Class ColumnEnumerator
	Inherits DisposableObjectEnumeratorBase

	Public Sub New(ByVal columns As IEnumerable)
		MyBase.New(columns)
	End Sub

	Public Shadows ReadOnly Property Current() As UltraGridColumn
		Get
			Return CType(MyBase.Current, UltraGridColumn)
		End Get
	End Property

End Class
