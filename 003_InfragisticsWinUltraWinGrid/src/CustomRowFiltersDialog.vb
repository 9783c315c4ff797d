' Edits one grid column's ColumnFilter in a modal dialog. An inner grid shows one row per
' condition, each with an operator and an operand, and is bound to an ArrayList of
' FilterConditionRow. InitializeDialog stores the column and rows, and PopulateGrid turns the
' filter's conditions into rows. InternalShowDialog shows the form and, on OK, GetColumnFilters
' writes the rows back into that same filter. While the form is open, grid events call
' UpdateConditionLabelText to rebuild the summary text and the button states, and each operand
' drop-down rebuilds one shared value list from the row's operator. Option Compare Text makes the
' Like test in ValidateInput compare text rather than binary values.
Option Compare Text

Imports System.Text.RegularExpressions

Imports Infragistics.Win.UltraWinEditors
Imports Infragistics.Win
Imports Infragistics.Shared
Imports System.Text
Imports System.ComponentModel

''' <summary>
''' All conditions live in the inner grid's ArrayList data source. The fields below hold value lists
''' and cached cell values that are reused between drop-downs within one InitializeDialog session.
''' </summary>
Public Class CustomRowFiltersDialog

    ''' <summary>
    ''' Built once and reused on every operand drop-down, so the same instances are added each time
    ''' the list is rebuilt.
    ''' </summary>
    Private regexExamples As ArrayList = Nothing
    ''' <summary>
    ''' Drawn once at the size of the first request; later calls return this bitmap whatever width
    ''' and height they pass.
    ''' </summary>
    Private rowSelectorImage As Image = Nothing

    ''' <summary>
    ''' Used only to find the owner form for ShowDialog.
    ''' </summary>
    Private ownerGrid As UltraGridBase = Nothing
    Private filterGrid As UltraGrid = Nothing

    Private operatorsValueList As ValueList = Nothing
    Private operandsValueList As ValueList = Nothing
    ''' <summary>
    ''' Starts True, so closing by any route other than OK skips validation. okButton_Click sets it
    ''' False, and the Closing handler sets it back to True after a failed validation.
    ''' </summary>
    Private cancellingDialog As Boolean = True
    ''' <summary>
    ''' Set by InitializeDialog and cleared once ShowDialog returns. Operand loading and the
    ''' condition text both depend on it, and they do nothing while it is Nothing.
    ''' </summary>
    Private internalColumn As UltraGridColumn = Nothing
    ''' <summary>
    ''' Passed to LoadFilterValueListHelper unless the band filters all rows in the band, in which
    ''' case Nothing is passed instead.
    ''' </summary>
    Private rows As RowsCollection = Nothing

    ''' <summary>
    ''' Filled by the first operand drop-down that needs cell values, and reset to Nothing by
    ''' InitializeDialog so each session reloads them.
    ''' </summary>
    Private cachedAllCellValues As ValueListItem() = Nothing
    Private cachedFilteredInCellValues As ValueListItem() = Nothing
    ''' <summary>
    ''' The caller's filter instance; on OK, GetColumnFilters clears it and refills it in place.
    ''' </summary>
    Private editedFilter As ColumnFilter = Nothing

    ''' <summary>
    ''' Puts the localized captions on the buttons and hides the form at run time until
    ''' InternalShowDialog shows it.
    ''' </summary>
    Public Sub New(ByVal ownerGrid As UltraGridBase)
        Me.ownerGrid = ownerGrid

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        Me.addConditionButton.Text = Infragistics.Shared.SR.GetString("FilterDialogAddConditionButtonText")
        Me.cancelDialogButton.Text = Infragistics.Shared.SR.GetString("FilterDialogCancelButtonText")
        Me.okButton.Text = Infragistics.Shared.SR.GetString("FilterDialogOkButtonText")
        Me.orRadioButton.Text = Infragistics.Shared.SR.GetString("FilterDialogOrRadioText")
        Me.andRadioButton.Text = Infragistics.Shared.SR.GetString("FilterDialogAndRadioText")
        Me.deleteButton.Text = Infragistics.Shared.SR.GetString("FilterDialogDeleteButtonText")

        If Not Me.DesignMode Then
            Me.Hide()
        End If
    End Sub

    Private Sub RowFilterCustomDialog_Load(ByVal sender As Object, ByVal e As System.EventArgs)
    End Sub

    ''' <summary>
    ''' Creates the inner grid on first access, docks it into gridPanel and wires its events once.
    ''' Every member reaches the grid through this property, so whichever runs first builds it.
    ''' </summary>
    Public ReadOnly Property Grid() As UltraGrid
        Get
            If Me.filterGrid Is Nothing Then
                Me.filterGrid = New UltraGrid

                gridPanel.Controls.Add(Me.filterGrid)
                Me.filterGrid.Dock = DockStyle.Fill
                Me.filterGrid.DisplayLayout.ViewStyleBand = ViewStyleBand.Vertical
                Me.filterGrid.DisplayLayout.ViewStyle = ViewStyle.SingleBand
                Me.filterGrid.Visible = True
                Me.filterGrid.TabIndex = 1
                ' Row inserts, updates, deletes, list selections and cell text changes all end in
                ' UpdateConditionLabelText, which keeps the summary label and buttons current.
                AddHandler Me.filterGrid.AfterRowInsert, New RowEventHandler(AddressOf OnGrid_AfterRowInsert)
                AddHandler Me.filterGrid.AfterRowsDeleted, AddressOf OnGrid_AfterRowsDeleted
                AddHandler Me.filterGrid.BeforeSelectChange, New BeforeSelectChangeEventHandler(AddressOf OnGrid_BeforeSelectChange)
                AddHandler Me.filterGrid.BeforeRowsDeleted, New BeforeRowsDeletedEventHandler(AddressOf OnGrid_BeforeRowsDeleted)
                AddHandler Me.filterGrid.CellListSelect, New CellEventHandler(AddressOf OnGrid_CellListSelect)
                AddHandler Me.filterGrid.AfterRowUpdate, New RowEventHandler(AddressOf OnGrid_AfterRowUpdate)
                ' Raised before a drop-down opens, so the operand list can be rebuilt for the
                ' row's current operator.
                AddHandler Me.filterGrid.BeforeCellListDropDown, New CancelableCellEventHandler(AddressOf OnGrid_BeforeCellDropDownList)
                AddHandler Me.filterGrid.CellChange, AddressOf OnGrid_OnCellChange

                AddHandler Me.filterGrid.AfterSelectChange, New AfterSelectChangeEventHandler(AddressOf OnGrid_AfterSelectChange)
            End If
            Return Me.filterGrid
        End Get
    End Property ' Grid

    Private Sub OnGrid_AfterSelectChange(ByVal sender As Object, ByVal e As AfterSelectChangeEventArgs)
        Me.RefreshDeleteButtonEnabled()
    End Sub ' OnGrid_AfterSelectChange

    ''' <summary>
    ''' Enables Delete only when at least one selected row is still valid; the loop stops at the
    ''' first such row.
    ''' </summary>
    Private Sub RefreshDeleteButtonEnabled()
        ' we have to check if there are selected rows that are not 'stale'
        ' selected rows.
        Dim anyFreshSelectedRows As Boolean = False

        If Not Me.Grid Is Nothing Then
            Dim i As Integer = 0
            While Not anyFreshSelectedRows AndAlso i < Me.Grid.Selected.Rows.Count
                ' If we select the row and clear the operator cell then the underlying row gets
                ' marked as stale. In that case, don't let the delete button be enabled for such
                ' a row (in spite of the row still being selected in our case).
                ' 
                anyFreshSelectedRows = Me.Grid.Selected.Rows(i).IsStillValid
                i += 1
            End While
        End If

        Me.deleteButton.Enabled = anyFreshSelectedRows
    End Sub ' RefreshDeleteButtonEnabled

    Private Sub OnGrid_BeforeRowUpdate(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.CancelableRowEventArgs)
    End Sub

    ''' <summary>
    ''' Returns the value the user currently sees in a cell. For the active cell in edit mode with
    ''' changes, it takes the editor's pending value; if reading it throws, cell.Value is kept. A
    ''' string in a column with a value list is then mapped to that list's data value.
    ''' </summary>
    Private Function GetCellValue(ByVal cell As UltraGridCell) As Object

        Dim cellValue As Object = cell.Value

        If cell Is Me.Grid.ActiveCell AndAlso cell.IsInEditMode AndAlso cell.DataChanged Then
            Try
                Dim newCellValue As Object = cell.Column.Editor.Value
                cellValue = newCellValue
            Catch
            End Try
        End If

        ' First tries the string as display text. If that fails, it tries the string as a data
        ' value through GetText's index. When neither lookup yields a value, the string is
        ' returned unchanged.
        If TypeOf cellValue Is String AndAlso cell.Column.ValueList IsNot Nothing Then

            Dim index As Integer = -1

            Dim newCellValue As Object = cell.Column.ValueList.GetValue(CStr(cellValue), index)

            If index < 0 Then
                cell.Column.ValueList.GetText(cellValue, index)

                If index >= 0 Then
                    newCellValue = cell.Column.ValueList.GetValue(index)
                End If
            End If

            If newCellValue IsNot Nothing Then
                cellValue = newCellValue
            End If
        End If

        Return cellValue
    End Function ' GetCellValue

    ''' <summary>
    ''' Matches by reference (Is), not by Equals, so only the very same object instance counts as
    ''' already present.
    ''' </summary>
    Private Function FindValueListItem(ByVal list As ValueList, ByVal dataValue As Object) As ValueListItem
        If list Is Nothing OrElse list.ValueListItems Is Nothing OrElse list.ValueListItems.Count <= 0 Then
            Return Nothing
        End If

        Dim i As Integer
        For i = 0 To list.ValueListItems.Count - 1
            If dataValue Is list.ValueListItems(i).DataValue Then
                Return list.ValueListItems(i)
            End If
        Next

        Return Nothing
    End Function ' FindValueListItem

    ''' <summary>
    ''' Offers each visible column of the filtered column's band as an operand, except the filtered
    ''' column itself, so a condition can compare against another column. GetColumnFilters later
    ''' unwraps these items to the column object.
    ''' </summary>
    Private Sub AddColumnOperands(ByVal list As ValueList)
        If Not Me.internalColumn Is Nothing AndAlso Not Me.internalColumn.Band Is Nothing AndAlso Not Me.internalColumn.Band.Columns Is Nothing Then
            Dim i As Integer
            For i = 0 To Me.internalColumn.Band.Columns.Count - 1
                Dim column As UltraGridColumn = Me.internalColumn.Band.Columns(i)

                ' don't add this column as an operand.
                If Not column Is Me.internalColumn AndAlso Not column.Hidden Then
                    If FindValueListItem(list, New ColumnValueListDataValue(column)) Is Nothing Then
                        list.ValueListItems.Add(New ColumnValueListDataValue(column))
                        list.BumpContentsVersion()
                    End If
                End If
            Next i
        End If
    End Sub ' AddColumnOperands

    ''' <summary>
    ''' Adds the fixed regular-expression examples as operand items, using each example's ToString
    ''' as its display text.
    ''' </summary>
    Private Sub AddRegexExamples(ByVal list As ValueList)
        ' The examples are created only on the first call; later calls reuse the same
        ' SpecialOperandClass instances.
        If Me.regexExamples Is Nothing Then
            regexExamples = New ArrayList
            Dim regexes As String() = New String() {"^[A-Z]", "^[a-z]", "^[0-9]", "^[A-Za-z]", "^[^A-Za-z]", "^[^0-9]+$", "^[A-Za-z0-9][A-Za-z0-9_]*$"}

            Dim i As Integer
            For i = 0 To regexes.Length - 1
                Me.regexExamples.Add(New SpecialOperandClass(SpecialOperandClass.SpecialOperandType.Regex, regexes(i)))
            Next i
        End If

        Dim j As Integer
        For j = 0 To Me.regexExamples.Count - 1
            If FindValueListItem(list, Me.regexExamples(j)) Is Nothing Then
                list.ValueListItems.Add(Me.regexExamples(j), Me.regexExamples(j).ToString())
                list.BumpContentsVersion()
            End If
        Next j
    End Sub ' AddRegexExamples

    ''' <summary>
    ''' Enables the add-condition button once the operand being typed has non-empty text that
    ''' differs from the Blanks item's text, and always refreshes the summary label afterwards.
    ''' </summary>
    Private Sub OnGrid_OnCellChange(ByVal sender As Object, ByVal e As CellEventArgs)
        If Not e.Cell Is Nothing Then
            If "Operand".Equals(e.Cell.Column.Key) AndAlso e.Cell.IsInEditMode Then
                Dim g As UltraGrid = TryCast(e.Cell.Layout.Grid, UltraGrid)
                If Not g Is Nothing Then
                    Dim editor As EmbeddableEditorBase = e.Cell.Column.Editor
                    If Not editor Is Nothing AndAlso editor.IsInEditMode Then
                        Dim editText As String = Nothing
                        Try
                            ' Reading the edit text can throw while the editor changes state. A
                            ' failure leaves editText Nothing, so the button is not touched.
                            editText = editor.CurrentEditText
                        Catch
                        End Try
                        If Not editText Is Nothing AndAlso editText.Length > 0 AndAlso Not String.Equals(BlanksClass.Value.ToString(), editText) Then
                            If Not Me.addConditionButton.Enabled Then
                                Me.addConditionButton.Enabled = True
                            End If
                        End If
                    End If
                End If
            End If
        End If

        Me.UpdateConditionLabelText()
    End Sub

    ''' <summary>
    ''' Decides which kinds of items the operand drop-down gets from the operator in the same row,
    ''' then rebuilds the shared operand list.
    ''' </summary>
    Private Sub OnGrid_BeforeCellDropDownList(ByVal sender As Object, ByVal e As CancelableCellEventArgs)
        Dim op As UltraGridColumn = Me.Grid.DisplayLayout.Bands(0).Columns("Operand")
        Dim oper As UltraGridColumn = Me.Grid.DisplayLayout.Bands(0).Columns("Operator")


        If Not e Is Nothing AndAlso Not e.Cell Is Nothing Then

            If "Operand".Equals(e.Cell.Column.Key) Then
                Dim cellValue As Object = GetCellValue(e.Cell.Row.Cells("Operator"))
                Dim operandList As ValueList = TryCast(e.Cell.Column.ValueList, ValueList)

                If operandList Is Nothing Then Return

                Dim hasColumns As Boolean = False
                Dim hasRegExExamples As Boolean = False
                Dim hasBlanksItem As Boolean = False
                Dim hasEmptyTextItem As Boolean = False
                Dim hasDBNullItem As Boolean = False
                Dim hasCellValues As Boolean = False

                ' The IsDefined check rejects a missing or unset operator, such as DBNull or an
                ' empty string. All flags then stay False, and the list ends up empty because
                ' PopulateOperandsValueList clears it first.
                If TypeOf cellValue Is FilterComparisionOperator AndAlso [Enum].IsDefined(GetType(FilterComparisionOperator), cellValue) Then
                    Dim foper As FilterComparisionOperator = CType(cellValue, FilterComparisionOperator)
                    ' Operators with no Case here, such as Like, also leave every flag False and
                    ' get an empty list. For example, LessThan offers only columns and cell
                    ' values, while GreaterThan adds the DBNull and empty-text items.
                    Select Case foper
                        Case FilterComparisionOperator.Match, FilterComparisionOperator.DoesNotMatch
                            hasRegExExamples = True
                        Case FilterComparisionOperator.Equals, FilterComparisionOperator.NotEquals
                            hasBlanksItem = True
                            hasEmptyTextItem = True
                            hasDBNullItem = True
                            hasColumns = True
                            hasCellValues = True
                        Case FilterComparisionOperator.LessThan, FilterComparisionOperator.LessThanOrEqualTo
                            hasColumns = True
                            hasCellValues = True
                        Case FilterComparisionOperator.GreaterThan
                            hasDBNullItem = True
                            hasEmptyTextItem = True
                            hasColumns = True
                            hasCellValues = True
                        Case FilterComparisionOperator.GreaterThanOrEqualTo
                            hasEmptyTextItem = True
                            hasColumns = True
                            hasCellValues = True
                    End Select
                End If

                ' Only one row may use Blanks, because one Blanks row stands for three conditions
                ' (DBNull, empty string and Nothing). The item is withheld if any other row
                ' already holds it; the current row is excluded so it can keep or reselect its own
                ' Blanks.
                If hasBlanksItem Then
                    Dim i As Integer

                    For i = 0 To Me.Grid.Rows.Count - 1
                        If Not e.Cell.Row Is Me.Grid.Rows(i) AndAlso TypeOf (Me.Grid.Rows(i).Cells("Operand").Value) Is BlanksClass Then
                            hasBlanksItem = False
                            Exit For
                        End If
                    Next
                End If

                PopulateOperandsValueList(hasBlanksItem, hasEmptyTextItem, hasDBNullItem, hasColumns, hasRegExExamples, hasCellValues)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Clears the shared operand list and refills it in a fixed order. For Equals the result is
    ''' Blanks, DBNull, empty text, then sibling columns, then cell values.
    ''' </summary>
    Private Sub PopulateOperandsValueList(ByVal hasBlanksItem As Boolean, ByVal hasEmptyTextItem As Boolean, ByVal hasDBNullItem As Boolean, ByVal hasColumns As Boolean, ByVal hasRegExExamples As Boolean, ByVal hasCellValues As Boolean)
        Dim operandList As ValueList = Me.GetOperandsValueLists()

        If hasCellValues Then
            ' The two caches are loaded once per session, because the helper is called twice on
            ' the same list and each result must be copied out.
            If Me.cachedAllCellValues Is Nothing OrElse Me.cachedFilteredInCellValues Is Nothing Then
                If Not Me.internalColumn Is Nothing AndAlso Not Me.internalColumn.Band Is Nothing Then
                    Dim band As UltraGridBand = Me.internalColumn.Band

                    ' Do the following.
                    ' First fetch all items ignoring the filters and store it in the cachedAllCellValues member variable.
                    ' Then clear the value list, now fetch items that are only taken into account for the filters including
                    ' this column's filters and store in cachedFilteredInCellValues member variable.
                    Me.internalColumn.Band.LoadFilterValueListHelper(operandList, If(band.RowFilterModeResolved = RowFilterMode.AllRowsInBand, Nothing, Me.rows), Me.internalColumn, True, True)

                    Dim items As ValueListItemsCollection = operandList.ValueListItems
                    ' ReDim with Count - 1 gives a zero-length array when the helper added
                    ' nothing, so the later copy loop simply adds no items.
                    ReDim cachedAllCellValues(items.Count - 1)
                    Dim i As Integer
                    For i = 0 To items.Count - 1
                        cachedAllCellValues(i) = items.Item(i)
                    Next i

                    operandList.ValueListItems.Clear()

                    ' The second pass passes False where the first passed True. This pass gives
                    ' the values left in rows that pass the current filters, as the comment above
                    ' describes.
                    Me.internalColumn.Band.LoadFilterValueListHelper(operandList, If(band.RowFilterModeResolved = RowFilterMode.AllRowsInBand, Nothing, Me.rows), Me.internalColumn, False, True)

                    items = operandList.ValueListItems
                    ReDim cachedFilteredInCellValues(items.Count - 1)
                    For i = 0 To items.Count - 1
                        cachedFilteredInCellValues(i) = items.Item(i)
                    Next i

                    ' The list is emptied again so that the special items and cell values below
                    ' are added in their intended order rather than after the loaded values.
                    operandList.ValueListItems.Clear()
                End If
            End If
        End If

        ' Each special item is inserted at index 0, so the one inserted last ends up first. Empty
        ' text goes in first, then DBNull, then Blanks, which leaves Blanks, DBNull, empty text at
        ' the top.
        If hasEmptyTextItem Then
            operandList.ValueListItems.Insert(0, EmptyStringClass.Value, EmptyStringClass.Value.ToString())
        End If

        If hasDBNullItem Then
            operandList.ValueListItems.Insert(0, DBNullClass.Value, DBNullClass.Value.ToString())
        End If

        If hasBlanksItem Then
            operandList.ValueListItems.Insert(0, BlanksClass.Value, BlanksClass.Value.ToString())
        End If

        If hasColumns Then
            Me.AddColumnOperands(operandList)
        End If

        If hasRegExExamples Then
            Me.AddRegexExamples(operandList)
        End If

        If hasCellValues Then
            Dim items As ValueListItemsCollection = operandList.ValueListItems
            Dim cellValues As Object()

            ' If the shift key is down, we use all values, otherwise we use just those
            ' in the remaining, unfiltered rows. This simulates what is done when
            ' doing an autofilter from the column header drop down
            If 65536 = CInt(Control.ModifierKeys) Then
                cellValues = Me.cachedAllCellValues
            Else
                cellValues = Me.cachedFilteredInCellValues
            End If

            ' Both caches stay Nothing when the column or band was missing at load time, and then
            ' no cell values are added.
            If Not cellValues Is Nothing Then
                Dim i As Integer
                For i = 0 To cellValues.Length - 1
                    items.Add(cellValues(i))
                Next i
            End If
        End If
    End Sub

    ''' <summary>
    ''' Suppresses the grid's delete confirmation, so the Delete button removes rows at once.
    ''' </summary>
    Private Sub OnGrid_BeforeRowsDeleted(ByVal sender As Object, ByVal e As BeforeRowsDeletedEventArgs)
        e.DisplayPromptMsg = False
    End Sub

    ''' <summary>
    ''' Header clicks are set to Select in InitializeDialog; cancelling any selection that includes
    ''' columns stops a header click from selecting a whole column.
    ''' </summary>
    Private Sub OnGrid_BeforeSelectChange(ByVal sender As Object, ByVal e As BeforeSelectChangeEventArgs)
        If Not e Is Nothing Then
            If Not e.NewSelections.Columns Is Nothing AndAlso e.NewSelections.Columns.Count > 0 Then
                e.Cancel = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the summary text from every row, and sets the OK, add-condition and And/Or radio
    ''' buttons to match the rows.
    ''' </summary>
    Private Sub UpdateConditionLabelText()
        Dim condition As String = ""
        If Not Me.internalColumn Is Nothing Then
            If Me.Grid.Rows.Count > 0 Then
                Dim i As Integer
                For i = 0 To Me.Grid.Rows.Count - 1
                    Dim row As UltraGridRow = Me.Grid.Rows(i)
                    ' Values are read through GetCellValue so that the text still being typed is
                    ' reflected in the label.
                    Dim curValue As Object = GetCellValue(row.Cells("Operator"))

                    ' The second condition is because curValue seems to be
                    ' sometimes incorrectly computed as a DBNull object and not
                    ' a FilterComparisonOperator
                    If Not curValue Is Nothing AndAlso Not TypeOf curValue Is DBNull _
                                AndAlso (TypeOf curValue IsNot String OrElse DirectCast(curValue, String).Length <> 0) Then
                        Dim operand As Object = GetCellValue(row.Cells("Operand"))

                        ' Conditions are joined with the And or Or text chosen by the radio
                        ' buttons; for example, two rows give "first And second".
                        If condition.Length > 0 Then
                            condition = condition & " " & ColumnFilter.GetLogicalOperatorText(If(Me.andRadioButton.Checked, FilterLogicalOperator.And, FilterLogicalOperator.Or)) & " "
                        End If

                        Dim sb As New StringBuilder
                        FilterCondition.ToString(Me.internalColumn, sb, True, curValue, operand)
                        condition = condition & sb.ToString()
                    End If
                Next i
            End If
        End If

        Me.conditionsLabel.Text = condition
        ' OK needs at least one complete condition. The zero-row case below overrides this,
        ' because an empty grid means the filter will be cleared.
        Me.okButton.Enabled = condition.Length > 0

        ' With no rows, OK is enabled under its no-filters caption, and GetColumnFilters will then
        ' leave the filter with no conditions.
        If Me.Grid.Rows.Count <= 0 Then
            Me.okButton.Text = Infragistics.Shared.SR.GetString("FilterDialogOkButtonNoFiltersText")
            Me.okButton.Enabled = True

        Else
            Me.okButton.Text = Infragistics.Shared.SR.GetString("FilterDialogOkButtonText")
        End If

        ' With zero or one row there is nothing to join, so the And/Or choice is locked.
        If Me.Grid.Rows.Count <= 1 Then
            Me.andRadioButton.Enabled = False
            Me.orRadioButton.Enabled = False
            Me.addConditionButton.Enabled = True

            If Me.Grid.Rows.Count = 1 Then
                Dim opC As UltraGridColumn = Me.Grid.DisplayLayout.Bands(0).Columns("Operand")
                Dim opR As UltraGridColumn = Me.Grid.DisplayLayout.Bands(0).Columns("Operator")

                Dim oper As Object = GetCellValue(Me.Grid.Rows(0).Cells(opR))
                Dim operand As Object = GetCellValue(Me.Grid.Rows(0).Cells(opC))

                If TypeOf oper Is FilterComparisionOperator AndAlso [Enum].IsDefined(GetType(FilterComparisionOperator), oper) Then
                    Dim v As FilterComparisionOperator = CType(oper, FilterComparisionOperator)
                    ' Blanks expands into three conditions and is only meaningful with Equals or
                    ' NotEquals. With any other operator the operand is replaced by DBNullClass.
                    If TypeOf operand Is BlanksClass Then
                        If Not (v = FilterComparisionOperator.Equals OrElse FilterComparisionOperator.NotEquals = v) Then
                            Me.Grid.Rows(0).Cells(opC).Value = New DBNullClass()
                        Else

                            Me.addConditionButton.Enabled = True

                            ' With Equals, the three expanded conditions must be joined by Or to
                            ' mean "any blank form". With NotEquals they must be joined by And to
                            ' mean "none of them", so the radio buttons are forced to match.
                            If v = FilterComparisionOperator.Equals Then
                                ' always check the 'Or' radio button when blank is the operand with Equals.
                                Me.andRadioButton.Checked = False
                                Me.orRadioButton.Checked = True
                            Else
                                ' always check the 'And' radio button when blank is the operand with NotEquals.
                                If FilterComparisionOperator.NotEquals = v Then
                                    Me.orRadioButton.Checked = False
                                    Me.andRadioButton.Checked = True
                                End If
                            End If
                        End If
                    End If
                End If
            End If

        Else

            Me.addConditionButton.Enabled = True
            Me.andRadioButton.Enabled = True
            Me.orRadioButton.Enabled = True

            ' When any row holds Blanks, the radio buttons are locked and set from that row's
            ' operator. Only the first such row is examined, because every branch ends the loop.
            Dim i As Integer
            For i = 0 To Me.Grid.Rows.Count - 1
                If TypeOf (Me.Grid.Rows(i).Cells("Operand").Value) Is BlanksClass Then
                    Me.andRadioButton.Enabled = False
                    Me.orRadioButton.Enabled = False

                    Dim oper As Object = Me.Grid.Rows(i).Cells("Operator").Value

                    If Not TypeOf (oper) Is FilterComparisionOperator Then
                        Exit For

                    ElseIf CType(oper, FilterComparisionOperator) = FilterComparisionOperator.Equals Then
                        ' always check the 'Or' radio button when blank is the
                        ' operand with Equals.
                        Me.orRadioButton.Checked = True
                        Exit For

                    ElseIf FilterComparisionOperator.NotEquals = CType(oper, FilterComparisionOperator) Then
                        ' always check the 'And' radio button when blank is the
                        ' operand with NotEquals.
                        Me.andRadioButton.Checked = True
                        Exit For
                    Else
                        Exit For
                    End If
                End If
            Next i
        End If

        ' Selection can change when rows are added or removed, so the Delete button is recomputed
        ' as well.
        Me.RefreshDeleteButtonEnabled()
    End Sub

    ''' <summary>
    ''' Refreshes the summary when the user picks an item from a cell's drop-down list.
    ''' </summary>
    Private Sub OnGrid_CellListSelect(ByVal sender As Object, ByVal e As CellEventArgs)
        Dim cell As UltraGridCell = e.Cell

        If cell.DataChanged AndAlso cell.IsActiveCell AndAlso cell.IsInEditMode Then
        End If

        Me.UpdateConditionLabelText()
    End Sub


    Private Sub OnGrid_AfterRowUpdate(ByVal sender As Object, ByVal e As RowEventArgs)
        Me.UpdateConditionLabelText()
    End Sub

    Private Sub OnGrid_AfterRowInsert(ByVal sender As Object, ByVal e As RowEventArgs)
        Me.UpdateConditionLabelText()
    End Sub

    Private Sub OnGrid_AfterRowsDeleted(ByVal sender As Object, ByVal e As EventArgs)
        Me.UpdateConditionLabelText()
    End Sub

    ''' <summary>
    ''' Built from the column's filter-operator owner info on the first call, while internalColumn
    ''' is set, and then reused on every later call.
    ''' </summary>
    Private Function GetOperatorsValueList() As ValueList
        If Me.operatorsValueList Is Nothing Then
            Me.operatorsValueList = CType(Me.internalColumn.FilterOperatorEditorOwnerInfo.GetValueList(Nothing), ValueList)
        End If

        Return Me.operatorsValueList
    End Function

    ''' <summary>
    ''' Returns a single shared ValueList that is emptied on every call. It is the list assigned to
    ''' the Operand column, so emptying it also empties what the drop-down shows until it is
    ''' refilled.
    ''' </summary>
    Private Function GetOperandsValueLists() As ValueList
        If Me.operandsValueList Is Nothing Then
            Me.operandsValueList = New ValueList
        End If
        Me.operandsValueList.ValueListItems.Clear()

        Return Me.operandsValueList
    End Function

    ''' <summary>
    ''' Replaces the grid's rows with one row per condition of the filter. The existing ArrayList
    ''' data source is reused when present, and the radio buttons are set from the filter's logical
    ''' operator.
    ''' </summary>
    Friend Sub PopulateGrid(ByVal filter As ColumnFilter)
        Dim ar As ArrayList = TryCast(Me.Grid.DataSource, ArrayList)

        If ar Is Nothing Then
            ar = New ArrayList
        End If
        ar.Clear()

        If filter.LogicalOperator = Infragistics.Win.UltraWinGrid.FilterLogicalOperator.And Then
            Me.orRadioButton.Checked = False
            Me.andRadioButton.Checked = True
        Else
            Me.andRadioButton.Checked = False
            Me.orRadioButton.Checked = True
        End If


        ' Check for all conditions operator (NotEquals, blank), (NotEquals, DBNull),
        ' (NotEquals, String.Empty) and if it is there, then add the top row, which will
        ' show up as 'All non-blank rows'. Blank rows will contain the above three
        ' conditions. We will get rid of those extra conditions after we have added the
        ' the top row and added the condition that it represents.
        '
        ' Holds the indices of the NotEquals or Equals blank, dbnull and string
        ' empty conditions. (And, NotEquals, ...) and (Or, Equals, ...)
        Dim allConditionIndices As Integer() = New Integer() {-1, -1, -1}
        ' Index 0 records a Nothing compare value, index 1 a DBNull compare value and index 2 an
        ' empty-text compare value. If a kind occurs more than once, the later index wins and the
        ' earlier condition stays as its own row.
        Dim c As Integer
        For c = 0 To filter.FilterConditions.Count - 1
            Dim condition As FilterCondition = filter.FilterConditions(c)

            ' With And, only NotEquals conditions are recorded; otherwise only Equals conditions
            ' are recorded. These are the two pairings that GetColumnFilters produces from a
            ' Blanks row.
            If filter.LogicalOperator = Infragistics.Win.UltraWinGrid.FilterLogicalOperator.And Then
                If FilterComparisionOperator.NotEquals = condition.ComparisionOperator Then
                    If condition.CompareValue Is Nothing Then
                        allConditionIndices(0) = c
                    ElseIf TypeOf (condition.CompareValue) Is DBNull Then
                        allConditionIndices(1) = c
                    ElseIf condition.CompareValue.ToString().Length <= 0 Then
                        allConditionIndices(2) = c
                    End If
                End If
            ElseIf condition.ComparisionOperator = FilterComparisionOperator.Equals Then
                If condition.CompareValue Is Nothing Then
                    allConditionIndices(0) = c
                ElseIf TypeOf (condition.CompareValue) Is DBNull Then
                    allConditionIndices(1) = c
                ElseIf condition.CompareValue.ToString().Length <= 0 Then
                    allConditionIndices(2) = c
                End If
            End If
        Next c

        ' For example, an And filter holding NotEquals Nothing, NotEquals DBNull, NotEquals "" and
        ' GreaterThan 5 gives indices {0,1,2}. The grid then shows a NotEquals Blanks row and a
        ' GreaterThan 5 row.
        If allConditionIndices(0) >= 0 AndAlso allConditionIndices(1) >= 0 AndAlso allConditionIndices(2) >= 0 Then
            ' Add the row that represents the blank operand. It stands for
            ' all the three conditions that are skipped below.
            '
            Dim condition As New FilterConditionRow
            condition.Operator = If(Infragistics.Win.UltraWinGrid.FilterLogicalOperator.Or = filter.LogicalOperator, FilterComparisionOperator.Equals, FilterComparisionOperator.NotEquals)
            condition.Operand = New BlanksClass
            ar.Add(condition)
        Else
            ' If any of the three kinds is missing, no Blanks row is made, and resetting the
            ' indices to -1 lets every condition become its own row.
            allConditionIndices(2) = -1
            allConditionIndices(1) = -1
            allConditionIndices(0) = -1
        End If

        Dim i As Integer
        For i = 0 To filter.FilterConditions.Count - 1
            ' Skip adding the condition if it is one of those three conditions.
            '
            If Array.IndexOf(allConditionIndices, i) < 0 Then
                Dim condition As FilterCondition = filter.FilterConditions(i)
                Dim row As New FilterConditionRow
                row.Operator = condition.ComparisionOperator
                Dim v As Object = condition.CompareValue

                ' Empty text and DBNull are wrapped so they match the named operand items in the
                ' drop-down. GetColumnFilters unwraps them again.
                If Not v Is Nothing AndAlso TypeOf v Is String AndAlso CStr(v).Length = 0 Then
                    v = New EmptyStringClass
                ElseIf v IsNot Nothing AndAlso TypeOf v Is DBNull Then
                    v = New DBNullClass
                End If

                row.Operand = v
                ar.Add(row)
            End If
        Next i

        ' An empty filter still gets one blank row for the user to fill in.
        If ar.Count <= 0 Then
            ar.Add(New FilterConditionRow)
        End If

        ' The list's contents were replaced, so the rows are redrawn to show them.
        Me.Grid.DataSource = ar

        If Not Me.Grid.Rows Is Nothing Then
            Me.Grid.Rows.Refresh(RefreshRow.RefreshDisplay, False)
        End If
    End Sub

    ''' <summary>
    ''' Clears the filter and rebuilds it from the grid's rows. Rows whose operator is missing or
    ''' not a defined FilterComparisionOperator are dropped, and the logical operator is taken from
    ''' the radio buttons.
    ''' </summary>
    Private Sub GetColumnFilters(ByVal filter As ColumnFilter)
        Dim ar As ArrayList = TryCast(Me.Grid.DataSource, ArrayList)
        filter.ClearFilterConditions()

        If Not ar Is Nothing AndAlso ar.Count > 0 Then
            Dim i As Integer
            For i = 0 To ar.Count - 1
                ' The data source holds only FilterConditionRow objects, since every code path
                ' here adds only those.
                Dim row As FilterConditionRow = CType(ar(i), FilterConditionRow)
                Dim oper As Object = row.Operator

                If TypeOf oper Is FilterComparisionOperator AndAlso [Enum].IsDefined(GetType(FilterComparisionOperator), oper) Then
                    Dim comp As FilterComparisionOperator = CType(oper, FilterComparisionOperator)
                    Dim operand As Object = row.Operand

                    ' A Blanks row expands into three conditions with the same operator, which is
                    ' the reverse of the detection in PopulateGrid.
                    If TypeOf operand Is BlanksClass Then
                        filter.FilterConditions.Add(comp, DBNull.Value)
                        filter.FilterConditions.Add(comp, "")
                        filter.FilterConditions.Add(comp, Nothing)

                    ElseIf TypeOf operand Is SpecialOperandClass Then
                        Dim specialOperand As SpecialOperandClass = CType(operand, SpecialOperandClass)

                        If specialOperand.OperandType = SpecialOperandClass.SpecialOperandType.Regex Then
                            columnFilterAddSpecial(filter, comp, specialOperand)
                        ElseIf SpecialOperandClass.SpecialOperandType.Wildcard = specialOperand.OperandType Then
                            columnFilterAddSpecial(filter, comp, specialOperand)
                        End If

                    Else
                        ' convert these special wrapper classes to their respective values
                        If TypeOf operand Is EmptyStringClass Then
                            operand = ""
                        ElseIf TypeOf operand Is DBNullClass Then
                            operand = DBNull.Value
                        ElseIf TypeOf operand Is ColumnValueListDataValue Then
                            operand = CType(operand, ColumnValueListDataValue).column
                        End If

                        filter.FilterConditions.Add(comp, operand)
                    End If
                End If
            Next i
        End If

        filter.LogicalOperator = If(Me.andRadioButton.Checked, FilterLogicalOperator.And, FilterLogicalOperator.Or)
    End Sub

    ''' <summary>
    ''' Adds the special operand as its string form, so the regular expression or wildcard pattern
    ''' is stored as plain text.
    ''' </summary>
    Private Shared Sub columnFilterAddSpecial(ByVal filter As ColumnFilter, ByVal comp As FilterComparisionOperator, ByVal specialOperand As SpecialOperandClass)
        filter.FilterConditions.Add(comp, specialOperand.ToString())
    End Sub


    ''' <summary>
    ''' Makes a bitmap compatible with the grid's graphics and paints a normal button face on it for
    ''' the row selectors.
    ''' </summary>
    Private Function GetRowSelectorImage(ByVal width As Integer, ByVal height As Integer) As Image
        ' Use the cached image if it exists
        '
        If Not Me.rowSelectorImage Is Nothing Then
            Return Me.rowSelectorImage
        End If

        Dim newGraphics As Graphics = DrawUtility.GetCachedGraphics(Me.Grid)
        Dim selectorBitmap As Bitmap = New Bitmap(width, height, newGraphics)
        ' The cached graphics object is needed only to create the bitmap and is released right
        ' away; the bitmap's own graphics object is disposed after painting.
        DrawUtility.ReleaseCachedGraphics(newGraphics)
        newGraphics = Graphics.FromImage(selectorBitmap)

        ControlPaint.DrawButton(newGraphics, 0, 0, selectorBitmap.Size.Width, selectorBitmap.Size.Height, ButtonState.Normal)

        newGraphics.Dispose()

        Me.rowSelectorImage = selectorBitmap
        Return Me.rowSelectorImage
    End Function

    ''' <summary>
    ''' Prepares the dialog for one column and filter, and must succeed before InternalShowDialog.
    ''' It returns False when the column is Nothing or is not among its band's columns; in that case
    ''' only the value caches have been reset.
    ''' </summary>
    Friend Function InitializeDialog(ByVal column As UltraGridColumn, ByVal filter As ColumnFilter, ByVal rows As RowsCollection) As Boolean

        Me.cachedFilteredInCellValues = Nothing
        Me.cachedAllCellValues = Nothing

        If column Is Nothing Then Return False
        If column.Band Is Nothing OrElse Not column.Band.Columns.Contains(column) Then Return False

        Me.internalColumn = column
        Me.rows = rows

        Dim caption As String = ColumnValueListDataValue.GetCaptionAsSingleLine(column)

        Me.Text = Infragistics.Shared.SR.GetString("RowFilterDialogTitlePrefix") & " " & caption

        Dim conditions As New ArrayList
        ' Binding a one-row list of FilterConditionRow gives band 0 the Operator and Operand
        ' columns that the lines below look up by key. PopulateGrid then reuses this list.
        conditions.Add(New FilterConditionRow)

        Me.Grid.DataSource = conditions

        Me.PopulateGrid(filter)
        ' UpdateConditionLabelText, run from InternalShowDialog, sets OK again from the populated
        ' rows.
        Me.okButton.Enabled = False
        Me.Grid.Text = ""
        ' Edits reach the row when the cell changes or loses focus, so the row-update events
        ' refresh the label while the user edits.
        Me.Grid.UpdateMode = UpdateMode.OnCellChangeOrLostFocus

        Me.Grid.DisplayLayout.Override.AllowColSizing = Infragistics.Win.UltraWinGrid.AllowColSizing.None
        Me.Grid.DisplayLayout.Override.HeaderClickAction = Infragistics.Win.UltraWinGrid.HeaderClickAction.Select
        Me.Grid.DisplayLayout.CaptionAppearance.TextHAlign = Infragistics.Win.HAlign.Left
        Me.Grid.DisplayLayout.Override.BorderStyleCell = Infragistics.Win.UIElementBorderStyle.Inset
        Me.Grid.DisplayLayout.Override.RowSpacingAfter = 2
        Me.Grid.DisplayLayout.MaxColScrollRegions = 1
        Me.Grid.DisplayLayout.MaxRowScrollRegions = 1

        Me.Grid.DisplayLayout.Bands(0).Columns("Operator").Header.Caption = Infragistics.Shared.SR.GetString("RowFilterDialogOperatorHeaderCaption")
        Me.Grid.DisplayLayout.Bands(0).Columns("Operand").Header.Caption = Infragistics.Shared.SR.GetString("RowFilterDialogOperandHeaderCaption")

        Me.Grid.DisplayLayout.Bands(0).Columns("Operator").ValueList = Me.GetOperatorsValueList()
        Me.Grid.DisplayLayout.Bands(0).Columns("Operator").Style = ColumnStyle.DropDownList
        Me.Grid.DisplayLayout.Bands(0).Columns("Operator").ButtonDisplayStyle = ButtonDisplayStyle.Always

        Me.Grid.DisplayLayout.Bands(0).Columns("Operand").ValueList = Me.GetOperandsValueLists()
        Dim options As New Infragistics.Win.UltraWinEditors.DefaultEditorOwnerSettings()
        ' An Object data type lets the operand cell hold typed text as well as wrapper objects,
        ' special operands and column references.
        options.DataType = GetType(Object)
        Me.Grid.DisplayLayout.Bands(0).Columns("Operand").Editor = New EditorWithCombo(New DefaultEditorOwner(options))
        Me.Grid.DisplayLayout.Bands(0).Columns("Operand").ButtonDisplayStyle = ButtonDisplayStyle.Always
        Me.Grid.DisplayLayout.Bands(0).Columns("Operand").NullText = "(DBNull)"

        Me.Grid.DisplayLayout.AutoFitStyle = AutoFitStyle.ResizeAllColumns
        Me.Grid.DisplayLayout.BorderStyle = UIElementBorderStyle.None
        Me.Grid.DisplayLayout.BorderStyleCaption = UIElementBorderStyle.None

        Me.Grid.DisplayLayout.Override.BorderStyleRow = UIElementBorderStyle.None
        Me.Grid.DisplayLayout.Override.BorderStyleCell = UIElementBorderStyle.InsetSoft
        Me.Grid.DisplayLayout.Override.BorderStyleHeader = UIElementBorderStyle.None

        Me.Grid.DisplayLayout.Override.RowSizing = RowSizing.Fixed

        ' The selector image is one pixel smaller than the selector area and the resolved row
        ' height, and because it is cached, its size is fixed on the first call.
        Me.Grid.DisplayLayout.Override.RowSelectorAppearance.Image = Me.GetRowSelectorImage(UltraGridBand.PRE_ROW_SELECTOR_WIDTH - 1, Me.Grid.DisplayLayout.Bands(0).RowHeightResolved - 1)
        Me.Grid.DisplayLayout.TabNavigation = TabNavigation.NextControlOnLastCell
        ' This is the instance GetColumnFilters writes into when the dialog closes with OK.
        Me.editedFilter = filter

        Return True
    End Function

    ''' <summary>
    ''' Shows the dialog modally and returns its result; on OK it writes the rows into the filter
    ''' given to InitializeDialog. Any exception makes it return DialogResult.None.
    ''' </summary>
    Friend Function InternalShowDialog() As System.Windows.Forms.DialogResult
        Dim retVal As System.Windows.Forms.DialogResult = DialogResult.None

        Try
            Dim ownerWindow As IWin32Window = Nothing

            ' If the owner form cannot be found, the dialog is shown without an owner.
            Try
                If Not ownerGrid Is Nothing Then
                    ownerWindow = ownerGrid.FindForm()
                End If
            Catch
            End Try

            ' Runs before the form becomes visible, so the label and buttons reflect the rows that
            ' PopulateGrid produced.
            Me.UpdateConditionLabelText()

            If Not ownerWindow Is Nothing Then
                retVal = ShowDialog(ownerWindow)
            Else
                retVal = ShowDialog()
            End If

            ' The column is cleared after every close, so InitializeDialog must run again before
            ' the next show.
            Me.internalColumn = Nothing

            ' If the ok button is clicked then get the column filters.
            '
            If DialogResult.OK = retVal Then
                Try
                    ' First exit out of the edit mode if the cell is in edit mode.
                    ' 
                    If Not (Me.Grid Is Nothing) Then
                        Dim activeCell As UltraGridCell = Me.Grid.ActiveCell
                        If Not (activeCell Is Nothing) AndAlso activeCell.IsInEditMode Then
                            ' We shouldn't cancel changes. Specify false for the cancel flag.
                            ' 
                            activeCell.ExitEditMode(False, False)

                        End If
                    End If
                Catch
                End Try
                Me.GetColumnFilters(Me.editedFilter)
            End If

            Return retVal
        Catch
        End Try

        Return DialogResult.None
    End Function


    ''' <summary>
    ''' Appends an empty condition row and redraws the grid to show it, or creates a new one-row
    ''' list when the grid has no ArrayList data source.
    ''' </summary>
    Private Sub addConditionButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim list As ArrayList = TryCast(Me.Grid.DataSource, ArrayList)

        If Not list Is Nothing Then
            list.Add(New FilterConditionRow)
            Me.Grid.Rows.Refresh(RefreshRow.RefreshDisplay, False)
        Else
            list = New ArrayList
            list.Add(New FilterConditionRow)
            Me.Grid.DataSource = list
        End If
    End Sub

    ''' <summary>
    ''' Switching between And and Or changes the joining word in the summary, so the label is
    ''' rebuilt.
    ''' </summary>
    Private Sub andRadioButton_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Me.UpdateConditionLabelText()
    End Sub

    ''' <summary>
    ''' The edit is committed first so the operand being typed is part of the list checked. Only
    ''' Match, DoesNotMatch and Like operands are checked here.
    ''' </summary>
    Private Function ValidateInput() As Boolean
        Me.Grid.PerformAction(UltraGridAction.ExitEditMode, False, False)
        Dim list As ArrayList = TryCast(Me.Grid.DataSource, ArrayList)

        Dim i As Integer
        ' i starts at 0 by VB's default, and it indexes both the list and Grid.Rows, so the two
        ' are kept in the same order.
        While Not list Is Nothing AndAlso i < list.Count
            Dim condition As FilterConditionRow = TryCast(list(i), FilterConditionRow)

            If Not condition Is Nothing AndAlso condition.Operator IsNot Nothing AndAlso TypeOf condition.Operator Is FilterComparisionOperator Then
                Dim oper As FilterComparisionOperator = CType(condition.Operator, FilterComparisionOperator)
                If oper = FilterComparisionOperator.Match OrElse oper = FilterComparisionOperator.DoesNotMatch Then
                    ' validate if the regex string is correct.
                    '
                    Dim invalidRegex As String = If(condition.Operand IsNot Nothing, condition.Operand.ToString(), "")

                    Try
                        ' Building the Regex throws on bad syntax. A Nothing operand also throws
                        ' on ToString and is reported through the same path.
                        Dim re As New Regex(condition.Operand.ToString())
                    Catch regexError As Exception
                        Me.Grid.ClearSelectedCells()
                        ' Selecting the failing operand cell shows the user which row to correct
                        ' before the message appears.
                        Me.Grid.Rows(i).Cells("Operand").Selected = True
                        MessageBox.Show(Me, Infragistics.Shared.SR.GetString("RowFilterRegexError", invalidRegex) & ControlChars.Lf & regexError.Message, Infragistics.Shared.SR.GetString("RowFilterRegexErrorCaption"), MessageBoxButtons.OK, MessageBoxIcon.Error)

                        Return False
                    End Try
                End If

                If oper = FilterComparisionOperator.Like Then
                    ' validate if the pattern string is correct.
                    '
                    Dim invalidPattern As String = If(condition.Operand IsNot Nothing, condition.Operand.ToString(), "")

                    Try
                        ' Dummy call to check if the pattern is in valid
                        ' syntax.
                        '
                        Dim isMatch As Boolean = "testString" Like condition.Operand.ToString()
                    Catch ex As Exception
                        Me.Grid.ClearSelectedCells()
                        Me.Grid.Rows(i).Cells("Operand").Selected = True
                        MessageBox.Show(Me, Infragistics.Shared.SR.GetString("RowFilterPatternError", invalidPattern) & ControlChars.Lf & ex.Message, Infragistics.Shared.SR.GetString("RowFilterPatternCaption"), MessageBoxButtons.OK, MessageBoxIcon.Error)

                        Return False
                    End Try
                End If
            End If

            i += 1
        End While

        Return True
    End Function

    ''' <summary>
    ''' Validates only when closing through OK. A failed check cancels the close and sets the flag
    ''' back to True, so a later close by any other route is not blocked.
    ''' </summary>
    Private Sub CustomRowFiltersDialog_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs)
        ' The validating code lives here rather than in OnGrid_BeforeRowUpdate. The
        ' OnGrid_BeforeRowUpdate was being called by the command manager when processing
        ' user key strokes. And when processing the keystroke the validation that was
        ' done was incorrect as it was done before the cell whose text box (of the
        ' cell's embeddable editor) has had the key processed and hence the cell
        ' didn't have the updated value.
        '
        If Not Me.cancellingDialog Then
            If Not Me.ValidateInput() Then
                Me.cancellingDialog = True
                e.Cancel = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Marks this close as an OK close, so the Closing handler runs ValidateInput.
    ''' </summary>
    Private Sub okButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Me.cancellingDialog = False
    End Sub

    ''' <summary>
    ''' Marks this close as a cancel, so the Closing handler skips validation.
    ''' </summary>
    Private Sub cancelButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Me.cancellingDialog = True
    End Sub

    ''' <summary>
    ''' Deletes the selected rows without a prompt and clears the selection, so Delete is disabled
    ''' until the user selects again.
    ''' </summary>
    Private Sub deleteButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Me.Grid.DeleteSelectedRows(False)
        Me.Grid.ClearSelectedRows()
        Me.RefreshDeleteButtonEnabled()
    End Sub
End Class
