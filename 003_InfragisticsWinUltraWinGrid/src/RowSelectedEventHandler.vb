''' <summary>
''' Handles events that carry a <see cref="RowSelectedEventArgs"/>.
''' </summary>
Public Delegate Sub RowSelectedEventHandler(ByVal sender As Object, ByVal e As RowSelectedEventArgs)
