''' <summary>
''' Handles events that carry a <see cref="BeforeRowsDeletedEventArgs"/>.
''' </summary>
Public Delegate Sub BeforeRowsDeletedEventHandler(ByVal sender As Object, ByVal e As BeforeRowsDeletedEventArgs)
