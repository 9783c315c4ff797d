''' <summary>
''' Handles events that carry a <see cref="CancelableDropDownEventArgs"/>.
''' </summary>
Public Delegate Sub CancelableDropDownEventHandler(ByVal sender As Object, ByVal e As CancelableDropDownEventArgs)
