' Describes the operand cell of a column in a filter row to an embeddable editor. The editor is
' the column's FilterOperandEditor, values come from the context's row, and the value list comes
' from the filter row. When the column's resolved filter operand style is UseColumnEditor, casing
' and list-matching questions go to the column's regular EditorOwnerInfo with the same context;
' otherwise the base answers them. Operands are always nullable, show an empty null text, and
' never auto-edit.
Option Strict On

Imports System
Imports System.ComponentModel
Imports System.Windows.Forms 
Imports Infragistics.Shared
Imports Infragistics.Win

Friend Class FilterOperandEmbeddableEditorOwnerInfo

	Inherits GridCellEmbeddableEditorOwnerInfoBase

	Friend Sub New(ByVal column As UltraGridColumn)
		MyBase.New(column)
	End Sub

	''' <summary>
	''' Re-read on each call, so a change to the column's resolved operand style takes effect
	''' immediately.
	''' </summary>
	Private ReadOnly Property UsingColumnEditor() As Boolean

		Get
			Return FilterOperandStyle.UseColumnEditor = Me.Column.FilterOperandStyleResolved
		End Get
	End Property

	Friend Shared Function GetFilterRowFromOwnerContext(ByVal ownerContext As Object) As UltraGridFilterRow

		' Yields Nothing both for a context with no row and for an ordinary data row, since
		' TryCast fails on anything that is not a filter row.
		Return TryCast(UltraWinGrid.GridEmbeddableEditorOwnerInfoBase.GetRowFromOwnerContext(ownerContext), UltraGridFilterRow)

	End Function

	Public Overrides Function [GetEditor](ByVal ownerContext As Object) As EmbeddableEditorBase

		Return Me.column.FilterOperandEditor

	End Function

	Public Overrides Function [GetDataType](ByVal ownerContext As Object) As System.Type

		Dim resultType As System.Type = Me.column.DataType

		' Uses the same fallback as the column's own owner info: Nothing or Object defers to the
		' base, and a Nothing from the base returns the column's type.
		If Nothing Is resultType OrElse GetType(Object) Is resultType Then
			resultType = MyBase.GetDataType(ownerContext)
			If Nothing Is resultType Then
				resultType = Me.Column.DataType
			End If
		End If

		Return resultType

	End Function

	Public Overrides Function [GetValue](ByVal ownerContext As Object) As Object

		Dim gridRow As UltraGridRow = UltraWinGrid.GridEmbeddableEditorOwnerInfoBase.GetRowFromOwnerContext(ownerContext)
		' A context that does not resolve to a row has no value.
		If gridRow Is Nothing Then
			Return Nothing
		End If
		Return gridRow.GetCellValue(column)

	End Function

	Public Overrides Function [IsNullable](ByVal ownerContext As Object) As Boolean

		Return True

	End Function

	Public Overrides Function [GetNullText](ByVal ownerContext As Object, ByRef nullText As String) As Boolean

		' Always succeeds with an empty null text, so an operand with no value shows as blank.
		nullText = String.Empty
		Return True

	End Function

	Public Overrides Function [GetAutoEdit](ByVal ownerCotext As Object) As Boolean

		' Auto-edit is always off for operand cells, whatever the context.
		Return False

	End Function

	Public Overrides Function [GetCharacterCasing](ByVal ownerContext As Object) As System.Windows.Forms.CharacterCasing
		If Not UsingColumnEditor Then
			Return MyBase.GetCharacterCasing(ownerContext)
		End If
		Return Column.EditorOwnerInfo.GetCharacterCasing(ownerContext)
	End Function

	Public Overrides Function [GetValueList](ByVal ownerContext As Object) As IValueList

		Dim row As UltraGridRow = GetFilterRowFromOwnerContext(ownerContext)
		' Only filter rows supply a resolved list. Any other context, or a filter row that returns
		' Nothing, falls back to the base list.
		Dim vl As IValueList = If(row IsNot Nothing, row.GetValueListResolved(column), Nothing)
		Return If(vl IsNot Nothing, vl, MyBase.GetValueList(ownerContext))

	End Function

	Public Overrides Function [MustSelectFromList](ByVal ownerContext As Object) As Boolean

		' UseColumnEditor forwards the question, DropDownList forces a choice from the list, and
		' every other style leaves the decision to the base.
		Select Case Column.FilterOperandStyleResolved
			Case Infragistics.Win.UltraWinGrid.FilterOperandStyle.UseColumnEditor
				Return Column.EditorOwnerInfo.MustSelectFromList(ownerContext)
			Case Infragistics.Win.UltraWinGrid.FilterOperandStyle.DropDownList
				Return True
		End Select
		Return MyBase.MustSelectFromList(ownerContext)

	End Function

	Public Overrides Function [MustDisplayFromList](ByVal ownerContext As Object) As Boolean

		Return False

	End Function

	Public Overrides Function [EnsureValueIsInList](ByVal ownerContext As Object) As Boolean

		If Not UsingColumnEditor Then
			Return MyBase.EnsureValueIsInList(ownerContext)
		End If
		Return Column.EditorOwnerInfo.EnsureValueIsInList(ownerContext)

	End Function

End Class
