' Carries the data a handler receives after column headers change position: which kind of position
' change happened and which headers took part. The constructor sets both values once and they can
' only be read afterwards. The array reference is stored as passed, so the caller and every
' handler work on the same array.
Imports System.Runtime.InteropServices

#Region "AfterColPosChangedEventArgs Class"

''' <summary>
''' Event arguments used by the AfterColPosChanged event.
''' </summary>
Public Class AfterColPosChangedEventArgs
    Inherits EventArgs

    Private _posChanged As PosChanged
    Private _columnHeaders As ColumnHeader()

    Public Sub New( _
        ByVal posChanged As PosChanged, _
        ByVal columnHeaders As ColumnHeader() _
    )
        Me._posChanged = posChanged
        Me._columnHeaders = columnHeaders
    End Sub

    Public ReadOnly Property PosChanged() As PosChanged
        Get
            Return _posChanged
        End Get
    End Property

    Public ReadOnly Property ColumnHeaders() As ColumnHeader()
        Get
            Return _columnHeaders
        End Get
    End Property
End Class 'AfterColPosChangedEventArgs

#End Region 'AfterColPosChangedEventArgs Class
