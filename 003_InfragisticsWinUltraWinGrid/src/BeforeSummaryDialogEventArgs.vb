' Gives a cancelable handler the column and the summary dialog object involved in the summary
' dialog notification. The constructor sets both once and they are read-only, and Cancel is
' inherited from CancelEventArgs.
Imports System.Runtime.InteropServices
Imports System.ComponentModel

#Region "BeforeSummaryDialogEventArgs class"

Public Class BeforeSummaryDialogEventArgs
    Inherits CancelEventArgs

    Private _column As UltraGridColumn = Nothing
    Private _summaryDialog As SummaryDialog = Nothing

    Public Sub New( _
        ByVal column As UltraGridColumn, _
        ByVal summaryDialog As SummaryDialog _
    )
        Me._column = column
        Me._summaryDialog = summaryDialog
    End Sub

    Public ReadOnly Property Column() As UltraGridColumn
        Get
            Return _column
        End Get
    End Property

    Public ReadOnly Property SummaryDialog() As SummaryDialog
        Get
            Return _summaryDialog
        End Get
    End Property
End Class 'BeforeSummaryDialogEventArgs

#End Region 'BeforeSummaryDialogEventArgs class
