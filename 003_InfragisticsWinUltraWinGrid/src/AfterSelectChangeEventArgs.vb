#Region "AfterSelectChangeEventArgs class"

''' <summary>
''' Raised after the selection changed; Type is the kind of item whose selection changed.
''' </summary>
Public Class AfterSelectChangeEventArgs
    Inherits EventArgs

    Private _type As System.Type

    Public Sub New(ByVal type As System.Type)
        Me._type = type
    End Sub

    Public ReadOnly Property Type() As System.Type
        Get
            Return Me._type
        End Get
    End Property
End Class 'AfterSelectChangeEventArgs

#End Region 'AfterSelectChangeEventArgs class
