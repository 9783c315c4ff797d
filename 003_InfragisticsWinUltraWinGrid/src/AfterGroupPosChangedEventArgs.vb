' Carries the data a handler receives after group headers change position: the kind of position
' change and the group headers involved. The constructor sets both values once and exposes them
' read-only. The array reference is kept as passed, so a change to one of its elements is visible
' to everyone who holds it.
Imports System.Runtime.InteropServices

#Region "AfterGroupPosChangedEventArgs Class"

''' <summary>
''' Event arguments used by the AfterGroupPosChanged event.
''' </summary>
Public Class AfterGroupPosChangedEventArgs
    Inherits EventArgs

    Private _posChanged As PosChanged
    Private _groupHeaders As GroupHeader()

    Public Sub New( _
        ByVal posChanged As PosChanged, _
        ByVal groupHeaders As GroupHeader() _
    )
        Me._posChanged = posChanged
        Me._groupHeaders = groupHeaders
    End Sub

    Public ReadOnly Property PosChanged() As PosChanged
        Get
            Return _posChanged
        End Get
    End Property

    Public ReadOnly Property GroupHeaders() As GroupHeader()
        Get
            Return _groupHeaders
        End Get
    End Property
End Class 'AfterGroupPosChangedEventArgs

#End Region 'AfterGroupPosChangedEventArgs Class
