''' <summary>
''' Handles events that carry a <see cref="BeforeSelectChangeEventArgs"/>.
''' </summary>
Public Delegate Sub BeforeSelectChangeEventHandler(ByVal sender As Object, ByVal e As BeforeSelectChangeEventArgs)
