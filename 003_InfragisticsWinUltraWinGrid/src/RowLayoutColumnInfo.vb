Public Class RowLayoutColumnInfo
	Inherits SubObjectBase

	Friend ReadOnly Property AllowCellSizingResolved() As Object

	Friend ReadOnly Property Column() As UltraGridColumn

	Friend Sub Initialize(ByVal ParamArray args() As Object)
	End Sub

	Friend Sub InitializeFrom(ByVal ParamArray args() As Object)
	End Sub

	Friend ReadOnly Property LabelPositionResolved() As LabelPosition

	Friend Property LabelSpan() As Integer

	Friend ReadOnly Property LabelSpanResolved() As Object

	Friend Property OriginX() As Object

	Friend ReadOnly Property OriginXResolved() As Object

	Friend Property OriginY() As Object

	Friend ReadOnly Property OriginYResolved() As Object

	Friend Property PreferredCellSize() As Object

	Friend Property PreferredLabelSize() As Object

	Friend Sub Reset(ByVal ParamArray args() As Object)
	End Sub

	Friend Function ShouldSerialize() As Boolean
		Return Nothing
	End Function

	Friend Property SpanX() As Object

	Friend ReadOnly Property SpanXResolved() As Object

	Friend Property SpanY() As Object

	Friend ReadOnly Property SpanYResolved() As Object

	Friend ReadOnly Property SubObjectPropChanged() As Object

	Friend ReadOnly Property CachedItemRectCell() As UltraGridCell

	Friend ReadOnly Property CellInsets() As Object

	Friend Sub InitColumn(ByVal ParamArray args() As Object)
	End Sub

	Friend ReadOnly Property MinimumCellSize() As Size

	Friend ReadOnly Property SpansEntireLayoutHeight() As Integer

	Friend ReadOnly Property WeightX() As Object

	Friend ReadOnly Property WeightY() As Object

End Class
