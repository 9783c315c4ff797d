''' <summary>
''' Handles events that carry a <see cref="BeforeColRegionScrollEventArgs"/>.
''' </summary>
Public Delegate Sub BeforeColRegionScrollEventHandler(ByVal sender As Object, ByVal e As BeforeColRegionScrollEventArgs)
