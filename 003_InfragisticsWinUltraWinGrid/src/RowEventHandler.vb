''' <summary>
''' Handles events that carry a <see cref="RowEventArgs"/>.
''' </summary>
Public Delegate Sub RowEventHandler(ByVal sender As Object, ByVal e As RowEventArgs)
