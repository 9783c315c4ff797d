''' <summary>
''' Handles events that carry a <see cref="RowScrollRegionEventArgs"/>.
''' </summary>
Public Delegate Sub RowScrollRegionEventHandler(ByVal sender As Object, ByVal e As RowScrollRegionEventArgs)
