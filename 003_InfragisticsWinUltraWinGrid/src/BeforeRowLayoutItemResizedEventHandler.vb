''' <summary>
''' Handles events that carry a <see cref="BeforeRowLayoutItemResizedEventArgs"/>.
''' </summary>
Public Delegate Sub BeforeRowLayoutItemResizedEventHandler(ByVal sender As Object, ByVal e As BeforeRowLayoutItemResizedEventArgs)
