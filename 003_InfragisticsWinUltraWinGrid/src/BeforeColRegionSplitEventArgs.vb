' Gives a cancelable handler the column scroll region being split and the new region the split
' would create. The constructor sets both once and exposes them read-only, and Cancel is inherited
' from CancelEventArgs.
Imports System.Runtime.InteropServices
Imports System.ComponentModel

#Region "BeforeColRegionSplitEventArgs class"

Public Class BeforeColRegionSplitEventArgs
    Inherits CancelEventArgs

    Private _originalColScrollRegion As ColScrollRegion
    Private _newColScrollRegion As ColScrollRegion

    ''' <summary>
    ''' The constructor takes the original region first, while the properties list the new one
    ''' first. Both arguments have the same type, so swapping them would compile without any
    ''' warning.
    ''' </summary>
    Public Sub New( _
        ByVal originalColScrollRegion As ColScrollRegion, _
        ByVal newColScrollRegion As ColScrollRegion _
    )
        Me._originalColScrollRegion = originalColScrollRegion
        Me._newColScrollRegion = newColScrollRegion
    End Sub

    Public ReadOnly Property NewColScrollRegion() As ColScrollRegion
        Get
            Return Me._newColScrollRegion
        End Get
    End Property

    Public ReadOnly Property OriginalColScrollRegion() As ColScrollRegion
        Get
            Return Me._originalColScrollRegion
        End Get
    End Property
End Class 'BeforeColRegionSplitEventArgs

#End Region 'BeforeColRegionSplitEventArgs class
