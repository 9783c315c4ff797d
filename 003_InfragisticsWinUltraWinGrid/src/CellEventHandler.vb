''' <summary>
''' Handles events that carry a <see cref="CellEventArgs"/>.
''' </summary>
Public Delegate Sub CellEventHandler(ByVal sender As Object, ByVal e As CellEventArgs)
