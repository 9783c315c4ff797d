''' <summary>
''' Handles events that carry a <see cref="AfterColPosChangedEventArgs"/>.
''' </summary>
Public Delegate Sub AfterColPosChangedEventHandler(ByVal sender As Object, ByVal e As AfterColPosChangedEventArgs)
