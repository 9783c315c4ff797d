''' <summary>
''' Handles events that carry a <see cref="FilterCellValueChangedEventArgs"/>.
''' </summary>
Public Delegate Sub FilterCellValueChangedEventHandler(ByVal sender As Object, ByVal e As FilterCellValueChangedEventArgs)
