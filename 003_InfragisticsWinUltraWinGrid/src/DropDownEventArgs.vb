' Non-cancelable counterpart of the cancelable drop-down data. It carries only the owning Windows
' Forms control, which the constructor sets and the class exposes read-only.
Imports System.Windows.Forms

#Region "DropDownEventArgs class"

Public Class DropDownEventArgs
    Inherits EventArgs

    Private _owner As Control

    Public Sub New(ByVal owner As Control)
        Me._owner = owner
    End Sub

    Public ReadOnly Property Owner() As  Control 
        Get
            Return _owner
        End Get
    End Property
End Class 'DropDownEventArgs

#End Region 'DropDownEventArgs class
