Imports System.ComponentModel

#Region "BeforeSelectChangeEventArgs class"

''' <summary>
''' Raised before the selection changes; cancelable. NewSelections holds the proposed selection.
''' </summary>
Public Class BeforeSelectChangeEventArgs
    Inherits CancelEventArgs

    Private _type As System.Type
    Private _newSelections As Selected

    Public Sub New(ByVal type As System.Type, ByVal newSelections As Selected)
        Me._type = type
        Me._newSelections = newSelections
    End Sub

    Public ReadOnly Property Type() As System.Type
        Get
            Return Me._type
        End Get
    End Property

    Public ReadOnly Property NewSelections() As Selected
        Get
            Return Me._newSelections
        End Get
    End Property
End Class 'BeforeSelectChangeEventArgs

#End Region 'BeforeSelectChangeEventArgs class
