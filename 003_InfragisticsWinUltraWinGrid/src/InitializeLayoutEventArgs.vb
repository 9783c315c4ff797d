#Region "InitializeLayoutEventArgs class"

''' <summary>
''' Raised when the layout is initialized after binding.
''' </summary>
Public Class InitializeLayoutEventArgs
    Inherits EventArgs

    Private _layout As UltraGridLayout

    Public Sub New(ByVal layout As UltraGridLayout)
        Me._layout = layout
    End Sub

    Public ReadOnly Property Layout() As UltraGridLayout
        Get
            Return Me._layout
        End Get
    End Property
End Class 'InitializeLayoutEventArgs

#End Region 'InitializeLayoutEventArgs class
