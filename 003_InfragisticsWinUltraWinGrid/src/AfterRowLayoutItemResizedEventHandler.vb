''' <summary>
''' Handles events that carry a <see cref="AfterRowLayoutItemResizedEventArgs"/>.
''' </summary>
Public Delegate Sub AfterRowLayoutItemResizedEventHandler(ByVal sender As Object, ByVal e As AfterRowLayoutItemResizedEventArgs)
