Public Class UltraGridCell
	Inherits SubObjectBase

	Friend ReadOnly Property AccessibilityObject() As Object

	Friend Sub Activate(ByVal ParamArray args() As Object)
	End Sub

	Friend ReadOnly Property ActivationResolved() As Activation

	Friend ReadOnly Property Band() As UltraGridBand

	Friend ReadOnly Property CalcReference() As Object

	Friend ReadOnly Property CanBeModified() As Boolean

	Friend Sub CancelUpdate(ByVal ParamArray args() As Object)
	End Sub

	Friend ReadOnly Property CanEnterEditMode() As Boolean

	Friend Sub CellChangeHelper(ByVal ParamArray args() As Object)
	End Sub

	Friend ReadOnly Property CellClickActionResolved() As CellClickAction

	Friend ReadOnly Property CellDisplayStyle() As CellDisplayStyle

	Friend ReadOnly Property Column() As UltraGridColumn

	Friend Function CommitEditValue(ByVal ParamArray args() As Object) As Object
		Return Nothing
	End Function

	Friend ReadOnly Property DataChanged() As Boolean

	Friend ReadOnly Property Editor() As EmbeddableEditorBase

	Friend ReadOnly Property EditorControl() As Object

	Friend ReadOnly Property EditorResolved() As EmbeddableEditorBase

	Friend Property EmbeddableEditorContext() As Object

	Friend Function EnterEditMode(ByVal ParamArray args() As Object) As Object
		Return Nothing
	End Function

	Friend Function ExitEditMode(ByVal ParamArray args() As Object) As Object
		Return Nothing
	End Function

	Friend Property Hidden() As Boolean

	Friend Sub HideDropDown(ByVal ParamArray args() As Object)
	End Sub

	Friend ReadOnly Property InCommitEditValue() As Boolean

	Friend Sub InternalOnSubObjectPropChanged(ByVal ParamArray args() As Object)
	End Sub

	Friend Sub InvalidateItem(ByVal ParamArray args() As Object)
	End Sub

	Friend ReadOnly Property IsActiveCell() As Boolean

	Friend ReadOnly Property IsDisabled() As Boolean

	Friend ReadOnly Property IsFilterRowCell() As Boolean

	Friend ReadOnly Property IsInEditMode() As Boolean

	Friend ReadOnly Property Layout() As UltraGridLayout

	Friend Sub OnActiveStateChanged(ByVal ParamArray args() As Object)
	End Sub

	Friend Sub OnAfterCellEnterEditMode(ByVal ParamArray args() As Object)
	End Sub

	Friend Sub OnAfterCellExitEditMode(ByVal ParamArray args() As Object)
	End Sub

	Friend ReadOnly Property Row() As AllowAddNew

	Friend ReadOnly Property Selected() As Boolean

	Friend Sub SetDataChanged(ByVal ParamArray args() As Object)
	End Sub

	Friend Sub SetFocusAndActivate(ByVal ParamArray args() As Object)
	End Sub

	Friend Sub ShowDropDown(ByVal ParamArray args() As Object)
	End Sub

	Friend ReadOnly Property Style() As ColumnStyle

	Friend ReadOnly Property StyleResolved() As ColumnStyle

	Friend Sub ToggleCheckBox(ByVal ParamArray args() As Object)
	End Sub

	Friend Sub ToggleDropDown(ByVal ParamArray args() As Object)
	End Sub

	Friend Sub ToggleEditMode(ByVal ParamArray args() As Object)
	End Sub

	Friend ReadOnly Property ToolTipTextResolved() As String

	Friend ReadOnly Property Value() As Object

	Friend ReadOnly Property ValueList() As ValueList

	Friend ReadOnly Property ValueListResolved() As IValueList

End Class
