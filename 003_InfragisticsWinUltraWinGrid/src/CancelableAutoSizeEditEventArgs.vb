Imports System.ComponentModel

#Region "CancelableAutoSizeEditEventArgs class"

''' <summary>
''' Raised before a cell that auto-sizes in edit mode enters edit mode; cancelable.
''' </summary>
Public Class CancelableAutoSizeEditEventArgs
    Inherits CancelEventArgs

    Private _autoSizeEdit As DefaultableBoolean

    Public Sub New(ByVal autoSizeEdit As DefaultableBoolean)
        Me._autoSizeEdit = autoSizeEdit
    End Sub

    Public ReadOnly Property AutoSizeEdit() As DefaultableBoolean
        Get
            Return Me._autoSizeEdit
        End Get
    End Property
End Class 'CancelableAutoSizeEditEventArgs

#End Region 'CancelableAutoSizeEditEventArgs class
