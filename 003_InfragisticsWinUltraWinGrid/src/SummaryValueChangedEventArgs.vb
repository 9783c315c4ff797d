' Passes one summary value to a handler, set by the constructor and exposed read-only. The
' constructor always overwrites the field's Nothing initializer with its argument.
Imports System.Runtime.InteropServices
Imports System.ComponentModel

#Region "SummaryValueChangedEventArgs class"

Public Class SummaryValueChangedEventArgs
    Inherits EventArgs

    Private _summaryValue As SummaryValue = Nothing

    Public Sub New( _
        ByVal summaryValue As SummaryValue _
    )
        Me._summaryValue = summaryValue
    End Sub

    Public ReadOnly Property SummaryValue() As SummaryValue
        Get
            Return _summaryValue
        End Get
    End Property
End Class 'SummaryValueChangedEventArgs

#End Region 'SummaryValueChangedEventArgs class
