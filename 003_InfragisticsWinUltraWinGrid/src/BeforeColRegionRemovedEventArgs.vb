' Passes one column scroll region to a handler that runs before that region is removed. Deriving
' from CancelEventArgs gives the handler a Cancel flag to set, while the region itself stays
' read-only.
Imports System.Runtime.InteropServices
Imports System.ComponentModel

#Region "BeforeColRegionRemovedEventArgs class"

Public Class BeforeColRegionRemovedEventArgs
    Inherits CancelEventArgs

    Private _colScrollRegion As ColScrollRegion

    Public Sub New( _
        ByVal colScrollRegion As ColScrollRegion _
    )
        Me._colScrollRegion = colScrollRegion
    End Sub

    Public ReadOnly Property ColScrollRegion() As ColScrollRegion
        Get
            Return Me._colScrollRegion
        End Get
    End Property
End Class 'BeforeColRegionRemovedEventArgs

#End Region 'BeforeColRegionRemovedEventArgs class
