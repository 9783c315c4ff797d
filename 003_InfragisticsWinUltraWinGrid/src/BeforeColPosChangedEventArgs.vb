Imports System.ComponentModel

#Region "BeforeColPosChangedEventArgs class"

''' <summary>
''' Raised before columns are moved, swapped or sized; cancelable.
''' </summary>
Public Class BeforeColPosChangedEventArgs
    Inherits CancelEventArgs

    Private _posChanged As PosChanged
    Private _columnHeaders As ColumnHeader()

    Public Sub New(ByVal posChanged As PosChanged, ByVal columnHeaders As ColumnHeader())
        Me._posChanged = posChanged
        Me._columnHeaders = columnHeaders
    End Sub

    Public ReadOnly Property PosChanged() As PosChanged
        Get
            Return Me._posChanged
        End Get
    End Property

    Public ReadOnly Property ColumnHeaders() As ColumnHeader()
        Get
            Return Me._columnHeaders
        End Get
    End Property
End Class 'BeforeColPosChangedEventArgs

#End Region 'BeforeColPosChangedEventArgs class
