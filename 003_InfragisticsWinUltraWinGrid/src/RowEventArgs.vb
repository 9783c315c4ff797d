' Carries one grid row to a handler; the constructor sets it and the class exposes it read-only.
#Region "RowEventArgs class"

Public Class RowEventArgs
    Inherits EventArgs

    Private _row As UltraGridRow

    Public Sub New(ByVal row As UltraGridRow)
        Me._row = row
    End Sub

    Public ReadOnly Property Row() As UltraGridRow
        Get
            Return _row
        End Get
    End Property
End Class 'RowEventArgs

#End Region 'RowEventArgs class
