Imports System.ComponentModel

#Region "BeforeRowsDeletedEventArgs class"

''' <summary>
''' Raised before rows are deleted; cancelable, and the delete prompt may be turned on or off.
''' </summary>
Public Class BeforeRowsDeletedEventArgs
    Inherits CancelEventArgs

    Private _rows As UltraGridRow()
    Private _displayPromptMsg As Boolean

    Public Sub New(ByVal rows As UltraGridRow(), ByVal displayPromptMsg As Boolean)
        Me._rows = rows
        Me._displayPromptMsg = displayPromptMsg
    End Sub

    Public ReadOnly Property Rows() As UltraGridRow()
        Get
            Return Me._rows
        End Get
    End Property

    Public Property DisplayPromptMsg() As Boolean
        Get
            Return Me._displayPromptMsg
        End Get
        Set(ByVal Value As Boolean)
            Me._displayPromptMsg = Value
        End Set
    End Property
End Class 'BeforeRowsDeletedEventArgs

#End Region 'BeforeRowsDeletedEventArgs class
