Imports System.ComponentModel

#Region "CancelableRowEventArgs class"

''' <summary>
''' Carries a single row; cancelable.
''' </summary>
Public Class CancelableRowEventArgs
    Inherits CancelEventArgs

    Private _row As UltraGridRow

    Public Sub New(ByVal row As UltraGridRow)
        Me._row = row
    End Sub

    Public ReadOnly Property Row() As UltraGridRow
        Get
            Return Me._row
        End Get
    End Property
End Class 'CancelableRowEventArgs

#End Region 'CancelableRowEventArgs class
