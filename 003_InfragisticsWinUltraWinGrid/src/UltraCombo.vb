''' <summary>
''' A combo box whose list is a grid: it shows the DisplayMember text of the row whose ValueMember
''' value is its Value, and drops the rows down to choose from.
''' </summary>
<LicenseProvider(GetType(UltraLicenseProvider))> _
Public Class UltraCombo
	Inherits UltraDropDownBase

	Private inInitializeLayoutValue As Boolean = False
	Private readOnlyValue As Boolean = False
	Friend dontGiveFocusToTextBox As Boolean = False

	''' <summary>
	''' Creates an instance.
	''' </summary>
	Public Sub New()
		' The licence is validated like the drop-down's (the provider refuses); a missing licence file is swallowed.
		Try
			System.ComponentModel.LicenseManager.Validate(GetType(UltraCombo), Me)
		Catch ex As System.IO.FileNotFoundException
		End Try
	End Sub

#Region "Events"

	Public Event InitializeLayout As InitializeLayoutEventHandler
	Public Event InitializeRow As InitializeRowEventHandler
	Public Event ValueChanged As EventHandler
	Public Event BeforeDropDown As CancelEventHandler
	Public Event AfterDropDown As EventHandler
	Public Event AfterCloseUp As EventHandler
	Public Event RowSelected As RowSelectedEventHandler

	Protected Overrides Function FireBeforeDropDown() As Boolean
		Dim e As New CancelEventArgs()
		RaiseEvent BeforeDropDown(Me, e)
		' True cancels the drop-down, as the drop-down base reads it.
		Return e.Cancel
	End Function

	Protected Overrides Sub FireAfterDropDown()
		RaiseEvent AfterDropDown(Me, EventArgs.Empty)
	End Sub

	Protected Overrides Sub FireAfterCloseUp()
		RaiseEvent AfterCloseUp(Me, EventArgs.Empty)
	End Sub

	Protected Overrides Sub FireRowSelected(ByVal e As RowSelectedEventArgs)
		MyBase.FireRowSelected(e)
		RaiseEvent RowSelected(Me, e)
	End Sub

#End Region

#Region "UltraGridBase overrides"

	Friend Overrides Function FireCommonEvent(ByVal id As CommonEventIds, ByVal e As EventArgs, ByVal checkInProgress As Boolean) As Boolean
		' The combo raises none of the common grid events.
		Return False
	End Function

	Protected Friend Overrides Function GetCurrentState() As Long
		Return 0
	End Function

	Protected Friend Overrides Function GetKeyActionMappings() As KeyActionMappingsBase
		Return Nothing
	End Function

	Protected Friend Overrides Function OnActiveRowChange(ByVal newActiveRow As UltraGridRow, ByVal scrollIntoView As Boolean) As Boolean
		Me.currentActiveRow = newActiveRow
		Return True
	End Function

	Protected Friend Overrides Function OnActiveRowCleared(ByVal update As Boolean) As Boolean
		Me.currentActiveRow = Nothing
		Return True
	End Function

	Protected Friend Overrides Function PerformKeyAction(ByVal actionCode As [Enum], ByVal shiftKeyDown As Boolean, ByVal ctlKeyDown As Boolean) As Boolean
		Return False
	End Function

	Protected Friend Overrides Sub FireInitializeRow(ByVal e As InitializeRowEventArgs)
		RaiseEvent InitializeRow(Me, e)
	End Sub

	Protected Friend Overrides Sub FireInitializeLayout(ByVal e As InitializeLayoutEventArgs)
		MyBase.FireInitializeLayout(e)
		Me.inInitializeLayoutValue = True
		Try
			RaiseEvent InitializeLayout(Me, e)
		Finally
			Me.inInitializeLayoutValue = False
		End Try
	End Sub

	Protected Friend Overrides ReadOnly Property InInitializeLayout() As Boolean
		Get
			Return Me.inInitializeLayoutValue
		End Get
	End Property

	Protected Friend Overrides Function IsEventInProgress(ByVal eventId As [Enum]) As Boolean
		Return DropDownEventIds.InitializeLayout.Equals(eventId) AndAlso Me.inInitializeLayoutValue
	End Function

	Protected Overrides ReadOnly Property ControlUIElement() As ControlUIElementBase
		Get
			If Not Me.DisplayLayout Is Nothing Then
				Return Me.DisplayLayout.UIElement
			End If
			Return Nothing
		End Get
	End Property

#End Region

#Region "Value"

	''' <summary>
	''' Whether the text can be typed into.
	''' </summary>
	Public Property [ReadOnly]() As Boolean
		Get
			Return Me.readOnlyValue
		End Get
		Set(ByVal value As Boolean)
			Me.readOnlyValue = value
		End Set
	End Property

	''' <summary>
	''' The ValueMember value of the selected row; setting it selects the row with that value and
	''' shows its DisplayMember text (an unknown value clears the selection).
	''' </summary>
	Public Property Value() As Object
		Get
			Dim row As UltraGridRow = Me.SelectedRow
			If row Is Nothing OrElse Not Me.DisplayLayout.Bands(0).Columns.Exists(Me.ValueMemberResolved) Then
				Return Nothing
			End If
			Return row.GetCellValue(Me.DisplayLayout.Bands(0).Columns(Me.ValueMemberResolved))
		End Get
		Set(ByVal value As Object)
			Dim index As Integer = -1
			Dim text As String = CType(Me, IValueList).GetText(value, index)
			Me.SelectedRow = If(index >= 0, Me.Rows(index), Nothing)
			Me.Text = If(text, String.Empty)
			RaiseEvent ValueChanged(Me, EventArgs.Empty)
		End Set
	End Property

	''' <summary>
	''' The layout is bound: the selected value's text is shown again.
	''' </summary>
	Friend Sub InternalDataSourceInitialized()
		If Not Me.SelectedRow Is Nothing Then
			Me.Value = Me.Value
		End If
	End Sub

#End Region

#Region "Drawing"

	''' <summary>
	''' Draws the combo as a plain box showing its text (the display text of the selected value)
	''' and its drop-down button.
	''' </summary>
	Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
		' As in the drop-down: from the first paint on, a new text invalidates the control.
		If Me.FirstDraw Then
			Me.ResetFirstDrawFlag()
			Me.DisplayLayout.GetColScrollRegions(True).DirtyMetrics()
		End If
		MyBase.OnPaint(e)
		Dim box As Rectangle = Me.ClientRectangle
		e.Graphics.FillRectangle(SystemBrushes.Window, box)
		e.Graphics.DrawRectangle(SystemPens.ControlDark, box.X, box.Y, box.Width - 1, box.Height - 1)
		box.Inflate(-1 - Me.Padding.Width, -1 - Me.Padding.Height)
		box.Width = Math.Max(0, Me.ButtonRect.Left - box.Left)
		TextRenderer.DrawText(e.Graphics, Me.Text, Me.Font, box, SystemColors.WindowText, TextFormatFlags.VerticalCenter Or TextFormatFlags.EndEllipsis)
		' The drop-down button: a raised box with an arrow pointing down.
		Dim button As Rectangle = Me.ButtonRect
		ControlPaint.DrawButton(e.Graphics, button, ButtonState.Normal)
		Dim cx As Integer = button.Left + button.Width \ 2
		Dim cy As Integer = button.Top + button.Height \ 2
		e.Graphics.FillPolygon(SystemBrushes.ControlText, New Point() {New Point(cx - 4, cy - 2), New Point(cx + 4, cy - 2), New Point(cx, cy + 2)})
	End Sub

#End Region

	Private paddingValue As Size = New Size(1, 1)

	''' <summary>
	''' The space between the combo's border and its text.
	''' </summary>
	Public Shadows Property Padding() As Size
		Get
			Return Me.paddingValue
		End Get
		Set(ByVal value As Size)
			Me.paddingValue = value
		End Set
	End Property

	Friend ReadOnly Property Appearance() As AppearanceBase

	Friend ReadOnly Property AutoEdit() As Boolean

	Friend ReadOnly Property BaseText() As String

	Friend ReadOnly Property BorderStyleResolved() As UIElementBorderStyle

	Friend ReadOnly Property ButtonAppearance() As AppearanceBase

	Friend ReadOnly Property CharacterCasing() As Global.System.Windows.Forms.CharacterCasing

	Friend ReadOnly Property CurrentState() As Long

	Friend ReadOnly Property DisplayStyle() As EmbeddableElementDisplayStyle

	Friend Property DropDownStyle() As Object

	Private editorOwnerValue As UltraGridComboEditorOwner = Nothing

	''' <summary>
	''' What the combo's editor edits: the combo's own value, with the combo as its list.
	''' </summary>
	Friend ReadOnly Property EditorOwner() As Global.Infragistics.Win.EmbeddableEditorOwnerBase
		Get
			If Me.editorOwnerValue Is Nothing Then
				Me.editorOwnerValue = New UltraGridComboEditorOwner(Me)
			End If
			Return Me.editorOwnerValue
		End Get
	End Property

	Friend ReadOnly Property HasAppearance() As Boolean

	Friend ReadOnly Property HasButtonAppearance() As Boolean

	Private editorValue As EditorWithCombo = Nothing

	''' <summary>
	''' The combo's editor: it edits the text over the combo and drops the combo's rows down.
	''' </summary>
	Friend ReadOnly Property InternalEditor() As Global.Infragistics.Win.EmbeddableEditorBase
		Get
			If Me.editorValue Is Nothing Then
				Me.editorValue = New EditorWithCombo(Me.EditorOwner)
				AddHandler Me.editorValue.AfterCloseUp, AddressOf Me.OnEditorAfterCloseUp
			End If
			Return Me.editorValue
		End Get
	End Property

	''' <summary>
	''' The drop-down button at the right of the combo.
	''' </summary>
	Private ReadOnly Property ButtonRect() As Rectangle
		Get
			Dim side As Integer = Math.Max(0, Me.ClientSize.Height - 2)
			Return New Rectangle(Me.ClientSize.Width - side - 1, 1, side, side)
		End Get
	End Property

	''' <summary>
	''' A click on the button drops the rows down, or closes them up.
	''' </summary>
	Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)
		MyBase.OnMouseDown(e)
		If e.Button = MouseButtons.Left AndAlso Me.ButtonRect.Contains(e.Location) Then
			Me.ToggleDropDown()
		End If
	End Sub

	''' <summary>
	''' Drops the rows down under the combo (its editor edits the text meanwhile), or closes
	''' them up when they are down.
	''' </summary>
	Friend Sub ToggleDropDown()
		Dim editor As EmbeddableEditorBase = Me.InternalEditor
		If editor.IsDroppedDown Then
			editor.CloseUp()
			Return
		End If
		If Not editor.IsInEditMode Then
			Dim element As New EmbeddableUIElementBase(Me.DisplayLayout.UIElement, Me.EditorOwner, editor, Me)
			element.Rect = New Rectangle(1, 1, Math.Max(0, Me.ButtonRect.Left - 1), Math.Max(0, Me.ClientSize.Height - 2))
			editor.EnterEditMode(element)
		End If
		editor.DropDown()
	End Sub

	''' <summary>
	''' The list closed up: the value chosen in it becomes the combo's Value (and its text
	''' the combo's Text), and the editing ends with the focus back on the combo.
	''' </summary>
	Private Sub OnEditorAfterCloseUp(ByVal sender As Object, ByVal e As EventArgs)
		Dim editor As EmbeddableEditorBase = Me.InternalEditor
		If Not editor.IsInEditMode Then
			Return
		End If
		Dim chosen As Object = editor.Value
		Me.Focus()
		editor.ExitEditMode(True, False)
		Me.Value = chosen
		Me.Invalidate()
	End Sub

	Friend Function InternalIsInputKey(ByVal keyData As Global.System.Windows.Forms.Keys) As String
		Return Nothing
	End Function

	Friend ReadOnly Property KeyActionMappings() As KeyActionMappingsBase

	Friend ReadOnly Property MaxLength() As Integer

	Friend Sub ResolveAppearance(ByVal appearance As Global.Infragistics.Win.AppearanceData, ByVal requestedProps As Global.Infragistics.Win.AppearancePropFlags)
	End Sub

	Friend ReadOnly Property UIElement() As UIElement

End Class
