''' <summary>
''' A keyed collection of the layout (bands, columns, summaries) that saves and loads its items,
''' in their order, with the layout.
''' </summary>
<Serializable()> _
Public MustInherit Class SerializedItemsCollectionBase(Of TItem)
	Inherits KeyedSubObjectsCollectionBase
	Implements System.Runtime.Serialization.ISerializable

	Protected Sub New()
	End Sub

	''' <summary>
	''' Deserialization constructor: the saved items, in their order.
	''' </summary>
	Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
		For Each entry As System.Runtime.Serialization.SerializationEntry In info
			If TypeOf entry.Value Is TItem Then
				MyBase.InternalAdd(entry.Value)
			End If
		Next
	End Sub

	Private Sub GetObjectData(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext) Implements System.Runtime.Serialization.ISerializable.GetObjectData
		For i As Integer = 0 To Me.Count - 1
			info.AddValue(i.ToString(), Me.GetItem(i))
		Next
	End Sub

End Class
