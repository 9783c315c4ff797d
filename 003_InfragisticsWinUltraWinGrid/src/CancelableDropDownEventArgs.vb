' Cancelable notification data that carries only the Windows Forms control passed in as owner,
' exposed read-only, with Cancel coming from CancelEventArgs.
Imports System.ComponentModel
Imports System.Windows.Forms


Public Class CancelableDropDownEventArgs
    Inherits CancelEventArgs

    Private _owner As Control

    Public Sub New(ByVal owner As Control)
        Me._owner = owner
    End Sub

    Public ReadOnly Property Owner() As System.Windows.Forms.Control
        Get
            Return _owner
        End Get
    End Property
End Class
