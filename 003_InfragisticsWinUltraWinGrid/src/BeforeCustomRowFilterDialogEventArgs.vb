Imports System.ComponentModel

#Region "BeforeCustomRowFilterDialogEventArgs class"

''' <summary>
''' Raised before the custom row filter dialog is shown; cancelable.
''' </summary>
Public Class BeforeCustomRowFilterDialogEventArgs
    Inherits CancelEventArgs

    Private _rows As RowsCollection
    Private _column As UltraGridColumn

    Public Sub New(ByVal rows As RowsCollection, ByVal column As UltraGridColumn)
        Me._rows = rows
        Me._column = column
    End Sub

    Public ReadOnly Property Rows() As RowsCollection
        Get
            Return Me._rows
        End Get
    End Property

    Public ReadOnly Property Column() As UltraGridColumn
        Get
            Return Me._column
        End Get
    End Property
End Class 'BeforeCustomRowFilterDialogEventArgs

#End Region 'BeforeCustomRowFilterDialogEventArgs class
