' Passes a row, and whether it is filtered out, to a handler. The row is read-only, while
' RowFilteredOut is the one value a handler can change.
Imports System.Runtime.InteropServices
Imports System.ComponentModel

#Region "FilterRowEventArgs class"

Public Class FilterRowEventArgs
    Inherits EventArgs

    Private _row As UltraGridRow = Nothing
    Private _rowFilteredOut As Boolean = False

    Public Sub New( _
        ByVal row As UltraGridRow, _
        ByVal isRowFilteredOut As Boolean _
    )
        Me._row = row
        Me._rowFilteredOut = isRowFilteredOut
    End Sub

    Public ReadOnly Property Row() As UltraGridRow
        Get
            Return _row
        End Get
    End Property

    ''' <summary>
    ''' Starts at the isRowFilteredOut argument, and a handler may overwrite it, for example turning
    ''' True into False.
    ''' </summary>
    Public Property RowFilteredOut() As Boolean
        Get
            Return _rowFilteredOut
        End Get
        Set(ByVal value As Boolean)
            _rowFilteredOut = value
        End Set
    End Property
End Class 'FilterRowEventArgs

#End Region 'FilterRowEventArgs class
