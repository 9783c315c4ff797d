Imports System.ComponentModel

#Region "BeforeSortChangeEventArgs class"

''' <summary>
''' Raised before a band's sort changes; cancelable. ProcessMode is settable.
''' </summary>
Public Class BeforeSortChangeEventArgs
    Inherits CancelEventArgs

    Private _band As UltraGridBand
    Private _sortedColumns As SortedColumnsCollection
    Private _processMode As ProcessMode = Infragistics.Win.UltraWinGrid.ProcessMode.Lazy

    Public Sub New(ByVal band As UltraGridBand, ByVal sortedColumns As SortedColumnsCollection)
        Me._band = band
        Me._sortedColumns = sortedColumns
    End Sub

    Public ReadOnly Property Band() As UltraGridBand
        Get
            Return Me._band
        End Get
    End Property

    Public ReadOnly Property SortedColumns() As SortedColumnsCollection
        Get
            Return Me._sortedColumns
        End Get
    End Property

    Public Property ProcessMode() As ProcessMode
        Get
            Return Me._processMode
        End Get
        Set(ByVal Value As ProcessMode)
            Me._processMode = Value
        End Set
    End Property
End Class 'BeforeSortChangeEventArgs

#End Region 'BeforeSortChangeEventArgs class
