Imports System.ComponentModel

#Region "BeforeRowLayoutItemResizedEventArgs class"

''' <summary>
''' Raised before a row-layout item is resized; cancelable, and NewSpan may be changed.
''' </summary>
Public Class BeforeRowLayoutItemResizedEventArgs
    Inherits CancelEventArgs

    Private _layoutItem As Infragistics.Win.Layout.ILayoutItem
    Private _oldSize As Size
    Private _newSize As Size
    Private _resizeType As RowLayoutItemResizeType
    Private _oldSpan As Integer
    Private _newSpan As Integer

    Public Sub New(ByVal layoutItem As Infragistics.Win.Layout.ILayoutItem, ByVal oldSize As Size, ByVal newSize As Size, ByVal resizeType As RowLayoutItemResizeType, ByVal oldSpan As Integer, ByVal newSpan As Integer)
        Me._layoutItem = layoutItem
        Me._oldSize = oldSize
        Me._newSize = newSize
        Me._resizeType = resizeType
        Me._oldSpan = oldSpan
        Me._newSpan = newSpan
    End Sub

    Public ReadOnly Property LayoutItem() As Infragistics.Win.Layout.ILayoutItem
        Get
            Return Me._layoutItem
        End Get
    End Property

    Public ReadOnly Property OldSize() As Size
        Get
            Return Me._oldSize
        End Get
    End Property

    Public ReadOnly Property NewSize() As Size
        Get
            Return Me._newSize
        End Get
    End Property

    Public ReadOnly Property ResizeType() As RowLayoutItemResizeType
        Get
            Return Me._resizeType
        End Get
    End Property

    Public ReadOnly Property OldSpan() As Integer
        Get
            Return Me._oldSpan
        End Get
    End Property

    Public Property NewSpan() As Integer
        Get
            Return Me._newSpan
        End Get
        Set(ByVal Value As Integer)
            Me._newSpan = Value
        End Set
    End Property
End Class 'BeforeRowLayoutItemResizedEventArgs

#End Region 'BeforeRowLayoutItemResizedEventArgs class
