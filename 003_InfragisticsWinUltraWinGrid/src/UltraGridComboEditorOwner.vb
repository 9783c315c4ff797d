#Region "Using directives"

Imports Infragistics.Win
Imports System.Windows.Forms
Imports System.Drawing
Imports System.Security
Imports System.Security.Permissions
Imports Infragistics.Shared

#End Region ' Using directives

''' <summary>
''' An embeddable editor object that acts as an <see cref="IEditorOwner"/> for the UltraCombo control
''' </summary>
Public Class UltraGridComboEditorOwner
	Inherits EmbeddableEditorOwnerBase

#Region "Member Variables"

	''' <summary>
	''' The single combo this owner serves. Every member reads its state from here, and
	''' ownerContext is ignored everywhere except GetValue and the base fallbacks.
	''' </summary>
	Private comboControl As UltraCombo

	''' <summary>
	''' One slot shared by every owner context, so a second SetEditorContext call replaces what
	''' the first one stored.
	''' </summary>
	Private editorContext As Object = Nothing

#End Region ' Member Variables

#Region "Constructor"

	''' <param name="control">The UltraCombo control to wrap</param>
	Public Sub New(control As UltraCombo)
		Me.comboControl = control
	End Sub

#End Region ' Constructor

#Region "IEditorOwner Interface"

