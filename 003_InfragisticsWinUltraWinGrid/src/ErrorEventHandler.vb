''' <summary>
''' Handles events that carry a <see cref="ErrorEventArgs"/>.
''' </summary>
Public Delegate Sub ErrorEventHandler(ByVal sender As Object, ByVal e As ErrorEventArgs)
