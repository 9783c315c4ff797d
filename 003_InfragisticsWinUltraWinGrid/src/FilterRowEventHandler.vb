''' <summary>
''' Handles events that carry a <see cref="FilterRowEventArgs"/>.
''' </summary>
Public Delegate Sub FilterRowEventHandler(ByVal sender As Object, ByVal e As FilterRowEventArgs)
