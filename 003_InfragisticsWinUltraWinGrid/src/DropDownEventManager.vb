''' <summary>
''' Tracks the drop-down's events: which are enabled, and how many times each is in progress
''' (so that a handler that causes the same event again can be detected).
''' </summary>
Public Class DropDownEventManager
	Inherits EventManagerBase(Of DropDownEventIds)

	Private ReadOnly owner As UltraDropDown

	Friend Sub New(ByVal owner As UltraDropDown)
		Me.owner = owner
	End Sub

End Class
