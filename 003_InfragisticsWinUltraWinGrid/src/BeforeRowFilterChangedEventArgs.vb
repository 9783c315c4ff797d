' Hands a cancelable handler the column filter that is about to be applied, plus a process mode it
' may change. The filter is read-only; apart from Cancel, ProcessMode is the only writable value.
Imports System.Runtime.InteropServices
Imports System.ComponentModel

#Region "BeforeRowFilterChangedEventArgs class"

Public Class BeforeRowFilterChangedEventArgs
    Inherits CancelEventArgs

    Private _processMode As ProcessMode
    Private _newColumnFilter As ColumnFilter = Nothing

    Public Sub New( _
        ByVal newColumnFilter As ColumnFilter _
    )
        Me._newColumnFilter = newColumnFilter
        ' Every new instance starts as Lazy, and only a handler's assignment through ProcessMode
        ' changes it. The Nothing initializer on the filter field is always replaced by the
        ' constructor argument.
        Me._processMode = Infragistics.Win.UltraWinGrid.ProcessMode.Lazy
    End Sub

    Public ReadOnly Property NewColumnFilter() As ColumnFilter
        Get
            Return _newColumnFilter
        End Get
    End Property

    Public Property ProcessMode() As ProcessMode
        Get
            Return _processMode
        End Get
        Set(ByVal Value As ProcessMode)
            _processMode = Value
        End Set
    End Property
End Class 'BeforeRowFilterChangedEventArgs

#End Region 'BeforeRowFilterChangedEventArgs class
