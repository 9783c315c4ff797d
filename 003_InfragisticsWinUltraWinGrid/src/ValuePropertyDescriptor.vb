''' <summary>
''' The one column of a list of plain values (strings, numbers): its value is the item itself.
''' </summary>
Friend Class ValuePropertyDescriptor
	Inherits PropertyDescriptor

	Private ReadOnly itemType As Type

	Friend Sub New(ByVal name As String, ByVal itemType As Type)
		MyBase.New(name, Nothing)
		Me.itemType = itemType
	End Sub

	Public Overrides ReadOnly Property ComponentType() As Type
		Get
			Return Me.itemType
		End Get
	End Property

	Public Overrides ReadOnly Property PropertyType() As Type
		Get
			Return Me.itemType
		End Get
	End Property

	Public Overrides ReadOnly Property IsReadOnly() As Boolean
		Get
			Return True
		End Get
	End Property

	Public Overrides Function GetValue(ByVal component As Object) As Object
		Return component
	End Function

	Public Overrides Sub SetValue(ByVal component As Object, ByVal value As Object)
	End Sub

	Public Overrides Function CanResetValue(ByVal component As Object) As Boolean
		Return False
	End Function

	Public Overrides Sub ResetValue(ByVal component As Object)
	End Sub

	Public Overrides Function ShouldSerializeValue(ByVal component As Object) As Boolean
		Return False
	End Function

End Class
