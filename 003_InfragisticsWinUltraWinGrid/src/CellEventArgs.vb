#Region "CellEventArgs class"

''' <summary>
''' Carries a single cell.
''' </summary>
Public Class CellEventArgs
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
End Class 'CellEventArgs

#End Region 'CellEventArgs class
