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

	Friend ReadOnly Property AllowRowSummaries() As AllowRowSummaries

	Friend ReadOnly Property AllowSizing() As Boolean

	Friend ReadOnly Property AllowSwapping() As Boolean

	Friend ReadOnly Property Caption() As String

	Friend Function Clone() As Object
		Return Nothing
	End Function

	Friend ReadOnly Property ExclusiveColScrollRegion() As Object

	Friend ReadOnly Property Extent() As Integer

	Friend Property FirstItem() As Boolean

	Friend ReadOnly Property FixedHeaderIndicatorResolved() As Object

	Friend ReadOnly Property FixedResolved() As Boolean

	Friend Sub GetResizeRange(ByVal ParamArray args() As Object)
	End Sub

	Friend ReadOnly Property HasFilterIcons() As Boolean

	Friend ReadOnly Property Height() As Integer

	Friend ReadOnly Property HiddenResolved() As Boolean

	Friend Sub InitializeFrom(ByVal ParamArray args() As Object)
	End Sub

	Friend Sub InternalSetFixed(ByVal ParamArray args() As Object)
	End Sub

	Friend Sub InternalSetVisiblePosValue(ByVal ParamArray args() As Object)
	End Sub

	Friend Property LastItem() As Object

	Friend Sub NotifyFixedChanged(ByVal ParamArray args() As Object)
	End Sub

	Friend ReadOnly Property OverallExtent() As Integer

	Friend ReadOnly Property OverallOrigin() As Integer

	Friend Sub ResolveAppearance(ByVal ParamArray args() As Object)
	End Sub

	Friend ReadOnly Property RowSelectorExtent() As Integer

	Friend Sub SetInBeforePosChanged(ByVal ParamArray args() As Object)
	End Sub

	Friend ReadOnly Property VisiblePosition() As Integer

End Class
