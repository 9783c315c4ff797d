''' <summary>
''' Handles events that carry a <see cref="BandEventArgs"/>.
''' </summary>
Public Delegate Sub BandEventHandler(ByVal sender As Object, ByVal e As BandEventArgs)
