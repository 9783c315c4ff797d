' Passes one row scroll region to a handler, fixed by the constructor and exposed read-only. There
' is no Cancel flag because the class derives from EventArgs.
Imports System.Runtime.InteropServices

#Region "RowScrollRegionEventArgs class"

Public Class RowScrollRegionEventArgs
    Inherits EventArgs

    Private _rowScrollRegion As RowScrollRegion

    Public Sub New( _
        ByVal rowScrollRegion As RowScrollRegion _
    )
        Me._rowScrollRegion = rowScrollRegion
    End Sub

    Public ReadOnly Property RowScrollRegion() As RowScrollRegion
        Get
            Return Me._rowScrollRegion
        End Get
    End Property
End Class 'RowScrollRegionEventArgs

#End Region 'RowScrollRegionEventArgs class
