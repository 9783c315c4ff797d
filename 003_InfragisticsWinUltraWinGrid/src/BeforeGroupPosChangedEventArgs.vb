Imports System.Runtime.InteropServices
Imports System.ComponentModel

#Region "BeforeGroupPosChangedEventArgs Class"

''' <summary>
''' Event arguments used by the BeforeGroupPosChanged event.
''' </summary>
Public Class BeforeGroupPosChangedEventArgs
    Inherits CancelEventArgs

    ''' <summary>
    ''' Cancelable. Both values are fixed at construction.
    ''' </summary>
    Private _posChanged As PosChanged
    Private _groupHeaders As GroupHeader()

    Public Sub New( _
        ByVal posChanged As PosChanged, _
        ByVal groupHeaders As GroupHeader() _
    )
        Me._posChanged = posChanged
        ' The array reference is kept, not copied. Handlers see, and can alter, the caller's
        ' array of group headers.
        Me._groupHeaders = groupHeaders
    End Sub

    ''' <summary>
    ''' Type of position change.
    ''' </summary>
    Public ReadOnly Property PosChanged() As PosChanged
        Get
            Return _posChanged
        End Get
    End Property

    ''' <summary>
    ''' The group headers whose position are going to be changed.
    ''' </summary>
    Public ReadOnly Property GroupHeaders() As GroupHeader()
        Get
            Return _groupHeaders
        End Get
    End Property

End Class 'BeforeGroupPosChangedEventArgs

#End Region 'BeforeGroupPosChangedEventArgs Class
