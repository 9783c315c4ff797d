#Region "Imports"

Imports System.ComponentModel
Imports Infragistics.Win.UltraWinEditors

#End Region ' Imports

#Region "UltraGridFilterCell Class"
''' <summary>
''' UltraGridFilterCell Class. A class represents a cell in a filter row.
''' </summary>
Public Class UltraGridFilterCell
	Inherits UltraGridCell

#Region "Member"
	''' <summary>
	''' The editor having the row filter drop down open
	''' used to toggle operator editor dropdown key bindings
	''' </summary>
       Private lastHookedOperatorEditor As EmbeddableEditorBase = Nothing

       Friend operandsDropDownLoaded As Boolean = False

       ''' <summary>
       ''' Snapshot of the column filter taken on entering edit mode. It is restored into the live
       ''' filter only if the edit is cancelled, and it is cleared on every exit, so a later cancel
       ''' never restores an older snapshot.
       ''' </summary>
       Private initialCellValue As ColumnFilter = Nothing
#End Region

	''' <summary>
	''' Constructor
	''' </summary>
	''' <param name="cells">Cells collection that contains this cell.</param>
	''' <param name="column">Owning column</param>
	Friend Sub New(ByVal cells As CellsCollection, ByVal column As UltraGridColumn)
		MyBase.New(cells, column)
       End Sub

       ''' <summary>
       ''' Gets the filter row
       ''' </summary>
       Friend ReadOnly Property FilterRow() As UltraGridFilterRow
           Get
               ' This CType assumes the row is an UltraGridFilterRow and throws for any other row
               ' type.
               Return CType(Me.Row, UltraGridFilterRow)
           End Get
       End Property

       Friend ReadOnly Property ColumnFilter() As ColumnFilter
           Get
               Return Me.FilterRow.GetColumnFilter(Me.Column)
           End Get
       End Property

#Region "Public Methods"
       ''' <summary>
       ''' Applies the filters that are currently in place.
       ''' </summary>
       Public Sub ApplyFilters()
           Me.FilterRow.ApplyFilters(Me.Column, True)
	End Sub

	''' <summary>
	''' Filter cell's value.
	''' </summary>
       <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)> _
       Public Overrides Property Value() As Object
           Get
               Return Me.Row.GetCellValue(Me.Column)
           End Get
           Set(ByVal value As Object)
               Me.Row.SetCellValue(Me.Column, value)
           End Set
       End Property

#End Region	 ' Public Methods

