''' <summary>
''' Handles events that carry a <see cref="AfterGroupPosChangedEventArgs"/>.
''' </summary>
Public Delegate Sub AfterGroupPosChangedEventHandler(ByVal sender As Object, ByVal e As AfterGroupPosChangedEventArgs)
