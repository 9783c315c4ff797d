#Region "DoubleClickRowEventArgs class"

''' <summary>
''' Raised when a row is double-clicked; RowArea tells which part of the row.
''' </summary>
Public Class DoubleClickRowEventArgs
    Inherits EventArgs

    Private _row As UltraGridRow
    Private _rowArea As RowArea

    Public Sub New(ByVal row As UltraGridRow, ByVal rowArea As RowArea)
        Me._row = row
        Me._rowArea = rowArea
    End Sub

    Public ReadOnly Property Row() As UltraGridRow
        Get
            Return Me._row
        End Get
    End Property

    Public ReadOnly Property RowArea() As RowArea
        Get
            Return Me._rowArea
        End Get
    End Property
End Class 'DoubleClickRowEventArgs

#End Region 'DoubleClickRowEventArgs class
