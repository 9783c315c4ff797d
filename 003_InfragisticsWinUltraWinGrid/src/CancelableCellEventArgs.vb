Imports System.ComponentModel

#Region "CancelableCellEventArgs class"

''' <summary>
''' Carries a single cell; cancelable.
''' </summary>
Public Class CancelableCellEventArgs
    Inherits CancelEventArgs

    Private _cell As UltraGridCell

    Public Sub New(ByVal cell As UltraGridCell)
        Me._cell = cell
    End Sub

    Public ReadOnly Property Cell() As UltraGridCell
        Get
            Return Me._cell
        End Get
    End Property
End Class 'CancelableCellEventArgs

#End Region 'CancelableCellEventArgs class
