''' <summary>
''' Handles events that carry a <see cref="CancelableRowEventArgs"/>.
''' </summary>
Public Delegate Sub CancelableRowEventHandler(ByVal sender As Object, ByVal e As CancelableRowEventArgs)
