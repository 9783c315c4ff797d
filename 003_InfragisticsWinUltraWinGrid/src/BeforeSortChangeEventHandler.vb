''' <summary>
''' Handles events that carry a <see cref="BeforeSortChangeEventArgs"/>.
''' </summary>
Public Delegate Sub BeforeSortChangeEventHandler(ByVal sender As Object, ByVal e As BeforeSortChangeEventArgs)
