''' <summary>
''' Handles events that carry a <see cref="InitializeRowsCollectionEventArgs"/>.
''' </summary>
Public Delegate Sub InitializeRowsCollectionEventHandler(ByVal sender As Object, ByVal e As InitializeRowsCollectionEventArgs)
