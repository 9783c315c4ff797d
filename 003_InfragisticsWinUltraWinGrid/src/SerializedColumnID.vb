''' <summary>
''' How a saved layout names a column: its key, else its position among the bound (or unbound)
''' columns of its band.
''' </summary>
<Serializable()> _
Public Class SerializedColumnID

	Private ReadOnly relativeIndexValue As Integer
	Private ReadOnly boundValue As Boolean
	Private ReadOnly keyValue As String

	Friend Sub New(ByVal relativeIndex As Integer, ByVal bound As Boolean, ByVal key As String)
		Me.relativeIndexValue = relativeIndex
		Me.boundValue = bound
		Me.keyValue = key
	End Sub

	Friend ReadOnly Property RelativeIndex() As Integer
		Get
			Return Me.relativeIndexValue
		End Get
	End Property

	Friend ReadOnly Property Bound() As Boolean
		Get
			Return Me.boundValue
		End Get
	End Property

	Friend ReadOnly Property Key() As String
		Get
			Return Me.keyValue
		End Get
	End Property

End Class
