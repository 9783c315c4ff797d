''' <summary>
''' Handles events that carry a <see cref="CancelableCellEventArgs"/>.
''' </summary>
Public Delegate Sub CancelableCellEventHandler(ByVal sender As Object, ByVal e As CancelableCellEventArgs)
