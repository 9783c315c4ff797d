''' <summary>
''' Handles events that carry a <see cref="BeforeRowFilterChangedEventArgs"/>.
''' </summary>
Public Delegate Sub BeforeRowFilterChangedEventHandler(ByVal sender As Object, ByVal e As BeforeRowFilterChangedEventArgs)
