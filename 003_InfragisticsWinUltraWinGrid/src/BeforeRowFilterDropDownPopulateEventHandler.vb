''' <summary>
''' Handles events that carry a <see cref="BeforeRowFilterDropDownPopulateEventArgs"/>.
''' </summary>
Public Delegate Sub BeforeRowFilterDropDownPopulateEventHandler(ByVal sender As Object, ByVal e As BeforeRowFilterDropDownPopulateEventArgs)