#Region "NonPublic"

	''' <summary>
	''' Returns the parent control
	''' </summary>
	''' <param name="ownerContext">The owner context object passed into the property grid</param>
	''' <returns>The parent control</returns>
	Public Overrides Function GetControl(ownerContext As Object) As Control
		Return Me.comboControl
	End Function

	''' <summary>
	''' Returns the type of the object that the editor will be editing
	''' </summary>
	''' <param name="ownerContext">The owner context object passed into the property grid</param>
	''' <returns>The embeddable ui element to be edited</returns>
	Public Overrides Function GetDataType(ownerContext As Object) As System.Type
		' We could return the type of the row object here, if it existed.
		'
		Return GetType(Object)
	End Function

	''' <summary>
	''' Gets the padding around the editor
	''' </summary>
	''' <param name="ownerContext">The owner context object passed into the property grid.</param>
	''' <param name="size">An out paremeter which is set to the padding size</param>
	''' <returns>Returns true if the size was successfully retrieved</returns>
	Public Overrides Function GetPadding(ownerContext As Object, ByRef size As Size) As Boolean
		size = Me.comboControl.Padding
		Return True
	End Function

	''' <summary>
	''' Gets the current value to be edited
	''' </summary>
	''' <param name="ownerContext">The owner context object passed into the property grid</param>
	''' <returns>The value to be edited</returns>
	Public Overrides Function GetValue(ownerContext As Object) As Object
		' When the combo is the context, has no Value and allows free text, the typed text is
		' returned instead of Nothing. That way text not matching a list item still reaches
		' the editor. In DropDownList style Value is returned even when it is Nothing.
		If ownerContext Is Me.comboControl AndAlso
			Me.comboControl.Value Is Nothing AndAlso
			Not Me.MustSelectFromList(ownerContext) Then
			Return Me.comboControl.BaseText
		End If

		Return Me.comboControl.Value
	End Function

	''' <summary>
	''' Returns if the control can be interacted with (enabled). If not the editor will be painted in a disabled manner.
	''' </summary>
	''' <param name="ownerContext">The owner context object passed into the property grid</param>
	''' <returns>Returns true if the control can be interacted with</returns>
	Public Overrides Function IsEnabled(ownerContext As Object) As Boolean
		Return Me.comboControl.Enabled
	End Function

	''' <summary>
	''' Returns the border style.
	''' </summary>
	''' <param name="ownerContext">The owner context object passed into the property grid</param>
	''' <param name="borderStyle">An out parameter which is set to the border style</param>
	''' <returns>Returns true if the borderstyle was supplied</returns>
	Public Overrides Function GetBorderStyle(ownerContext As Object, ByRef borderStyle As UIElementBorderStyle) As Boolean
		borderStyle = Me.comboControl.BorderStyleResolved
		Return True
	End Function

	''' <summary>
	''' How the containing element displays it's specific editor
	''' </summary>
	''' <param name="ownerContext">The owner context object passed into the property grid</param>
	''' <returns>How the containing element displays it's specific editor</returns>
	Public Overrides Function GetDisplayStyle(ownerContext As Object) As Infragistics.Win.EmbeddableElementDisplayStyle
		Return Me.comboControl.DisplayStyle
	End Function

	''' <summary>
	''' Property which indicates that the user cannot edit the text of the control, only select from the dropdown list.
	''' </summary>
	''' <param name="ownerContext">The owner context object passed into the property grid</param>
	''' <returns>True if the user cannot change the text</returns>
	Public Overrides Function IsReadOnly(ownerContext As Object) As Boolean
		Return Me.comboControl.ReadOnly
	End Function

	''' <summary>
	''' Returns the image list.
	''' </summary>
	''' <param name="ownerContext">The owner context object passed into the property grid</param>
	Public Overrides Function GetImageList(ownerContext As Object) As System.Windows.Forms.ImageList
		Return Me.comboControl.ImageList
	End Function

	''' <summary>
	''' Returns the contextMenu
	''' </summary>
	''' <param name="ownerContext">The owner context object passed into the property grid</param>
	''' <returns>The contextMenu</returns>
	Public Overrides Function GetContextMenu(ownerContext As Object) As ContextMenu
		Return Me.comboControl.ContextMenu
	End Function

	''' <summary>
	''' Returns if a focus rect type should be drawn
	''' </summary>
	''' <param name="ownerContext">The owner context object passed into the property grid</param>
	Public Overrides Function ShouldDrawFocus(ownerContext As Object) As Boolean
		' Same condition as the SelectedText highlight in ResolveAppearance, so the focus rect
		' and the highlight colours appear and disappear together.
		Return Me.comboControl.DropDownStyle = UltraComboStyle.DropDownList AndAlso
			Not Me.comboControl.IsDroppedDown AndAlso
			Me.comboControl.Focused
	End Function

	''' <summary>
	''' Returns if the control must be selected from the list (drop-down style).
	''' </summary>
	''' <param name="ownerContext">The owner context object passed into the property grid</param>
	''' <returns>Returns true if the control must be selected from the list</returns>
	Public Overrides Function MustSelectFromList(ownerContext As Object) As Boolean
		Return Me.comboControl.DropDownStyle = UltraComboStyle.DropDownList
	End Function

	''' <summary>
	''' Returns if the editor should be drawn in an active state.
	''' </summary>
	''' <param name="ownerContext">The owner context object passed into the property grid</param>
	Public Overrides Function DrawAsActive(ownerContext As Object) As DefaultableBoolean
		' Design mode always draws active. Non-Standard display styles draw inactive when the
		' combo's form is not the active one. Default leaves the choice to the editor.
		If Me.DesignMode Then
			Return DefaultableBoolean.True
		ElseIf Me.comboControl.DisplayStyle <> EmbeddableElementDisplayStyle.Standard AndAlso
				Not Utilities.IsControlOnActiveForm(Me.comboControl) Then
			Return DefaultableBoolean.False
		Else
			Return DefaultableBoolean.Default
		End If
	End Function

	''' <summary>
	''' Returns a flag indicating DesignMode
	''' </summary>
	Public Overrides ReadOnly Property DesignMode As Boolean
		Get
			Return Me.comboControl.DesignMode
		End Get
	End Property

	''' <summary>
	''' ownerContext is ignored; the value comes from the single shared slot.
	''' </summary>
	Public Overrides Function GetEditorContext(ownerContext As Object) As Object
		Return Me.editorContext
	End Function

	Public Overrides Sub SetEditorContext(ownerContext As Object, editorContext As Object)
		Me.editorContext = editorContext
	End Sub

	''' <summary>
	''' Returns the ValueList, which contains the choices.
	''' </summary>
	''' <param name="ownerContext">The owner context object passed into the property grid</param>
	''' <returns>The ValueList</returns>
	Public Overrides Function GetValueList(ownerContext As Object) As IValueList
		' The combo itself is the value list, so the editor's choices are the combo's own
		' rows.
		Return Me.comboControl
	End Function

	''' <summary>
	''' Returns if the control should start in 'AutoEdit' mode, which means that the user does not have
	''' to click or F2 to edit the control.
	''' </summary>
	''' <param name="ownerContext">The owner context object passed into the property grid</param>
	''' <returns>Returns true if the control should start in 'AutoEdit' mode</returns>
	Public Overrides Function GetAutoEdit(ownerContext As Object) As Boolean
		Return Me.comboControl.AutoEdit
	End Function

	''' <summary>
	''' Returns if the keystroke is mapped by the editor.
	''' </summary>
	''' <param name="keyData">The keystroke which may be mapped</param>
	''' <param name="element">The embeddable element associated with the editor</param>
	''' <returns>Whether the keystroke is mapped</returns>
	Public Overrides Function IsKeyMapped(keyData As System.Windows.Forms.Keys, element As EmbeddableUIElementBase) As Boolean
		' Key mapping defers to the combo's input-key rules; the element argument is not
		' consulted.
		Return Me.comboControl.InternalIsInputKey(keyData)
	End Function

	''' <summary>
	''' Returns the default editor to use for this cell. The default editor depends on the DataType of the cell
	''' </summary>
	''' <param name="ownerContext">The owner context object passed into the property grid</param>
	''' <returns>The default editor to use for this cell</returns>
	Public Overrides Function GetEditor(ownerContext As Object) As EmbeddableEditorBase
		Return Me.comboControl.InternalEditor
	End Function

	''' <summary>
	''' Returns if the size of the images should be returned.
	''' </summary>
	''' <param name="ownerContext">The owner context object passed into the property grid</param>
	''' <param name="sizeOfImages">An out parameter which is set to the size of the images</param>
	''' <returns>Returns true if sizeOfImages contains a valid size</returns>
	Public Overrides Function GetSizeOfImages(ownerContext As Object, ByRef sizeOfImages As Size) As Boolean
		sizeOfImages = Me.comboControl.DisplayLayout.SizeOfImages

		' A 0 x 0 size means no image size was set, and False lets the caller fall back to its
		' own default. A size like 16 x 0 still returns True, because only both dimensions
		' being zero counts as unset.
		Return sizeOfImages.Width <> 0 OrElse sizeOfImages.Height <> 0
	End Function

	''' <summary>
	''' Returns an appearance for the specific area of the editor.
	''' </summary>
	''' <param name="ownerContext">The owner context object passed into the property grid</param>
	''' <param name="requestedProps">Flags detailing which appearance info is being requested.</param>
	''' <param name="appearance">The appearance to be resolved</param>
	''' <param name="hotTracking">Returns true if the area is is in hot tracking, otherwise false </param>
	''' <param name="area">The area the editor wants an appearance for</param>
	''' <param name="customArea">The custom area the editor, which has the underlying area 'Custom', wants an appearance for.</param>
	Public Overrides Function ResolveAppearance(ownerContext As Object, ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags, area As EmbeddableEditorArea, hotTracking As Boolean, customArea As String) As Boolean
		' Default and Text share the combo's base appearance, and both always report success.
		If area = EmbeddableEditorArea.Default OrElse
			area = EmbeddableEditorArea.Text Then
			Me.comboControl.ResolveAppearance(appearance, requestedProps)
			Return True
		ElseIf area = EmbeddableEditorArea.Button Then
			' True is returned even without a ButtonAppearance, so the base owner is never
			' consulted for the button area.
			If Me.comboControl.HasButtonAppearance Then
				Me.comboControl.ButtonAppearance.MergeData(appearance, requestedProps)
			End If

			Return True
		ElseIf area = EmbeddableEditorArea.Custom AndAlso
				customArea.Equals("SelectedText") Then
			' Records whether any SelectedText property came from the combo, which decides
			' between returning True and deferring to the base.
			Dim appAssigned As Boolean = False
			If Me.comboControl.HasAppearance Then
				Me.comboControl.Appearance.MergeData(appearance, requestedProps)
				appAssigned = True
			End If

			' Outside the focused, closed, DropDownList state the selected text gets no
			' highlight. False is returned here even if Appearance was merged, so the base
			' resolution is skipped too.
			If Not Me.comboControl.Focused OrElse
				Not Me.MustSelectFromList(ownerContext) OrElse
				Me.comboControl.IsDroppedDown Then
				Return False
			End If

			If Me.comboControl.Focused AndAlso
				Me.comboControl.DropDownStyle = UltraComboStyle.DropDownList AndAlso
				Not Me.comboControl.IsDroppedDown Then
				' Clearing each flag from requestedProps marks that colour as resolved, so
				' later merges in the chain do not overwrite the highlight.
				appearance.BackColor = SystemColors.Highlight

				requestedProps = requestedProps And Not AppearancePropFlags.BackColor

				appearance.ForeColor = SystemColors.HighlightText
				requestedProps = requestedProps And Not AppearancePropFlags.ForeColor

				appAssigned = True

			End If

			If appAssigned Then
				Return True
			End If

		End If

		' Other areas, and custom areas other than SelectedText, are resolved by the base
		' owner.
		Return MyBase.ResolveAppearance(ownerContext, appearance, requestedProps, area, hotTracking, customArea)

	End Function

	''' <summary>
	''' Returns the editor element
	''' </summary>
	''' <param name="ownerContext">The owner context object passed into the property grid</param>
	''' <returns>The Embeddable UIElement</returns>
	Public Overrides Function GetEditorElement(ownerContext As Object) As EmbeddableUIElementBase
		' The main element can be Nothing before the control has built its UI, and then there
		' is no editor element.
		Dim element As UIElement = CType(Me.comboControl, IUltraControlElement).MainUIElement
		If element Is Nothing Then
			Return Nothing
		End If

		' The first embeddable descendant is taken; the result is Nothing if there is none.
		Return TryCast(element.GetDescendant(GetType(EmbeddableUIElementBase)), EmbeddableUIElementBase)

	End Function

	''' <summary>
	''' Handles the MouseDown event for the editor.
	''' </summary>
	''' <param name="embeddableElem">The embeddable element of the editor.</param>
	''' <param name="e">The EmbeddableMouseDownEventArgs instance containing the event data</param>
	Public Overrides Sub OnEditorMouseDown(embeddableElem As EmbeddableUIElementBase, e As EmbeddableMouseDownEventArgs)
		Dim combo As UltraCombo = Me.comboControl
		Dim eatMessage As Boolean = True

		' Clicks on a disabled combo, or on elements outside this combo, keep eatMessage True
		' and are swallowed.
		If combo IsNot Nothing AndAlso
			combo.Enabled AndAlso
			embeddableElem IsNot Nothing AndAlso
			embeddableElem.HasAncestor(combo.UIElement) Then
			' Make sure the grid has focus after the click.
			'
			If Not combo.ContainsFocus Then
				Try
					Dim permission As UIPermission = Nothing

					' The UI permission is asserted only when HasSamePublicKey accepts the
					' combo's type. Otherwise Focus runs with only the caller's permissions.
					If Infragistics.Shared.DisposableObject.HasSamePublicKey(combo.GetType()) Then
						permission = New UIPermission(UIPermissionWindow.AllWindows)
						permission.Assert()
					End If

					' A failure while focusing is swallowed by the empty Catch. The click is
					' then eaten below because the combo has no focus.
					combo.Focus()

					If permission IsNot Nothing Then
						CodeAccessPermission.RevertAssert()
					End If
				Catch
				End Try
			End If

			' The click passes through only if the combo is enabled and actually holds focus
			' after the attempt.
			eatMessage = Not combo.Enabled OrElse Not combo.ContainsFocus
		End If

		e.EatMessage = eatMessage
	End Sub

	''' <summary>
	''' Returns true if the editor should enter edit mode when it receives the MouseUp event.
	''' </summary>
	''' <param name="ownerContext">The owner context object passed into the property grid</param>
	''' <returns>Returns true if the editor should enter edit mode</returns>
	Public Overrides Function EnterEditModeOnClick(ownerContext As Object) As Boolean
		' Matches the eat rule in OnEditorMouseDown: only a click that left the combo focused
		' starts editing.
		Return Me.comboControl.ContainsFocus
	End Function

	''' <summary>
	''' Called to inform the design owner of a client event for accessibility support
	''' </summary>
	''' <param name="ownerContext">The owner context object passed into the property grid</param>
	''' <param name="eventId">The accessible event that occurred.</param>
	Public Overrides Sub AccessibilityNotifyClients(ownerContext As Object, eventId As AccessibleEvents)
		' Selection and ValueChange are reported against child 1. Every other event uses child
		' 0, the accessible object itself.
		Dim childID As Integer = 0
		Select Case eventId
			Case AccessibleEvents.Selection
				childID = 1
			Case AccessibleEvents.ValueChange
				childID = 1
		End Select
		Me.comboControl.AccessibilityNotifyClientsInternal(eventId, childID)
	End Sub

#End Region ' NonPublic

#Region "Character casting + MaxLength"

	''' <summary>
	''' Returns the CharacterCasing to be used while editing.
	''' </summary>
	''' <param name="ownerContext">The owner context object passed into the property grid.</param>
	''' <returns>An enum which specifies the case in which the characters of the text should be displayed.</returns>
	Public Overrides Function GetCharacterCasing(ownerContext As Object) As System.Windows.Forms.CharacterCasing
		' Without a combo the base casing is used, so this member works even before a control
		' is attached.
		If Me.comboControl Is Nothing Then
			Return MyBase.GetCharacterCasing(ownerContext)
		End If

		Return Me.comboControl.CharacterCasing
	End Function

	''' <summary>
	''' Determines the maximum number of characters that can be entered during edit operations
	''' </summary>
	''' <param name="ownerContext">The owner context object passed into the property grid.</param>
	''' <param name="maxLength">An out parameter which is set to the value that represents 
	''' the maximum number of characters that can be entered during edit operations.</param>
	''' <returns>Returns true if a valid value for maxLength is specified</returns>
	Public Overrides Function GetMaxLength(ownerContext As Object, ByRef maxLength As Integer) As Boolean
		' The combo's MaxLength is passed through unchanged and always reported as valid.
		maxLength = Me.comboControl.MaxLength
		Return True
	End Function

#End Region ' Character casing + MaxLength

#End Region ' IEditorOwner Interface
End Class
