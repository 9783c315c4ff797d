#Region "AfterRowFilterChangedEventArgs class"

''' <summary>
''' Raised after a column's row filter changed.
''' </summary>
Public Class AfterRowFilterChangedEventArgs
    Inherits EventArgs

    Private _column As UltraGridColumn
    Private _newColumnFilter As ColumnFilter

    Public Sub New(ByVal column As UltraGridColumn, ByVal newColumnFilter As ColumnFilter)
        Me._column = column
        Me._newColumnFilter = newColumnFilter
    End Sub

    Public ReadOnly Property Column() As UltraGridColumn
        Get
            Return Me._column
        End Get
    End Property

    Public ReadOnly Property NewColumnFilter() As ColumnFilter
        Get
            Return Me._newColumnFilter
        End Get
    End Property
End Class 'AfterRowFilterChangedEventArgs

#End Region 'AfterRowFilterChangedEventArgs class
