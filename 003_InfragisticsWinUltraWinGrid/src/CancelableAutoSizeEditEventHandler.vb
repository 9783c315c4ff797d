''' <summary>
''' Handles events that carry a <see cref="CancelableAutoSizeEditEventArgs"/>.
''' </summary>
Public Delegate Sub CancelableAutoSizeEditEventHandler(ByVal sender As Object, ByVal e As CancelableAutoSizeEditEventArgs)
