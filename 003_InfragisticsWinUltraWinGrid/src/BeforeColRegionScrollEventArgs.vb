' Gives a cancelable handler two column scroll region objects that describe the scroll about to
' happen: the state it would move to and the state it is in now.
Imports System.Runtime.InteropServices
Imports System.ComponentModel

#Region "BeforeColRegionScrollEventArgs class"

Public Class BeforeColRegionScrollEventArgs
    Inherits CancelEventArgs

    Private _newState As ColScrollRegion
    Private _oldState As ColScrollRegion

    ''' <summary>
    ''' Parameter order is new state first, then old state. Both have the same type, so arguments
    ''' swapped at a call site still compile.
    ''' </summary>
    Public Sub New( _
        ByVal newState As ColScrollRegion, _
        ByVal oldState As ColScrollRegion _
    )
        Me._newState = newState
        Me._oldState = oldState
    End Sub

    Public ReadOnly Property NewState() As ColScrollRegion
        Get
            Return _newState
        End Get
    End Property

    Public ReadOnly Property OldState() As ColScrollRegion
        Get
            Return _oldState
        End Get
    End Property
End Class 'BeforeColRegionScrollEventArgs

#End Region 'BeforeColRegionScrollEventArgs class
