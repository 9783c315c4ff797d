#Region "AfterRowLayoutItemResizedEventArgs class"

''' <summary>
''' Raised after a row-layout item was resized.
''' </summary>
Public Class AfterRowLayoutItemResizedEventArgs
    Inherits EventArgs

    Private _layoutItem As Infragistics.Win.Layout.ILayoutItem
    Private _resizeType As RowLayoutItemResizeType

    Public Sub New(ByVal layoutItem As Infragistics.Win.Layout.ILayoutItem, ByVal resizeType As RowLayoutItemResizeType)
        Me._layoutItem = layoutItem
        Me._resizeType = resizeType
    End Sub

    Public ReadOnly Property LayoutItem() As Infragistics.Win.Layout.ILayoutItem
        Get
            Return Me._layoutItem
        End Get
    End Property

    Public ReadOnly Property ResizeType() As RowLayoutItemResizeType
        Get
            Return Me._resizeType
        End Get
    End Property
End Class 'AfterRowLayoutItemResizedEventArgs

#End Region 'AfterRowLayoutItemResizedEventArgs class
