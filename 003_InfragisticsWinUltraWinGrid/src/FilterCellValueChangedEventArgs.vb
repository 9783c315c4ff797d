#Region "FilterCellValueChangedEventArgs class"

''' <summary>
''' Raised when the value of a filter row cell changed; ApplyNewFilter is settable.
''' </summary>
Public Class FilterCellValueChangedEventArgs
    Inherits EventArgs

    Private _filterCell As UltraGridFilterCell
    Private _applyNewFilter As Boolean

    Public Sub New(ByVal filterCell As UltraGridFilterCell, ByVal applyNewFilter As Boolean)
        Me._filterCell = filterCell
        Me._applyNewFilter = applyNewFilter
    End Sub

    Public ReadOnly Property FilterCell() As UltraGridFilterCell
        Get
            Return Me._filterCell
        End Get
    End Property

    Public Property ApplyNewFilter() As Boolean
        Get
            Return Me._applyNewFilter
        End Get
        Set(ByVal Value As Boolean)
            Me._applyNewFilter = Value
        End Set
    End Property
End Class 'FilterCellValueChangedEventArgs

#End Region 'FilterCellValueChangedEventArgs class
