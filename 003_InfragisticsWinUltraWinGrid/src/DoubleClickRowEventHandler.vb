''' <summary>
''' Handles events that carry a <see cref="DoubleClickRowEventArgs"/>.
''' </summary>
Public Delegate Sub DoubleClickRowEventHandler(ByVal sender As Object, ByVal e As DoubleClickRowEventArgs)
