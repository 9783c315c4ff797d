' Carries a row and the owning Windows Forms control to a handler. The constructor sets both once,
' storing whatever it is given, including Nothing, and both are exposed read-only.
Imports System.ComponentModel
Imports System.Windows.Forms

#Region "RowSelectedEventArgs class"

Public Class RowSelectedEventArgs
    Inherits EventArgs

    Private _owner As Control
    Private _row As UltraGridRow

    Public Sub New(ByVal owner As Control, ByVal row As UltraGridRow)
        Me._owner = owner
        Me._row = row
    End Sub

    Public ReadOnly Property Owner() As Control
        Get
            Return _owner
        End Get
    End Property

    Public ReadOnly Property Row() As UltraGridRow
        Get
            Return _row
        End Get
    End Property
End Class 'RowSelectedEventArgs

#End Region 'RowSelectedEventArgs class
