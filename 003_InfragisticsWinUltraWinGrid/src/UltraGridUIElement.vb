''' <summary>
''' The element of the whole grid control (or of a print layout).
''' </summary>
Public Class UltraGridUIElement
	Inherits ControlUIElementBase

	Private ReadOnly layoutValue As UltraGridLayout
	Private ReadOnly isDisplayLayoutValue As Boolean
	Private dataAreaElementValue As DataAreaUIElement = Nothing

	Friend Sub New(ByVal grid As UltraGridBase, ByVal layout As UltraGridLayout, ByVal isDisplayLayout As Boolean)
		MyBase.New(grid)
		Me.layoutValue = layout
		Me.isDisplayLayoutValue = isDisplayLayout
		Me.PrimaryContext = layout
	End Sub

	Public ReadOnly Property Layout() As UltraGridLayout
		Get
			Return Me.layoutValue
		End Get
	End Property

	' The data area element, created on first use and kept as a child.
	Friend ReadOnly Property DataAreaElement() As DataAreaUIElement
		Get
			If Me.dataAreaElementValue Is Nothing Then
				Me.dataAreaElementValue = New DataAreaUIElement(Me)
				Me.ChildElements.Add(Me.dataAreaElementValue)
			End If
			Return Me.dataAreaElementValue
		End Get
	End Property

	' Sets the element's rect to the client area of the control it draws on.
	Friend Sub InternalInitializeRect(ByVal invalidate As Boolean)
		Dim control As Control = Me.Control
		If control Is Nothing Then
			Return
		End If
		Dim clientRect As Rectangle = control.ClientRectangle
		If Me.Rect <> clientRect Then
			Me.Rect = clientRect
			If Not Me.dataAreaElementValue Is Nothing Then
				Me.dataAreaElementValue.Rect = clientRect
			End If
			If invalidate Then
				control.Invalidate()
			End If
		End If
	End Sub

	''' <summary>
	''' The grid's key to action mappings: the grid element performs a key's actions.
	''' </summary>
	Protected Overrides ReadOnly Property KeyActionMappings() As KeyActionMappingsBase
		Get
			Return Me.layoutValue.Grid.GetKeyActionMappings()
		End Get
	End Property

	Protected Overrides ReadOnly Property CurrentState() As Long
		Get
			Return Me.layoutValue.Grid.GetCurrentState()
		End Get
	End Property

	Protected Overrides Function PerformKeyAction(ByVal actionCode As [Enum], ByVal shiftKeyDown As Boolean, ByVal ctlKeyDown As Boolean) As Boolean
		Return Me.layoutValue.Grid.PerformKeyAction(actionCode, shiftKeyDown, ctlKeyDown)
	End Function

End Class
