''' <summary>
''' Handles events that carry a <see cref="InitializeLayoutEventArgs"/>.
''' </summary>
Public Delegate Sub InitializeLayoutEventHandler(ByVal sender As Object, ByVal e As InitializeLayoutEventArgs)
