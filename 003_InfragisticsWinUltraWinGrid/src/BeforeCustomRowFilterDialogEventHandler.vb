''' <summary>
''' Handles events that carry a <see cref="BeforeCustomRowFilterDialogEventArgs"/>.
''' </summary>
Public Delegate Sub BeforeCustomRowFilterDialogEventHandler(ByVal sender As Object, ByVal e As BeforeCustomRowFilterDialogEventArgs)
