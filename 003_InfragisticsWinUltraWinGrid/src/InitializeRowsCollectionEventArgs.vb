#Region "InitializeRowsCollectionEventArgs class"

''' <summary>
''' Raised when a rows collection is created.
''' </summary>
Public Class InitializeRowsCollectionEventArgs
    Inherits EventArgs

    Private _rows As RowsCollection

    Public Sub New(ByVal rows As RowsCollection)
        Me._rows = rows
    End Sub

    Public ReadOnly Property Rows() As RowsCollection
        Get
            Return Me._rows
        End Get
    End Property
End Class 'InitializeRowsCollectionEventArgs

#End Region 'InitializeRowsCollectionEventArgs class
