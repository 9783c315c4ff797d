''' <summary>
''' The area where a row scroll region and a column scroll region cross; it holds the rows and headers shown there.
''' </summary>
Public Class RowColRegionIntersectionUIElement
	Inherits UIElement

	Public Sub New(ByVal parent As UIElement, ByVal rowScrollRegion As RowScrollRegion, ByVal colScrollRegion As ColScrollRegion)
		MyBase.New(parent)
		Me.rowScrollRegionValue = rowScrollRegion
		Me.colScrollRegionValue = colScrollRegion
	End Sub

	Private rowScrollRegionValue As RowScrollRegion
	Private colScrollRegionValue As ColScrollRegion

	Public ReadOnly Property RowScrollRegion() As RowScrollRegion
		Get
			Return Me.rowScrollRegionValue
		End Get
	End Property

	Public ReadOnly Property ColScrollRegion() As ColScrollRegion
		Get
			Return Me.colScrollRegionValue
		End Get
	End Property

	Public Overrides Function GetContext(ByVal type As System.Type, ByVal checkParentElementContexts As Boolean) As Object
		If Not type Is Nothing Then
			If type.IsInstanceOfType(Me.rowScrollRegionValue) Then
				Return Me.rowScrollRegionValue
			End If
			If type.IsInstanceOfType(Me.colScrollRegionValue) Then
				Return Me.colScrollRegionValue
			End If
		End If
		Return MyBase.GetContext(type, checkParentElementContexts)
	End Function

	''' <summary>
	''' Accessible object of the RowColRegionIntersectionUIElement.
	''' </summary>
	Public Class RowColRegionAccessibleObject
		Inherits UIElementAccessibleObject

		Public Sub New(ByVal element As RowColRegionIntersectionUIElement)
			MyBase.New(element, AccessibleRole.Table, SR.GetString("AccessibleName_RowColRegion"))
		End Sub
	End Class

End Class