#Region "Properties"


	''' <summary>
	''' Indicates whether cell is hidden.
	''' </summary>
	Public Overrides Property Hidden() As Boolean
		Get

			' Hide if operators are not suppose to be shown on this column
			'
               If FilterOperandStyle.None = Me.Column.FilterOperandStyleResolved Then
                   ' Operand style None hides the cell whatever the base Hidden value is. The
                   ' setter still stores that value, so it applies again once the style changes.
                   Return True
               End If

               Return MyBase.Hidden
		End Get

		Set(ByVal value As Boolean)
			MyBase.Hidden = value
		End Set
       End Property

       Friend Overrides ReadOnly Property ActivationResolved() As Activation
           Get
               ' This reads FilterOperandStyleResolved, as Hidden does. Disabled forces
               ' Activation.Disabled over whatever the base resolves.
               Select Case Me.Column.FilterOperandStyleResolved
                   Case FilterOperandStyle.Disabled
                       Return Activation.Disabled
                   Case Else
                       Return MyBase.ActivationResolved
               End Select
           End Get
       End Property

       Friend Overrides ReadOnly Property CanBeModified() As Boolean
           Get
               ' Any activation other than AllowEdit makes the cell read-only, including the
               ' Disabled forced by ActivationResolved.
               If Me.ActivationResolved <> Activation.AllowEdit Then
                   Return False
               End If

               Return True
           End Get

       End Property


       ''' <summary>
       ''' Returns the list that is open: the cell's own value list first, then the operator
       ''' editor's list. Returns Nothing when neither is dropped down.
       ''' </summary>
       Friend ReadOnly Property DroppedDownValueList() As IValueList
           Get
               ' First check our "custom" ValueListResolved, then
               ' the column's - the latter being the one we'll 
               ' get further on
               Dim list As IValueList = Me.ValueListResolved

               If Nothing IsNot list AndAlso list.IsDroppedDown Then
                   Return list
               End If

               ' Get the list from the operator editor owner of the column
               list = Me.Column.FilterOperatorEditorOwnerInfo.GetValueList(Me)

               If Nothing IsNot list AndAlso list.IsDroppedDown Then
                   Return list
               End If

               Return Nothing
           End Get
       End Property

       ' Overrode because we don't allow nullability for filter cells
       Friend Overrides ReadOnly Property NullableResolved() As Nullable
           Get
               Return Nullable.[Nothing]
           End Get
       End Property

#End Region	 ' Properties

       ''' <summary>
       ''' Runs for value changes in the cell editor and, through HookOperatorEditor, for value
       ''' changes in the operator editor. Changes made while the cell is not in edit mode are
       ''' ignored.
       ''' </summary>
       Friend Overrides Sub CellChangeHelper(ByVal sender As Object, ByVal ev As EventArgs)
           If Not Me.IsInEditMode Then
               Return
           End If

           Dim opEditor As EmbeddableEditorBase = Me.Column.FilterOperatorEditor
           ' The operator is copied into the filter row before the filters may be applied below,
           ' so they use the newly chosen operator. An invalid operator entry is not copied.
           If opEditor.IsInEditMode AndAlso opEditor.IsValid Then
               Me.FilterRow.SetOperatorValue(Me.Column, opEditor.Value)
           End If

           MyBase.CellChangeHelper(sender, ev)
           Me.SetDataChanged(True)

           Dim filterEvalTrigger As FilterEvaluationTrigger = Me.Column.FilterEvaluationTriggerResolved
           ' Filters apply immediately only under OnCellValueChange. The FilterCellValueChanged
           ' handler can override this either way.
           Dim applyFiltersNow As Boolean = FilterEvaluationTrigger.OnCellValueChange = filterEvalTrigger
           Dim filterCellEditor As EmbeddableEditorBase = Me.EditorResolved

           ' The FilterCellValueChanged event decides whether the filters get applied now.
           applyFiltersNow = Me.FilterRow.FireFilterCellValueChangedHelper(Me.Column, applyFiltersNow)

           If applyFiltersNow Then
               Dim keepEditingMode As Boolean = True
               ' The pending edit text is committed first, keeping edit mode. The filters are
               ' applied only if that commit succeeds.
               If Not filterCellEditor Is Nothing AndAlso filterCellEditor.IsInEditMode AndAlso Me.CommitEditValue(keepEditingMode, False, True) Then
                   Me.FilterRow.ApplyFilters(False)
               End If
           End If
       End Sub

       ' Overrode OnAfterCellEnterEditMode to enter the edit mode on the operator editor if the operator
       ' editor's element is found in the filter cell. This is to enable
       ' the FilterCellValueChanged event fire because if the value editor is also the operand editor
       ' we need to input ValueListOwner to the ValueList object so that SelectedItem gets preserved
       ' across exit mode.
       ' Pass along the call to the base class implementation.
       '
       Friend Overrides Sub OnAfterCellEnterEditMode()
           MyBase.OnAfterCellEnterEditMode()

           Dim currentFilter As ColumnFilter = Me.FilterRow.GetColumnFilter(Me.Column)

           'set the initial value
           Me.initialCellValue = Nothing
           If Not currentFilter Is Nothing Then
               ' A clone, not a reference: the live filter changes during editing, and the
               ' snapshot must keep the values from before the edit.
               Me.initialCellValue = currentFilter.Clone()
           End If

           ' Get the element to position the embeddableuielement on
           '
           Dim element As UIElement = Me.GetUIElement(False)
           If Nothing IsNot element Then
               ' Find the filter operator element
               '
               element = element.GetDescendant(GetType(FilterOperatorUIElement))
           End If

           If Nothing IsNot element Then
               ' Find the embeddable element
               '
               element = CellUIElementBase.FindEmbeddableUIElement(element.ChildElements, False)
           End If

           Dim currFocusedEmbeddableElement As EmbeddableUIElementBase = TryCast(element, EmbeddableUIElementBase)
           Dim opEditor As EmbeddableEditorBase = Me.Column.FilterOperatorEditor
           ' The operator editor enters edit mode only when the embeddable element found under
           ' the operator element belongs to that editor and is not disposed.
           If Not currFocusedEmbeddableElement Is Nothing AndAlso Not opEditor Is Nothing AndAlso opEditor Is currFocusedEmbeddableElement.Editor _
               AndAlso Not currFocusedEmbeddableElement.Disposed Then

               Dim opEditorOwnerInfo As GridEmbeddableEditorOwnerInfoBase = Me.Column.FilterOperatorEditorOwnerInfo
               ' Suppresses the owner's own before-enter handling for this programmatic entry.
               ' The Finally block resets the flag even if EnterEditMode throws.
               opEditorOwnerInfo.dontHandleOnBeforeEnterEditMode = True
               Try
                   opEditor.EnterEditMode(currFocusedEmbeddableElement)
               Finally
                   ' Handlers are attached only if entry succeeded.
                   ' OnOperatorEditorAfterExitEditMode removes them again when the editor leaves
                   ' edit mode.
                   If opEditor.IsInEditMode Then
                       Me.HookOperatorEditor(opEditor)
                   End If
                   opEditorOwnerInfo.dontHandleOnBeforeEnterEditMode = False
               End Try
           End If

       End Sub

	''' <summary>
	''' Performs additional processing after a cell has exited edit mode.
	''' </summary>
       Friend Overrides Sub OnAfterCellExitEditMode()
           MyBase.OnAfterCellExitEditMode()

           ' Exit the Operator editor out of edit mode if it's in it
           '
           Dim operatorEditor As EmbeddableEditorBase = Me.Column.FilterOperatorEditor
           If Not operatorEditor Is Nothing AndAlso operatorEditor.IsInEditMode Then
               ' The operator editor leaves edit mode together with the cell.
               operatorEditor.ExitEditMode(True, True)
           End If

           'if cancel is in process then attempt to reset filters
           '
           If Not Me.initialCellValue Is Nothing Then
               ' The pre-edit filter is restored only when the layout reports a cancel, and a
               ' normal exit keeps the edited filter. The snapshot is dropped in both cases.
               If Me.Layout.CancellingEditOperationFlag Then
                   Dim currentFilter As ColumnFilter = Me.FilterRow.GetColumnFilter(Me.Column)
                   If Not currentFilter Is Nothing Then
                       ' Copies into the existing filter object instead of replacing it, so the
                       ' filter row keeps the same ColumnFilter instance.
                       currentFilter.InitializeFrom(Me.initialCellValue)
                   End If
               End If

               Me.initialCellValue = Nothing
           End If

           'need to make sure we aren't sharing edit items
           'remove the edit items here if we are showing in the dropdown
           '
           Dim grid As UltraGridBase = Me.Layout.Grid
           If grid.HasFilterDropDown Then
               grid.FilterDropDown.ValueListItems.Clear()
           End If

       End Sub

       ''' <summary>
       ''' Subscribes to one operator editor for one edit session. The field holds only one editor
       ''' at a time, so each call must be matched by UnhookOperatorEditor.
       ''' </summary>
       Friend Sub HookOperatorEditor(ByVal editor As EmbeddableEditorBase)
           Me.lastHookedOperatorEditor = editor
           AddHandler Me.lastHookedOperatorEditor.AfterExitEditMode, AddressOf Me.OnOperatorEditorAfterExitEditMode
           AddHandler Me.lastHookedOperatorEditor.ValueChanged, AddressOf Me.CellChangeHelper
           AddHandler Me.lastHookedOperatorEditor.AfterCloseUp, AddressOf Me.OnOperatorDropDownClosUp
           Dim editorButtonBaseObj As EmbeddableEditorButtonBase = TryCast(Me.lastHookedOperatorEditor, EmbeddableEditorButtonBase)
           If Not editorButtonBaseObj Is Nothing Then
               AddHandler editorButtonBaseObj.EditorButtonClick, New EditorButtonEventHandler(AddressOf Me.OnOperatorEditorButtonClicked)
           End If
       End Sub
       Friend Sub UnhookOperatorEditor()
           If Not Me.lastHookedOperatorEditor Is Nothing Then
               RemoveHandler Me.lastHookedOperatorEditor.AfterExitEditMode, AddressOf Me.OnOperatorEditorAfterExitEditMode
               RemoveHandler Me.lastHookedOperatorEditor.ValueChanged, AddressOf Me.CellChangeHelper
               RemoveHandler Me.lastHookedOperatorEditor.AfterCloseUp, AddressOf Me.OnOperatorDropDownClosUp
               Dim editorButtonBaseObj As EmbeddableEditorButtonBase = TryCast(Me.lastHookedOperatorEditor, EmbeddableEditorButtonBase)
               If Not editorButtonBaseObj Is Nothing Then
                   ' A new delegate for the same method and target compares equal to the one
                   ' added in HookOperatorEditor, so this removes that handler.
                   RemoveHandler editorButtonBaseObj.EditorButtonClick, New EditorButtonEventHandler(AddressOf Me.OnOperatorEditorButtonClicked)
               End If

               Me.lastHookedOperatorEditor = Nothing
           End If
       End Sub

       Private Sub OnOperatorEditorButtonClicked(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinEditors.EditorButtonEventArgs)
           ' A button click opens the dropdown only while both the cell and the operator editor
           ' are still in edit mode.
           If Not Me.lastHookedOperatorEditor Is Nothing AndAlso Me.IsInEditMode AndAlso Me.lastHookedOperatorEditor.IsInEditMode Then
               If Me.lastHookedOperatorEditor.SupportsDropDown Then
                   Me.lastHookedOperatorEditor.DropDown()
               End If
           End If
       End Sub
       Private Sub OnOperatorEditorAfterExitEditMode(ByVal sender As Object, ByVal e As EventArgs)
           Me.UnhookOperatorEditor()
       End Sub
       Private Sub OnOperatorDropDownClosUp(ByVal sender As Object, ByVal e As EventArgs)

           ' If the filter cell is still in edit mode and there are no rows for instance
           ' after applying filters, then set focus to the filter cell.
           ' 
           Dim focusedEditor As EmbeddableEditorBase = Me.EditorResolved
           If Not focusedEditor Is Nothing AndAlso Me.IsInEditMode AndAlso focusedEditor.IsInEditMode _
               AndAlso Me.Layout.Grid.ContainsFocus Then

               ' This is skipped when focus is outside the grid, so closing the list never takes
               ' focus from another control.
               focusedEditor.Focus()

           End If
       End Sub

       ''' <summary>
       ''' When the custom-filter entry is picked from the open operand list, the cell leaves edit
       ''' mode and the custom filter dialog opens.
       ''' </summary>
       Friend Sub OnOperandSelectionChanged(ByVal sender As Object, ByVal e As EventArgs)
           Dim filterCellEditor As EmbeddableEditorBase = Me.EditorResolved
           If filterCellEditor Is Nothing OrElse Not filterCellEditor.IsInEditMode Then
               Return
           End If

           If UltraGridBand.FilterCustomText = filterCellEditor.CurrentEditText _
               AndAlso filterCellEditor.SupportsDropDown AndAlso filterCellEditor.IsDroppedDown Then

               Me.ExitEditMode(True, False)

               ' If leaving edit mode was cancelled, the cell is still editing and the dialog is
               ' not shown.
               If Not Me.IsInEditMode Then
                   Dim currentFilter As ColumnFilter = Me.FilterRow.GetColumnFilter(Me.Column)
                   If Not currentFilter Is Nothing Then
                       ' The dialog edits a clone. ApplyNewFiltersHelper then receives both the
                       ' current filter and the edited clone.
                       Dim newFilterCriteria As ColumnFilter = currentFilter.Clone()
                       Me.ColumnHeader.RowFilterDropDownOwner.ShowCustomFilterDialogHelper(newFilterCriteria, Me.Row.ParentCollection)

                       UltraGridFilterRow.ApplyNewFiltersHelper(currentFilter, newFilterCriteria, Me.FilterRow)
                   End If

               End If
           End If
       End Sub

       Friend Overrides Sub OnActiveStateChanged(ByVal activated As Boolean)
           MyBase.OnActiveStateChanged(activated)

           ' Filters are applied only when a live cell is deactivated; disposed cells are
           ' skipped.
           If Not activated AndAlso Not Me.Disposed Then
               Select Case Me.Column.FilterEvaluationTriggerResolved
                   Case FilterEvaluationTrigger.OnLeaveCell, FilterEvaluationTrigger.OnEnterKeyOrLeaveCell
                       ' Do not need to check whether we should apply filters since FilterRow 
                       ' makes that decision based on the AreFiltersApplied flag.
                       Me.ApplyFilters()
               End Select
           End If
       End Sub

   End Class

#End Region ' UltraGridFilterCell Class
