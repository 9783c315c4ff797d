''' <summary>
''' Handles events that carry a <see cref="DropDownEventArgs"/>.
''' </summary>
Public Delegate Sub DropDownEventHandler(ByVal sender As Object, ByVal e As DropDownEventArgs)
