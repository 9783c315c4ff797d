#Region "InitializeRowEventArgs class"

''' <summary>
''' Raised when a row is initialized or re-initialized.
''' </summary>
Public Class InitializeRowEventArgs
    Inherits EventArgs

    Private _row As UltraGridRow
    Private _reInitialize As Boolean

    Public Sub New(ByVal row As UltraGridRow, ByVal reInitialize As Boolean)
        Me._row = row
        Me._reInitialize = reInitialize
    End Sub

    Public ReadOnly Property Row() As UltraGridRow
        Get
            Return Me._row
        End Get
    End Property

    Public ReadOnly Property ReInitialize() As Boolean
        Get
            Return Me._reInitialize
        End Get
    End Property
End Class 'InitializeRowEventArgs

#End Region 'InitializeRowEventArgs class
