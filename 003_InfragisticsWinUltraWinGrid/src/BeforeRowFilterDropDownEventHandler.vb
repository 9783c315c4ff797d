''' <summary>
''' Handles events that carry a <see cref="BeforeRowFilterDropDownEventArgs"/>.
''' </summary>
Public Delegate Sub BeforeRowFilterDropDownEventHandler(ByVal sender As Object, ByVal e As BeforeRowFilterDropDownEventArgs)
