' Passes one column scroll region to a handler, fixed by the constructor and exposed read-only.
' Because it derives from plain EventArgs, a handler has no Cancel flag, unlike in the
' before-removal variant.
Imports System.Runtime.InteropServices

#Region "ColScrollRegionEventArgs class"

Public Class ColScrollRegionEventArgs
    Inherits EventArgs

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
End Class 'ColScrollRegionEventArgs

#End Region 'ColScrollRegionEventArgs class
