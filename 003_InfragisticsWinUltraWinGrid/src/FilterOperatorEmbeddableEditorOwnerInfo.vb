' Describes the operator cell of a column in a filter row to an embeddable editor. The value is
' the filter row's operator for this column, and the data type is always
' FilterComparisionOperator. Every context shares one value list that is built on first use and
' cached. The list is rebuilt only when the layout's GrandVerifyVersion has changed and the
' column's resolved drop-down items differ from the ones last loaded. The editor's per-context
' state is stored on the filter row's ColumnFilter through GetEditorContext and SetEditorContext.
Option Strict On

Imports System
Imports System.Drawing
Imports System.ComponentModel
Imports System.Windows.Forms 
Imports Infragistics.Shared
Imports Infragistics.Win

Friend Class FilterOperatorEmbeddableEditorOwnerInfo

	Inherits GridEmbeddableEditorOwnerInfoBase

	Friend Sub New(ByVal column As UltraGridColumn)
		MyBase.New(column)
	End Sub

#Region "Private Variables"

	''' <summary>
	''' Cached list handed to every context; it is Nothing until the first read of
	''' FilterOperatorsValueList.
	''' </summary>
	Private cachedFilterOperatorsValueList As ValueList = Nothing
	' Cache the operators and only recreate the value list when the filter operators change 
	' or the grand verify version changes.
	'
	Private cachedFilterOperatorsValueListItems As FilterOperatorDropDownItems = FilterOperatorDropDownItems.None
	''' <summary>
	''' Layout version seen on the last read; a mismatch triggers a new check of the drop-down
	''' items.
	''' </summary>
	Private verifiedGrandVersion As Integer = -1

#End Region ' Private Variables

#Region "FilterOperatorsValueList"

	Friend ReadOnly Property FilterOperatorsValueList() As ValueList
		Get
			' On the first read there is no list, so the code records the version, builds a list
			' and loads it. Later reads at the same version return the cached list without looking
			' at the items. After the version changes, the items are compared: if they are still
			' equal, only the version is updated; otherwise a new list replaces the old one. A
			' change to the items alone is therefore noticed only once the version also changes.
			If Nothing Is Me.cachedFilterOperatorsValueList OrElse Me.verifiedGrandVersion <> Me.Layout.GrandVerifyVersion Then
				Me.verifiedGrandVersion = Me.Layout.GrandVerifyVersion

				If Nothing Is Me.cachedFilterOperatorsValueList OrElse Me.cachedFilterOperatorsValueListItems <> Me.Column.FilterOperatorDropDownItemsResolved Then
					' A new list is created instead of the old one being cleared, so anything
					' still holding the previous list keeps its old items.
					Me.cachedFilterOperatorsValueList = New ValueList

					' We need to remember the previous state that's used to create the value list so we 
					' can compare in the if condition above to see if we need to re-create the value list.
					'
					Me.cachedFilterOperatorsValueListItems = Me.Column.FilterOperatorDropDownItemsResolved
					' Loads with the items just recorded, so the stored items always describe the
					' current list.
					Me.Layout.LoadFilterOperatorValueList(Me.cachedFilterOperatorsValueList, Me.cachedFilterOperatorsValueListItems)
				End If
			End If

			Return Me.cachedFilterOperatorsValueList
		End Get
	End Property

#End Region ' FilterOperatorsValueList

#Region "Overrides"

	Friend Shared Function GetFilterRowFromOwnerContext(ByVal ownerContext As Object) As UltraGridFilterRow
		' Reuses the operand class's lookup, so non-filter rows give Nothing here as well.
		Return FilterOperandEmbeddableEditorOwnerInfo.GetFilterRowFromOwnerContext(ownerContext)
	End Function

#Region "GetEditor"

	Public Overrides Function [GetEditor](ByVal ownerContext As Object) As EmbeddableEditorBase
		Return Me.Column.FilterOperatorEditor
	End Function

#End Region ' GetEditor

#Region "GetDataType"

	Public Overrides Function [GetDataType](ByVal ownerContext As Object) As System.Type
		' Fixed regardless of the column's own data type or the context.
		Return GetType(FilterComparisionOperator)
	End Function

#End Region ' GetDataType

#Region "GetValue"

	Public Overrides Function [GetValue](ByVal ownerContext As Object) As Object
		Dim gridRow As UltraGridFilterRow = TryCast(UltraWinGrid.GridEmbeddableEditorOwnerInfoBase.GetRowFromOwnerContext(ownerContext), UltraGridFilterRow)

		' Contexts that are not filter rows have no operator value.
		If Nothing Is gridRow Then
			Return Nothing
		End If

		Return gridRow.GetOperatorValue(Me.column)
	End Function

