Public Class ColumnHeader
	Inherits HeaderBase

	Friend ReadOnly Property Appearance() As AppearanceBase

	Friend ReadOnly Property Column() As UltraGridColumn

	Friend Function GetColumn() As UltraGridColumn
		Return Nothing
	End Function

	Friend ReadOnly Property Group() As UltraGridGroup

	Friend Sub InitColumn(ByVal ParamArray args() As Object)
	End Sub

	Friend ReadOnly Property Origin() As Integer

	Friend ReadOnly Property proportionalResizeOverride() As DefaultableBoolean

	Friend Sub Reset(ByVal ParamArray args() As Object)
	End Sub

	Friend Sub SetOrigin(ByVal ParamArray args() As Object)
	End Sub

	Friend Function ShouldSerialize() As Boolean
		Return Nothing
	End Function

	Friend ReadOnly Property SortIndicator() As SortIndicator

	Friend ReadOnly Property SubObjectPropChanged() As Object

End Class
