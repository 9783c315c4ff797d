''' <summary>
''' What went wrong with the data (the exception, the row and cell, where it came from and the
''' message), handed to the grid's Error event.
''' </summary>
Public Class DataErrorInfo

	Private ReadOnly exceptionValue As Exception
	Private ReadOnly invalidValueField As Object
	Private ReadOnly rowValue As UltraGridRow
	Private ReadOnly cellValue As UltraGridCell
	Private ReadOnly sourceValue As DataErrorSource
	Private ReadOnly messageValue As String

	Friend Sub New(ByVal exception As Exception, ByVal invalidValue As Object, ByVal row As UltraGridRow, ByVal cell As UltraGridCell, ByVal source As DataErrorSource, ByVal message As String)
		Me.exceptionValue = exception
		Me.invalidValueField = invalidValue
		Me.rowValue = row
		Me.cellValue = cell
		Me.sourceValue = source
		Me.messageValue = message
	End Sub

	Public ReadOnly Property Exception() As Exception
		Get
			Return Me.exceptionValue
		End Get
	End Property

	Public ReadOnly Property InvalidValue() As Object
		Get
			Return Me.invalidValueField
		End Get
	End Property

	Public ReadOnly Property Row() As UltraGridRow
		Get
			Return Me.rowValue
		End Get
	End Property

	Public ReadOnly Property Cell() As UltraGridCell
		Get
			Return Me.cellValue
		End Get
	End Property

	Public ReadOnly Property Source() As DataErrorSource
		Get
			Return Me.sourceValue
		End Get
	End Property

	Public ReadOnly Property ErrorText() As String
		Get
			Return Me.messageValue
		End Get
	End Property

End Class
