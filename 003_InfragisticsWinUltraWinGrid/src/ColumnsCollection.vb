Public Class ColumnsCollection
	Inherits KeyedSubObjectsCollectionBase

	Friend Function Add() As Object
		Return Nothing
	End Function

	Friend ReadOnly Property Band() As UltraGridBand

	Friend ReadOnly Property BoundColumnsCount() As Integer

	Friend ReadOnly Property ChapteredColumnsCount() As Integer

	Friend ReadOnly Property Count() As Integer

	Friend Function GetEnumerator() As ColumnEnumerator
		Return Nothing
	End Function

	Friend Sub Remove(ByVal ParamArray args() As Object)
	End Sub

End Class
