''' <summary>
''' Handles events that carry a <see cref="BeforeRowRegionScrollEventArgs"/>.
''' </summary>
Public Delegate Sub BeforeRowRegionScrollEventHandler(ByVal sender As Object, ByVal e As BeforeRowRegionScrollEventArgs)
