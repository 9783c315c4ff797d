''' <summary>
''' Handles events that carry a <see cref="AfterSelectChangeEventArgs"/>.
''' </summary>
Public Delegate Sub AfterSelectChangeEventHandler(ByVal sender As Object, ByVal e As AfterSelectChangeEventArgs)
