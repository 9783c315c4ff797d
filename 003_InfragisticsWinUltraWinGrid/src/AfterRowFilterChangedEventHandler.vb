''' <summary>
''' Handles events that carry a <see cref="AfterRowFilterChangedEventArgs"/>.
''' </summary>
Public Delegate Sub AfterRowFilterChangedEventHandler(ByVal sender As Object, ByVal e As AfterRowFilterChangedEventArgs)
