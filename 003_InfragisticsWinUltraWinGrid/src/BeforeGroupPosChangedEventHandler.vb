''' <summary>
''' Handles events that carry a <see cref="BeforeGroupPosChangedEventArgs"/>.
''' </summary>
Public Delegate Sub BeforeGroupPosChangedEventHandler(ByVal sender As Object, ByVal e As BeforeGroupPosChangedEventArgs)
