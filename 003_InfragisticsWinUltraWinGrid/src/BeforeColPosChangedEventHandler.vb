''' <summary>
''' Handles events that carry a <see cref="BeforeColPosChangedEventArgs"/>.
''' </summary>
Public Delegate Sub BeforeColPosChangedEventHandler(ByVal sender As Object, ByVal e As BeforeColPosChangedEventArgs)
