''' <summary>
''' Tracks a control's events: which are enabled, and how many times each is in progress
''' (so that a handler that causes the same event again can be detected). The grid's and the
''' drop-down's event managers share it, each with its own event ids.
''' </summary>
Public MustInherit Class EventManagerBase(Of TId)

	Private ReadOnly inProgressCounts As New Dictionary(Of TId, Integer)
	Private ReadOnly disabledEvents As New List(Of TId)

	''' <summary>
	''' True while at least one raising of the event has not finished.
	''' </summary>
	Public Function InProgress(ByVal id As TId) As Boolean
		Dim count As Integer = 0
		Return Me.inProgressCounts.TryGetValue(id, count) AndAlso count > 0
	End Function

	''' <summary>
	''' An event can be fired while it is enabled.
	''' </summary>
	Public Function CanFireEvent(ByVal id As TId) As Boolean
		Return Me.IsEnabled(id)
	End Function

	Public Function IsEnabled(ByVal id As TId) As Boolean
		Return Not Me.disabledEvents.Contains(id)
	End Function

	Public Sub SetEnabled(ByVal id As TId, ByVal enabled As Boolean)
		If enabled Then
			Me.disabledEvents.Remove(id)
		ElseIf Not Me.disabledEvents.Contains(id) Then
			Me.disabledEvents.Add(id)
		End If
	End Sub

	Friend Sub IncrementInProgress(ByVal id As TId)
		Dim count As Integer = 0
		Me.inProgressCounts.TryGetValue(id, count)
		Me.inProgressCounts(id) = count + 1
	End Sub

	Friend Sub DecrementInProgress(ByVal id As TId)
		Dim count As Integer = 0
		If Me.inProgressCounts.TryGetValue(id, count) AndAlso count > 0 Then
			Me.inProgressCounts(id) = count - 1
		End If
	End Sub

End Class