#End Region ' GetValue

       Public Overrides Function [IsNullable](ByVal ownerContext As Object) As Boolean
           ' Never nullable, for any context.
           Return False
       End Function 'IsNullable

       Public Overrides Function ResolveAppearance(ByVal ownerContext As Object, ByRef appearance As AppearanceData, _
       ByRef requestedProps As AppearancePropFlags, ByVal area As EmbeddableEditorArea, _
        ByVal hotTracking As Boolean, ByVal customArea As String) As Boolean
           ' Resolve the filter operator appearance instead of the column's.
           If (area = EmbeddableEditorArea.Default OrElse area = EmbeddableEditorArea.All) Then
               ' For the Default or All area, the column's filter operator appearance is resolved
               ' into appearance before the base resolution runs with the same ByRef arguments.
               ' Other areas use only the base.
               Column.ResolveFilterOperatorAppearance(appearance, requestedProps)
           End If

           Dim returnValue As Boolean = _
            MyBase.ResolveAppearance(ownerContext, appearance, _
            requestedProps, area, hotTracking, customArea)

           Return returnValue
       End Function 'ResolveAppearance

       Public Overrides Function CanProcessMouseWheel(ByVal ownerContext As Object) As Boolean
           ' Wheel input is accepted only while this editor is in edit mode on the element for
           ' this exact context and its drop-down is open; every other case returns False.
           Dim editor As EmbeddableEditorBase = Me.GetEditor(ownerContext)
           Dim elemBeingEdited As EmbeddableUIElementBase = If(Not editor Is Nothing AndAlso editor.IsInEditMode, editor.ElementBeingEdited, Nothing)
           Return Not elemBeingEdited Is Nothing AndAlso ownerContext Is elemBeingEdited.OwnerContext AndAlso editor.SupportsDropDown AndAlso editor.IsDroppedDown
       End Function

#Region "GetValueList"

	Public Overrides Function [GetValueList](ByVal ownerContext As Object) As IValueList
		' Ignores the context, so every operator cell of the column gets the same cached list.
		Return Me.FilterOperatorsValueList
	End Function

#End Region ' GetValueList

#Region "MustDisplayFromList"

	Public Overrides Function [MustDisplayFromList](ByVal ownerContext As Object) As Boolean
		Return False
	End Function

#End Region ' MustDisplayFromList

#Region "MustSelectFromList"

	Public Overrides Function [MustSelectFromList](ByVal ownerContext As Object) As Boolean
		' Always True: the entry must be picked from the operator list.
		Return True
	End Function

#End Region ' MustSelectFromList

#Region "EnsureValueIsInList"

       Public Overrides Function [EnsureValueIsInList](ByVal ownerContext As Object) As Boolean
           ' Always True for any context, so the value is always checked against the list.
           Return True
       End Function 'EnsureValueIsInList

#End Region ' EnsureValueIsInList

#Region "GetEditorElement"

	Public Overrides Function [GetEditorElement](ByVal ownerContext As Object) As EmbeddableUIElementBase
		' A context that is a cell element is used directly. Otherwise the row/column intersection
		' element is searched for the FilterOperatorUIElement that matches this filter row and
		' column.
		Dim element As UIElement = TryCast(ownerContext, CellUIElementBase)

		If Nothing Is element Then
			element = GetRCRIntersectionElem(ownerContext)

			Dim filterRow As UltraGridRow = UltraWinGrid.GridEmbeddableEditorOwnerInfoBase.GetRowFromOwnerContext(ownerContext)

			' If the intersection element or the row is missing, no descendant search happens.
			' With an element but no row, the intersection element itself is searched below.
			If Not Nothing Is element AndAlso Not Nothing Is filterRow Then
				element = element.GetDescendant(GetType(FilterOperatorUIElement), New Object() {filterRow, Me.column})
			End If
		End If

		If Nothing Is element Then
			Return Nothing
		End If

           ' The embeddable element is looked for among the children of whichever element was
           ' chosen above.
           Return CellUIElementBase.FindEmbeddableUIElement(element.ChildElements, False)
	End Function

#End Region ' GetEditorElement

	Public Overrides Function GetEditorContext(ByVal ownerContext As Object) As Object
		Dim filterRow As UltraGridFilterRow = GetFilterRowFromOwnerContext(ownerContext)
		' Editor state is kept on the filter row's ColumnFilter for this column. When there is no
		' such filter, the answer is Nothing.
		Dim filter As ColumnFilter = If(filterRow IsNot Nothing, filterRow.GetColumnFilter(Me.Column), Nothing)
		Return If(filter Is Nothing, Nothing, filter.filterRowOperatorEditorContext)
	End Function

	Public Overrides Sub SetEditorContext(ByVal ownerContext As Object, ByVal editorContext As Object)
		Dim filterRow As UltraGridFilterRow = GetFilterRowFromOwnerContext(ownerContext)
		Dim filter As ColumnFilter = If(filterRow IsNot Nothing, filterRow.GetColumnFilter(Me.Column), Nothing)
		' Without a filter, the given editor context is not stored anywhere.
		If filter IsNot Nothing Then
			filter.filterRowOperatorEditorContext = editorContext
		End If
	End Sub

#End Region ' Overrides

End Class
