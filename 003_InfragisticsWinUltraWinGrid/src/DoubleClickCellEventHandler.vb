''' <summary>
''' Handles events that carry a <see cref="DoubleClickCellEventArgs"/>.
''' </summary>
Public Delegate Sub DoubleClickCellEventHandler(ByVal sender As Object, ByVal e As DoubleClickCellEventArgs)
