''' <summary>
''' Tracks the grid's events: which are enabled, and how many times each is in progress
''' (so that a handler that causes the same event again can be detected).
''' </summary>
Public Class GridEventManager
	Inherits EventManagerBase(Of GridEventIds)

	Private ReadOnly owner As UltraGrid

	Friend Sub New(ByVal owner As UltraGrid)
		Me.owner = owner
	End Sub

End Class
