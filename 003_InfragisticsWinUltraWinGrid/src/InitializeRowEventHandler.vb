''' <summary>
''' Handles events that carry a <see cref="InitializeRowEventArgs"/>.
''' </summary>
Public Delegate Sub InitializeRowEventHandler(ByVal sender As Object, ByVal e As InitializeRowEventArgs)
