#Region "DoubleClickCellEventArgs class"

''' <summary>
''' Raised when a cell is double-clicked.
''' </summary>
Public Class DoubleClickCellEventArgs
    Inherits EventArgs

    Private _cell As UltraGridCell

    Public Sub New(ByVal cell As UltraGridCell)
        Me._cell = cell
    End Sub

    Public ReadOnly Property Cell() As UltraGridCell
        Get
            Return Me._cell
        End Get
    End Property
End Class 'DoubleClickCellEventArgs

#End Region 'DoubleClickCellEventArgs class
