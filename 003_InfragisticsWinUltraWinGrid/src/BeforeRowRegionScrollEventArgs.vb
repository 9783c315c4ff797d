Imports System.ComponentModel

#Region "BeforeRowRegionScrollEventArgs class"

''' <summary>
''' Raised before a row scroll region scrolls; cancelable.
''' </summary>
Public Class BeforeRowRegionScrollEventArgs
    Inherits CancelEventArgs

    Private _newState As RowScrollRegion
    Private _oldState As RowScrollRegion

    Public Sub New(ByVal newState As RowScrollRegion, ByVal oldState As RowScrollRegion)
        Me._newState = newState
        Me._oldState = oldState
    End Sub

    Public ReadOnly Property NewState() As RowScrollRegion
        Get
            Return Me._newState
        End Get
    End Property

    Public ReadOnly Property OldState() As RowScrollRegion
        Get
            Return Me._oldState
        End Get
    End Property
End Class 'BeforeRowRegionScrollEventArgs

#End Region 'BeforeRowRegionScrollEventArgs class
