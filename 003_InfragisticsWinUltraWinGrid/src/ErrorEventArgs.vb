#Region "ErrorEventArgs class"

''' <summary>
''' Raised for the grid's Error event: a data error (DataErrorInfo) or a character that a
''' mask rejected (MaskErrorInfo). ErrorText is the message shown.
''' </summary>
Public Class ErrorEventArgs
    Inherits EventArgs

    Private _dataErrorInfo As DataErrorInfo = Nothing
    Private _maskErrorInfo As MaskErrorInfo = Nothing
    Private _errorText As String = Nothing

    Public Sub New(ByVal dataErrorInfo As DataErrorInfo)
        Me._dataErrorInfo = dataErrorInfo
    End Sub

    Public Sub New(ByVal maskErrorInfo As MaskErrorInfo, ByVal errorText As String)
        Me._maskErrorInfo = maskErrorInfo
        Me._errorText = errorText
    End Sub

    Public ReadOnly Property DataErrorInfo() As DataErrorInfo
        Get
            Return Me._dataErrorInfo
        End Get
    End Property

    Public ReadOnly Property MaskErrorInfo() As MaskErrorInfo
        Get
            Return Me._maskErrorInfo
        End Get
    End Property

    Public Property ErrorText() As String
        Get
            Return Me._errorText
        End Get
        Set(ByVal Value As String)
            Me._errorText = Value
        End Set
    End Property
End Class 'ErrorEventArgs

#End Region 'ErrorEventArgs class
