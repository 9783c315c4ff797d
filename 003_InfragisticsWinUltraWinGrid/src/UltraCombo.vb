Public Class UltraCombo
	Inherits UltraDropDownBase

	Friend ReadOnly Property Appearance() As AppearanceBase

	Friend ReadOnly Property AutoEdit() As Object

	Friend ReadOnly Property BaseText() As String

	Friend ReadOnly Property BorderStyleResolved() As Object

	Friend ReadOnly Property ButtonAppearance() As AppearanceBase

	Friend ReadOnly Property CharacterCasing() As Object

	Friend ReadOnly Property CurrentState() As Object

	Friend ReadOnly Property DisplayStyle() As EmbeddableElementDisplayStyle

	Friend Property dontGiveFocusToTextBox() As Boolean

	Friend Property DropDownStyle() As Object

	Friend ReadOnly Property EditorOwner() As Object

	Friend ReadOnly Property HasAppearance() As Boolean

	Friend ReadOnly Property HasButtonAppearance() As Boolean

	Friend Sub InternalDataSourceInitialized(ByVal ParamArray args() As Object)
	End Sub

	Friend ReadOnly Property InternalEditor() As Object

	Friend Function InternalIsInputKey(ByVal ParamArray args() As Object) As String
		Return Nothing
	End Function

	Friend ReadOnly Property KeyActionMappings() As KeyActionMappings

	Friend ReadOnly Property MaxLength() As Object

	Friend ReadOnly Property ReadOnly() As Object

	Friend Sub ResolveAppearance(ByVal ParamArray args() As Object)
	End Sub

	Friend ReadOnly Property UIElement() As UIElement

	Friend ReadOnly Property Value() As Object

	Friend ReadOnly Property ContainsFocus() As Boolean

	Friend ReadOnly Property ContextMenu() As Object

	Friend ReadOnly Property Enabled() As Boolean

	Friend Sub Focus(ByVal ParamArray args() As Object)
	End Sub

	Friend ReadOnly Property Focused() As Boolean

	Friend ReadOnly Property Padding() As Integer

End Class
