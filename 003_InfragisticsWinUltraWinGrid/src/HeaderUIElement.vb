''' <summary>
''' The element of a column, group or band header.
''' </summary>
Public Class HeaderUIElement
	Inherits AdjustableUIElement

	Public Sub New(ByVal parent As UIElement)
		MyBase.New(parent, True, False)
	End Sub

	Friend Sub InternalInitAppearance(ByRef appData As AppearanceData, ByRef requestedProps As AppearancePropFlags)
		Me.InitAppearance(appData, requestedProps)
	End Sub

	' Sizes the header's column (outside row-layout mode) to the new extent.
	Friend Shared Sub ApplyAdjustmentNonRowLayoutMode(ByVal header As HeaderBase, ByVal newExtent As Integer)
		Dim columnHeader As ColumnHeader = TryCast(header, ColumnHeader)
		If Not columnHeader Is Nothing AndAlso Not columnHeader.Column Is Nothing Then
			columnHeader.Column.Width = Math.Max(0, newExtent)
		End If
	End Sub

	' Sizes the header's column (outside row-layout mode) to fit its cells.
	Friend Shared Sub AutoResizeNonRowLayoutMode(ByVal header As HeaderBase, ByVal element As UIElement)
		Dim columnHeader As ColumnHeader = TryCast(header, ColumnHeader)
		If Not columnHeader Is Nothing AndAlso Not columnHeader.Column Is Nothing Then
			columnHeader.Column.PerformAutoResize()
		End If
	End Sub

End Class
