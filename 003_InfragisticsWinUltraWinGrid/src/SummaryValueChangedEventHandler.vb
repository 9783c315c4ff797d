''' <summary>
''' Handles events that carry a <see cref="SummaryValueChangedEventArgs"/>.
''' </summary>
Public Delegate Sub SummaryValueChangedEventHandler(ByVal sender As Object, ByVal e As SummaryValueChangedEventArgs)
