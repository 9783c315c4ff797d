Imports System.ComponentModel
Imports System.Drawing
Imports System.Windows.Forms
Imports Infragistics.Shared

''' <summary>
''' Base class for Windows.Forms UltraDropdownBase
''' </summary>
Public MustInherit Class UltraDropDownBase
    Inherits UltraGridBase
    Implements IFilterableValueList, IValueList, ISelectionManager

#Region "IValueList Members"

    ''' <summary>
    ''' Event that indicated the list has been changed
    ''' </summary>
    <EditorBrowsable(EditorBrowsableState.Advanced)>
    Public Event ListChanged As ValueListChangedEventHandler Implements IValueList.ListChanged

#Region "FireListChanged"
    Friend Sub FireListChanged()
        RaiseEvent ListChanged(Me, New ValueListChangedEventArgs())
    End Sub
#End Region

    ' returns false only when a display member and a different value member are set
    Private ReadOnly Property IValueList_SortByValue As Boolean Implements IValueList.SortByValue
        Get
            ' Example: DisplayMember "Name" with ValueMember "Id" returns False. "Id" for
            ' both, or only one of them set, returns True. The comparison is case-sensitive,
            ' so "id" and "Id" count as different.
            Dim hasDisplayMember As Boolean = Me.DisplayMember IsNot Nothing AndAlso Me.DisplayMember.Length > 0
            Dim hasValueMember As Boolean = Me.ValueMember IsNot Nothing AndAlso Me.ValueMember.Length > 0

            If hasDisplayMember Then
                If hasValueMember AndAlso Not Me.DisplayMember.Equals(Me.ValueMember) Then
                    Return False
                End If
            End If
            ' Otherwise always return true so that we have a sorted autocomplete list
            Return True
        End Get
    End Property

    Private Sub IValueList_MoveNextItemPreviousItem(previous As Boolean) Implements IValueList.MoveNextItemPreviousItem
        ' Exceptions from navigation are swallowed, so a failed move leaves the selection as
        ' it was.
        Try
            ' Take readonly into account.
            If Me.IsReadOnly Then
                Return
            End If

            Dim valueList As IValueList = Me

            ' Get the currently active row
            '
            Dim row As UltraGridRow = Nothing

            If valueList.SelectedItemIndex >= 0 AndAlso
                valueList.SelectedItemIndex < Me.Rows.Count Then
                row = Me.Rows(valueList.SelectedItemIndex)
            End If

            Dim newRow As UltraGridRow = Nothing

            ' With no selection, or a selected index outside Rows, the first visible row is
            ' chosen in either direction.
            If row Is Nothing Then
                newRow = Me.Rows.GetRowAtVisibleIndex(0)
            Else
                newRow = Me.Rows.GetRowAtVisibleIndexOffset(row, If(previous, -1, 1))
            End If

            ' When no neighbour row is returned, the selection is left unchanged.
            If newRow IsNot Nothing Then
                valueList.SelectedItemIndex = newRow.Index
            End If
        Catch ex As Exception
            ' ignore exceptions
        End Try
    End Sub

    ' called when a value list is ready to be viewed
    Private Sub IValueList_Activate(owner As IValueListOwner) Implements IValueList.Activate
        ' if the activate is called for a particular control and that
        ' same control is already the 'owner' then avoid re-entrancy by
        ' simply exiting
        If Me._owner Is owner Then
            Return
        End If

        ' if the owners are different and the existing one has a dropdown
        ' collapse it
        '
        If Me._owner IsNot Nothing AndAlso DirectCast(Me, IValueList).IsDroppedDown Then
            DirectCast(Me, IValueList).CloseUp()
        End If

        Me._owner = owner
    End Sub

    ' called when a value list ends being viewed
    Private Sub IValueList_CloseUp() Implements IValueList.CloseUp
        ' IsDroppedDown is True only with an owner set, so inside this branch the owner's
        ' control is always passed.
        If Me.IsDroppedDown Then
            DropDownManager.CloseDropDown(If(Me._owner IsNot Nothing, Me._owner.Control, Nothing))
        End If

        Return
    End Sub

    ''' <summary>
    ''' A deactivate from any other owner is ignored; only the current owner can close and
    ''' release the list.
    ''' </summary>
    Private Sub IValueList_DeActivate(owner As IValueListOwner) Implements IValueList.DeActivate
        ' if the deactivate is called for a particular control and that
        ' same control is already the 'owner' make the owner null
        '
        If Me._owner Is owner Then
            ' collapse the dropdown list if it is expanded
            '
            If DirectCast(Me, IValueList).IsDroppedDown Then
                DirectCast(Me, IValueList).CloseUp()
            End If

            Me._owner = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Returns a string for the passed in index
    ''' </summary>
    Private Function IValueList_GetText(index As Integer) As String Implements IValueList.GetText
        ' Indices at or past the row count throw, while negative indices return an empty
        ' string below. This check runs before any lazy binding.
        If index >= Me.Rows.Count Then
            Throw New IndexOutOfRangeException(SR.GetString("LE_Exception_273"))
        End If

        ' initialize the value member in case we are hooked up to the first 
        ' column in autofillmode
        '
        Me.InitializeValueMemberIfToFirstColumn()

        ' An empty string is also returned until the list is bound with columns, or when no
        ' display or value member resolves.
        If index < 0 OrElse Me.DisplayMemberResolved Is Nothing OrElse Me.DisplayMemberResolved.Length = 0 OrElse Not Me.IsInitializedWithDataSource Then
            Return String.Empty
        End If

        ' A resolved member that names no column in band zero throws rather than returning
        ' empty.
        Dim column As UltraGridColumn = Me.DisplayLayout.Bands(0).Columns(Me.DisplayMemberResolved)

        If column Is Nothing Then
            Throw New ArgumentException(SR.GetString("LER_Exception_324", Me.DisplayMemberResolved), Me.DisplayMemberResolved)
        End If

        Return Me.Rows(index).GetCellText(column)
    End Function

    ' Called when the selected item is on a PgDn/PgUp
    Private Sub IValueList_ScrollPageUpPageDown(pageUp As Boolean) Implements IValueList.ScrollPageUpPageDown
        ' Take readonly into account.
        If Me.IsReadOnly Then
            Return
        End If

        If Me.DisplayLayout.BandZero Is Nothing Then
            Return
        End If

        ' Paging applies only while the list is shown. IsDroppedDown requires an owner, so
        ' _owner is set when it is notified below.
        If Not Me.IsDroppedDown Then
            Return
        End If

        Dim row As UltraGridRow = Nothing

        ' Use PerformPageUpDownHelper. It handles turning off selection 
        ' if there are no columns.
        '
        row = Me.DisplayLayout.PerformPageUpDownHelper(If(pageUp, UltraGridAction.PageUp, UltraGridAction.PageDown),
            Me.SelectedRow)

        ' The owner is notified only when paging actually reached a different row.
        If row IsNot Nothing AndAlso
            Me.SelectedRow IsNot row Then
            Me.SelectedRow = row
            Me._owner.OnSelectedItemChanged()
            Return
        End If
    End Sub

    ' Called when the last key pressed is an up or a down arrow key on the selected item
    Private Sub IValueList_MoveFirstItemLastItem(last As Boolean) Implements IValueList.MoveFirstItemLastItem
        ' Take readonly into account.
        If Me.IsReadOnly Then
            Return
        End If

        ' Check for zero rows
        '
        If Me.Rows.Count = 0 Then
            Return
        End If

        ' If last is true then bring in the last item
        If last Then
            Me.SelectedRow = Me.Rows.GetLastVisibleRow()
            Return
        End If

        ' Else bring in the first item in view which may not
        ' necessarily be the very first one.
        Me.SelectedRow = Me.Rows.GetFirstVisibleRow()
    End Sub

    Friend Sub InitializeValueMemberIfToFirstColumn()
        ' Binds lazily, only when a data source and a binding context exist but no binding
        ' manager does yet. Otherwise nothing happens.
        If Me.BindingManager Is Nothing AndAlso Me.DataSource IsNot Nothing AndAlso Me.BindingContext IsNot Nothing Then
            Me.DataBind()
        End If
    End Sub

    Friend ReadOnly Property IsInitializedWithDataSource As Boolean
        Get
            ' True only with a binding context and at least one column in band zero. The
            ' lookups use it to tell an unbound list from a misnamed member.
            Return Me.BindingContext IsNot Nothing AndAlso Me.DisplayLayout.Bands(0).Columns.Count > 0
        End Get
    End Property

    ''' <summary>
    ''' Returns the text of the item whose value matches the passed in data value
    ''' </summary>
    Private Function IValueList_GetText(dataValue As Object, ByRef index As Integer) As String Implements IValueList.GetText
        ' Lookup by stored value. The caller's index is tried first as a hint, then rows are
        ' scanned in order and the first match wins, so duplicate values resolve to the lowest
        ' index. On no match, index becomes -1 and Nothing is returned, not an empty string.
        Me.InitializeValueMemberIfToFirstColumn()

        Dim column As UltraGridColumn = Nothing

        If Me.DisplayLayout.Bands(0).Columns.Exists(Me.ValueMemberResolved) Then
            column = Me.DisplayLayout.Bands(0).Columns(Me.ValueMemberResolved)
        End If

        ' A missing value column throws only when a member is named and the list is bound with
        ' columns. Before binding, the lookup falls through to the not-found result.
        If column Is Nothing AndAlso Me.ValueMemberResolved IsNot Nothing AndAlso Me.ValueMemberResolved.Length > 0 AndAlso Me.IsInitializedWithDataSource Then
            Throw New ArgumentException(SR.GetString("LER_Exception_324", Me.ValueMemberResolved), Me.ValueMemberResolved)
        End If

        If column IsNot Nothing Then
            ' check the passed in index first
            If index >= 0 AndAlso index < Me.Rows.Count AndAlso Me.DoesDataValueMatch(Me.Rows(index).GetCellValue(column), dataValue) Then
                Return DirectCast(Me, IValueList).GetText(index)
            End If

            For i As Integer = 0 To Me.Rows.Count - 1
                If Me.DoesDataValueMatch(Me.Rows(i).GetCellValue(column), dataValue) Then
                    index = i
                    Return DirectCast(Me, IValueList).GetText(i)
                End If
            Next
        End If

        index = -1
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns the value for the passed in index
    ''' </summary>
    Private Function IValueList_GetValue(index As Integer) As Object Implements IValueList.GetValue
        ' Same rules as GetText(index): a high index throws, while a negative index or an
        ' unbound list returns Nothing.
        If index >= Me.Rows.Count Then
            Throw New IndexOutOfRangeException(SR.GetString("LE_Exception_273"))
        End If

        Me.InitializeValueMemberIfToFirstColumn()

        If index < 0 OrElse Me.ValueMemberResolved Is Nothing OrElse Me.ValueMemberResolved.Length = 0 OrElse Not Me.IsInitializedWithDataSource Then
            Return Nothing
        End If

        Dim column As UltraGridColumn = Me.DisplayLayout.Bands(0).Columns(Me.ValueMemberResolved)

        If column Is Nothing Then
            Throw New ArgumentException(SR.GetString("LER_Exception_324", Me.ValueMemberResolved), Me.ValueMemberResolved)
        End If

        Return Me.Rows(index).GetCellValue(column)
    End Function

    ''' <summary>
    ''' Returns the value of the item whose text matches the passed in text
    ''' </summary>
    Private Function IValueList_GetValue(text As String, ByRef index As Integer) As Object Implements IValueList.GetValue
        ' Inverse lookup by display text, ignoring case under the current culture. It uses the
        ' same order as the value lookup (hint first, then a scan) and returns -1 and Nothing
        ' on no match. Hidden rows are included.
        Dim column As UltraGridColumn = Nothing

        ' Checked before binding, because DisplayLayout is used from here on.
        If Me.DisplayLayout Is Nothing Then
            index = -1
            Return Nothing
        End If

        Me.InitializeValueMemberIfToFirstColumn()

        If Me.DisplayLayout.Bands(0).Columns.Exists(Me.DisplayMemberResolved) Then
            column = Me.DisplayLayout.Bands(0).Columns(Me.DisplayMemberResolved)
        End If

        If column Is Nothing AndAlso Me.DisplayMemberResolved IsNot Nothing AndAlso Me.DisplayMemberResolved.Length > 0 AndAlso Me.IsInitializedWithDataSource Then
            Throw New ArgumentException(SR.GetString("LER_Exception_324", Me.DisplayMemberResolved), Me.DisplayMemberResolved)
        End If

        If column IsNot Nothing Then
            ' check the passed in index first
            If index >= 0 AndAlso index < Me.Rows.Count AndAlso Me.DoesTextMatch(Me.Rows(index).GetCellText(column), text, False) Then
                Return DirectCast(Me, IValueList).GetValue(index)
            End If

            For i As Integer = 0 To Me.Rows.Count - 1
                If Me.DoesTextMatch(Me.Rows(i).GetCellText(column), text, False) Then
                    index = i
                    Return DirectCast(Me, IValueList).GetValue(i)
                End If
            Next
        End If

        index = -1
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns the value of the item whose text matches, or starts with, the passed in text
    ''' </summary>
    Private Function IValueList_GetValue(text As String, ByRef index As Integer, beginAtIndex As Integer, [partial] As Boolean) As Object Implements IValueList.GetValue
        ' Non-partial requests use the exact lookup, which ignores beginAtIndex and includes
        ' hidden rows.
        If Not [partial] Then
            Return DirectCast(Me, IValueList).GetValue(text, index)
        End If

        Dim column As UltraGridColumn = Nothing

        If Me.DisplayLayout.Bands(0).Columns.Exists(Me.DisplayMemberResolved) Then
            column = Me.DisplayLayout.Bands(0).Columns(Me.DisplayMemberResolved)
        End If

        If column Is Nothing AndAlso Me.DisplayMemberResolved IsNot Nothing AndAlso Me.DisplayMemberResolved.Length > 0 AndAlso Me.IsInitializedWithDataSource Then
            Throw New ArgumentException(SR.GetString("LER_Exception_324", Me.DisplayMemberResolved), Me.DisplayMemberResolved)
        End If

        If Me.Rows.Count <= 0 Then
            index = -1
            Return Nothing
        End If

        ' A beginAtIndex below zero starts at the first row. At or past the row count it
        ' throws, but only after an empty list has already returned -1.
        If beginAtIndex < 0 Then
            beginAtIndex = 0
        End If

        If beginAtIndex >= Me.Rows.Count Then
            Throw New IndexOutOfRangeException(SR.GetString("LE_Exception_277"))
        End If

        ' check the passed in index first
        If index > 0 AndAlso index >= beginAtIndex AndAlso index < Me.Rows.Count Then
            ' partial is always True past the early return, so hidden rows are always skipped
            ' here.
            If Not [partial] OrElse Not Me.Rows(index).HiddenInternal Then
                Dim cellText As String = Me.Rows(index).GetCellText(column)
                ' Prefix test: text "ab" matches "Abc" and "AB", but not "a" or "xab".
                If Me.DoesTextMatch(text, cellText, [partial]) Then
                    Return DirectCast(Me, IValueList).GetValue(index)
                End If
            End If
        End If

        For i As Integer = beginAtIndex To Me.Rows.Count - 1
            If Not [partial] OrElse Not Me.Rows(i).HiddenInternal Then
                Dim cellText As String = Me.Rows(i).GetCellText(column)
                If Me.DoesTextMatch(text, cellText, [partial]) Then
                    index = i
                    Return DirectCast(Me, IValueList).GetValue(i)
                End If
            End If
        Next

        index = -1
        Return Nothing
    End Function

    ''' <summary>
    ''' Comparison ignores case under the current culture. Exact mode compares the whole
    ''' strings. A null partialText never matches, and in prefix mode an empty one does not
    ''' match either. In prefix mode, a partialText longer than fullText fails, equal lengths
    ''' fall back to the exact compare, and a shorter one must match fullText's leading
    ''' characters.
    ''' </summary>
    Private Function DoesTextMatch(partialText As String, fullText As String, [partial] As Boolean) As Boolean
        If partialText Is Nothing OrElse ([partial] AndAlso partialText.Length = 0) Then
            Return False
        End If

        If Not [partial] Then
            Return 0 = String.Compare(partialText, fullText, True, System.Globalization.CultureInfo.CurrentCulture)
        End If

        Dim partialLength As Integer = partialText.Length
        Dim fullLength As Integer = fullText.Length

        If partialLength = fullLength Then
            Return Me.DoesTextMatch(partialText, fullText, False)
        End If

        ' Example: partial "Jo" against "john" compares the first 2 characters, ignoring case,
        ' and matches.
        Return partialLength < fullLength AndAlso 0 = String.Compare(fullText, 0, partialText, 0, partialLength, True, System.Globalization.CultureInfo.CurrentCulture)
    End Function

    Private ReadOnly Property IValueList_IsDroppedDown As Boolean Implements IValueList.IsDroppedDown
        Get
            Return Me.IsDroppedDown
        End Get
    End Property

    ' Resolves the appearance of an item in the dropdown list
    Private Sub IValueList_ResolveItemAppearance(itemIndex As Integer, ByRef appData As AppearanceData,
                                                 ByRef flags As AppearancePropFlags) Implements IValueList.ResolveItemAppearance
        Dim layoutRows As RowsCollection = Me.DisplayLayout.Rows

        ' Bounds are checked against DisplayLayout.Rows. Only rows with their own appearance
        ' change appData and flags.
        If itemIndex < 0 OrElse itemIndex >= layoutRows.Count Then
            Throw New ArgumentOutOfRangeException(SR.GetString("LE_ArgumentOutOfRangeException_278"), SR.GetString("LE_ArgumentOutOfRangeException_364"))
        End If

        Dim row As UltraGridRow = Me.DisplayLayout.Rows(itemIndex)

        If row.HasAppearance Then
            ' get the resolved appearance data
            '
            row.Appearance.MergeData(appData, flags)
        End If

        Return
    End Sub

    ''' <summary>
    ''' Selected item
    ''' </summary>
    Private Property IValueList_SelectedItemIndex As Integer Implements IValueList.SelectedItemIndex
        Get
            ' -1 means no selection; otherwise this is the selected row's Index.
            Return If(Me._selectedRow IsNot Nothing, Me._selectedRow.Index, -1)
        End Get
        Set(value As Integer)
            ' The SelectedItemChangeHelper method promulgates
            ' the selected row change to the grid
            '
            Me.SelectedItemChangeHelper(ComboSelectedItemChangeContext.SelectedIndex, value)
        End Set
    End Property

    ''' <summary>
    ''' Number of items stored in this grid.
    ''' </summary>
    Private ReadOnly Property IValueList_ItemCount As Integer Implements IValueList.ItemCount
        Get
            Return Me.Rows.Count
        End Get
    End Property

    ''' <summary>
    ''' Drops the dropdown below the specified rect
    ''' </summary>
    ''' <param name="editAreaInScreenCoords">The area reserved below or above which to display the dropdown. This area is typically the screen coordinates of the cell where the dropdown is being used (in case of grid it would be the edit area of the cell in the grid).</param>
    ''' <param name="index">The current index of the item that is to be displayed as selected in the dropdown.</param>
    ''' <param name="text">The current text of the item that is to be displayed as selected in the dropdown.</param>
    ''' <returns></returns>
    Private Function IValueList_DropDown(editAreaInScreenCoords As Rectangle, index As Integer, text As String) As Boolean Implements IValueList.DropDown
        ' A True result from FireBeforeDropDown cancels the drop down: nothing is shown, no
        ' state changes, and False is returned.
        If Me.FireBeforeDropDown() Then
            Return False
        End If

        ' initialize the value member in case we are hooked up to the first 
        ' column in autofillmode
        '
        Me.InitializeValueMemberIfToFirstColumn()

        Me.ResetFirstDrawFlag()

        ' Marks that this drop down passed the BeforeDropDown check. OnCloseUp fires
        ' AfterCloseUp only while this is set and then clears it, so each drop down gets one
        ' AfterCloseUp.
        Me.dropdownEventFired = True

        Dim inttf As IValueList = Me

        If inttf IsNot Nothing Then
            ' if the text matches an item then set the matching
            ' item index in the value list. If there is no match
            ' set the selected one to -1
            '
            If inttf.GetValue(text, index) IsNot Nothing Then
                inttf.SelectedItemIndex = index
            Else
                inttf.SelectedItemIndex = -1
            End If
        End If

        Me.ControlForGridDisplay.Font = Me.Font
        ' Kept so ReCalculateDropDownSize can size again against the same edit area.
        Me.lastEditAreaInScreenCoords = editAreaInScreenCoords

        Dim needsScrollBar As Boolean = False
        ' Two-pass sizing. The first call decides which scrollbars appear. If adding one
        ' changed the other dimension, the second call measures again, keeping the scrollbar
        ' flags the first pass chose.
        Dim dropdownListSize As Size = Me.CalculateDropDownSize(editAreaInScreenCoords, True, needsScrollBar)

        If needsScrollBar Then
            dropdownListSize = Me.CalculateDropDownSize(editAreaInScreenCoords, False, needsScrollBar)
        End If

        ' Example: a 120 px list under a 200 px cell gives doesntFit = True and the location
        ' (Right, Bottom) of the cell.
        Dim doesntFit As Boolean = dropdownListSize.Width < editAreaInScreenCoords.Width

        ' If the dropdown is narrower than the edit area, position it 
        ' from the right edge of the edit area instead of the left edge.
        Dim dropDownLocation As Point

        If doesntFit Then
            dropDownLocation = New Point(editAreaInScreenCoords.Right, editAreaInScreenCoords.Bottom)
        Else
            dropDownLocation = New Point(editAreaInScreenCoords.Left, editAreaInScreenCoords.Bottom)
        End If

        ' Activate must have set the owner before DropDown is called.
        DropDownManager.DropDown(Me._owner.Control, Me.ControlForGridDisplay, Me._owner.EditControl, New EventHandler(AddressOf Me.OnCloseUp),
            editAreaInScreenCoords, dropdownListSize, dropDownLocation, doesntFit)

        If Me.DisplayLayout IsNot Nothing Then
            Me.DisplayLayout.GetUIElement(True, True)
        End If

        ' We want to select the current item again here, because the current
        ' item is not accurate yet until the UIElements have been created.
        If inttf IsNot Nothing Then
            Try
                ' Operate within a BeginUpdate/EndUpdate
                ' block so that delayed processing can occur
                '
                Me.BeginUpdate()

                ' if the text matches an item then set the matching
                ' item index in the value list. If there is no match
                ' set the selected one to -1
                '
                If inttf.GetValue(text, index) IsNot Nothing Then
                    inttf.SelectedItemIndex = index
                Else
                    inttf.SelectedItemIndex = -1
                End If

                ' When dropping down the list make sure the selected
                ' row is scrolled into view
                '
                Me.ScrollSelectedRowIntoView(True)
            Finally
                ' End update cycle to process delayed actions
                '
                Me.EndUpdate()
            End Try
        End If

        Me.FireAfterDropDown()

        Return True
    End Function

    ''' <summary>
    ''' Determine if the value list should display the text portion of the item
    ''' </summary>
    Private ReadOnly Property IValueList_ShouldDisplayText As Boolean Implements IValueList.ShouldDisplayText
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' Determine if the value list should display the image portion of the item
    ''' </summary>
    Private ReadOnly Property IValueList_ShouldDisplayImage As Boolean Implements IValueList.ShouldDisplayImage
        Get
            Return True
        End Get
    End Property

#End Region ' IValueList Members

#Region "IFilterableValueList Members"

    Private Function IFilterableValueList_IsItemVisible(index As Integer) As Boolean Implements IFilterableValueList.IsItemVisible
        ' Visibility follows HiddenResolved. Indices at or past the row count throw.
        If index >= Me.Rows.Count Then
            Throw New IndexOutOfRangeException(SR.GetString("LE_Exception_273"))
        End If

        Return Not Me.Rows(index).HiddenResolved
    End Function

#End Region ' IFilterableValueList Members

#Region "ISelectionManager Members"

    Private Function ISelectionManager_ActivateItem(item As ISelectableItem) As Boolean Implements ISelectionManager.ActivateItem
        ' A header click sets a flag that keeps the list open through the next mouse up and
        ' stops drag scrolling. It returns False without touching the active row.
        If TypeOf item Is Infragistics.Win.UltraWinGrid.ColumnHeader Then
            ' Set a flag that indicates we clicked on the column header
            ' because we shouldn't close up the dropdown in this case.
            '
            Me.clickedOnColumnHeader = True
            Return False
        End If

        ' If it's read-only, then treat the click as having happened on the 
        ' selected row. Do not allow changing of the selected row.
        ' 
        If Me.IsReadOnly Then
            Return True
        End If

        Dim row As UltraGridRow = TryCast(item, UltraGridRow)

        ' The clicked item is not selected here. It becomes the active row
        ' and gets selected when the dropdown closes up after the mouse up.
        '
        Me.ActiveRow = row
        ' If the ActiveRow assignment did not take, True is returned and nothing else changes.
        If Me.ActiveRow IsNot row Then
            Return True
        End If

        Return False
    End Function

    Private Sub ISelectionManager_ClearInitialSelection() Implements ISelectionManager.ClearInitialSelection
    End Sub

    Private Sub ISelectionManager_DoDragScrollHorizontal(timerInterval As Integer) Implements ISelectionManager.DoDragScrollHorizontal
        ' Pass in a dummy Point object since ContinueScrolling
        ' initializes the parameter with the mouse position.
        Dim p As New Point(0, 0)
        If Me.ContinueScrolling(p) Then
            Me.ActiveColScrollRegion.DoDragScroll(p, timerInterval)
        End If
    End Sub

    Private Function ISelectionManager_DoesDragNeedScrollHorizontal(mouseLoc As Point, ByRef timerInterval As Integer) As Boolean Implements ISelectionManager.DoesDragNeedScrollHorizontal
        If Me.clickedOnColumnHeader Then
            Return False
        End If

        Return Me.ActiveColScrollRegion.DoesDragNeedScroll(mouseLoc, timerInterval)
    End Function

    Private Function ISelectionManager_DoesDragNeedScrollVertical(mouseLoc As Point, ByRef timerInterval As Integer) As Boolean Implements ISelectionManager.DoesDragNeedScrollVertical
        If Me.clickedOnColumnHeader Then
            Return False
        End If

        Return Me.ActiveRowScrollRegion.DoesDragNeedScroll(mouseLoc, timerInterval)
    End Function

    Private Sub ISelectionManager_DoDragScrollVertical(timerInterval As Integer) Implements ISelectionManager.DoDragScrollVertical
        ' Pass in a dummy Point object since ContinueScrolling
        ' initializes the parameter with the mouse position.
        Dim p As New Point(0, 0)
        If Me.ContinueScrolling(p) Then
            Me.ActiveRowScrollRegion.DoDragScroll(p, timerInterval)
        End If
    End Sub

    Private Sub ISelectionManager_EnterSnakingMode(item As ISelectableItem) Implements ISelectionManager.EnterSnakingMode
    End Sub

    Private Function ISelectionManager_GetControl() As System.Windows.Forms.Control Implements ISelectionManager.GetControl
        Return Me.ControlForGridDisplay
    End Function

    Private Function ISelectionManager_GetPivotItem(item As ISelectableItem) As ISelectableItem Implements ISelectionManager.GetPivotItem
        Return Nothing
    End Function

    Private Function ISelectionManager_GetSelectionStrategy(item As ISelectableItem) As ISelectionStrategy Implements ISelectionManager.GetSelectionStrategy
        ' Only rows can be selected, one at a time; headers and other items get no selection.
        If Not TypeOf item Is UltraGridRow Then
            Return New SelectionStrategyNone(Me)
        End If

        Return New SelectionStrategySingle(Me)
    End Function

    Private Function ISelectionManager_IsItemSelectableWithCurrentSelection(item As ISelectableItem) As Boolean Implements ISelectionManager.IsItemSelectableWithCurrentSelection
        Return True
    End Function

    Private Function ISelectionManager_IsMaxSelectedItemsExceeded(item As ISelectableItem) As Boolean Implements ISelectionManager.IsMaxSelectedItemsExceeded
        Return False
    End Function

    Private Function ISelectionManager_ItemNearestPoint(point As Point, lastItem As ISelectableItem) As ISelectableItem Implements ISelectionManager.ItemNearestPoint
        If lastItem Is Nothing Then
            Return Nothing
        End If

        Dim lastItemType As Type = lastItem.GetType()

        Dim nearestRow As New VisibleRow(Me.ActiveRowScrollRegion)
        Dim nearestHeader As New VisibleHeader(Me.ActiveColScrollRegion)

        ' Cells and rows both look up the nearest row in the same band, but only row types are
        ' replaced by it below; a cell returns itself.
        If GridUtils.IsObjectOfType(lastItemType, GetType(UltraGridRow)) OrElse
            GridUtils.IsObjectOfType(lastItemType, GetType(UltraGridCell)) Then
            If Me.ActiveRowScrollRegion Is Nothing Then
                Return lastItem
            End If
            nearestRow = Me.ActiveRowScrollRegion.GetNearestSameBandRow(point, DirectCast(lastItem, GridItemBase))
        End If

        If lastItemType Is GetType(UltraGridRow) OrElse lastItemType.IsSubclassOf(GetType(UltraGridRow)) Then
            If nearestRow Is Nothing Then
                Return lastItem
            Else
                Return nearestRow.Row
            End If
        End If

        Return lastItem
    End Function

    Private Sub ISelectionManager_OnDragEnd(cancelled As Boolean) Implements ISelectionManager.OnDragEnd
    End Sub

    Private Sub ISelectionManager_OnDragMove(ByRef msginfo As MouseMessageInfo) Implements ISelectionManager.OnDragMove
    End Sub

    Private Function ISelectionManager_OnDragStart(item As ISelectableItem, mousePosition As Point) As Boolean Implements ISelectionManager.OnDragStart
        If TypeOf item Is ColumnHeader Then
            Return True
        End If

        Return False
    End Function

    Private Sub ISelectionManager_OnMouseUp(ByRef msginfo As MouseMessageInfo) Implements ISelectionManager.OnMouseUp
        ' Don't close the dropdown up if we have clicked on a column header.
        ' That means that if the user clicked on the scrollbar of the 
        ' dropdown they will still be able to drag the mouse to one of the visible rows
        ' of the dropdown and have it be selected.
        ' 
        If Not Me.clickedOnColumnHeader Then
            DirectCast(Me, IValueList).CloseUp()
        End If

        Me.clickedOnColumnHeader = False
    End Sub

    Private Function ISelectionManager_SelectItem(item As ISelectableItem, clearExistingSelection As Boolean) As Boolean Implements ISelectionManager.SelectItem
        ' if the same row has been selected then avoid 
        ' re-entrancy issues by not making the call.
        '
        If Me.SelectedRow Is TryCast(item, UltraGridRow) Then
            Return False
        End If

        Me.SelectedRow = TryCast(item, UltraGridRow)

        Return False
    End Function

    Private Function ISelectionManager_SelectRange(item As ISelectableItem, clearExistingSelection As Boolean) As Boolean Implements ISelectionManager.SelectRange
        Return False
    End Function

    Private Sub ISelectionManager_SetInitialSelection(item As ISelectableItem) Implements ISelectionManager.SetInitialSelection
    End Sub

    Private Sub ISelectionManager_SetPivotItem(item As ISelectableItem, IsRangeSelect As Boolean) Implements ISelectionManager.SetPivotItem
    End Sub

    Private Sub ISelectionManager_TranslateItem(ByRef item As ISelectableItem) Implements ISelectionManager.TranslateItem
        ' Cells are mapped to their row, so selection always works on whole rows.
        Dim cell As UltraGridCell = TryCast(item, UltraGridCell)
        If cell IsNot Nothing Then
            item = cell.Row
        End If
    End Sub

    Private Function ISelectionManager_UnselectItem(item As ISelectableItem, clearExistingSelection As Boolean) As Boolean Implements ISelectionManager.UnselectItem
        ' Do NOT notify since a row unselected with the control/shift/etc modifier
        ' key is ignored in our case since we only allow one selection.
        '
        Return False
    End Function

    Private Function ISelectionManager_UnselectRange(item As ISelectableItem, clearExistingSelection As Boolean) As Boolean Implements ISelectionManager.UnselectRange
        Return False
    End Function

#End Region ' ISelectionManager Members

#Region "Private Variables"

    Friend _selectedRow As UltraGridRow

    Private _displayMember As String = String.Empty
    Private _dropDownWidth As Integer = -1
    Private _maxDropDownItems As Integer = 8
    Private _minDropDownItems As Integer = 1
    Private _valueMember As String = String.Empty

    Private _owner As IValueListOwner = Nothing

    Private _mouseDown As Boolean = False
    Private dropdownEventFired As Boolean = False

    Private clickedOnColumnHeader As Boolean = False

    Private toolTip As ToolTip = Nothing

    Private _includeVerticalScrollbar As Boolean = False
    Private _includeHorizontalScrollbar As Boolean = False

    Private lastEditAreaInScreenCoords As Rectangle = Rectangle.Empty

#End Region ' Private Variables

#Region "Public Methods"

    ''' <summary>
    ''' Constructor function
    ''' </summary>
    Protected Sub New()
        MyBase.New()
    End Sub

#End Region ' Public Methods

#Region "Friend Methods"

    Friend ReadOnly Property Owner As IValueListOwner
        Get
            Return Me._owner
        End Get
    End Property

    Friend Property IsMouseDown As Boolean
        Get
            Return _mouseDown
        End Get
        Set(value As Boolean)
            If _mouseDown <> value Then
                _mouseDown = value
            End If
        End Set
    End Property

    Friend ReadOnly Property IncludeVerticalScrollbar As Boolean
        Get
            Return Me._includeVerticalScrollbar
        End Get
    End Property

    Friend ReadOnly Property IncludeHorizontalScrollbar As Boolean
        Get
            Return Me._includeHorizontalScrollbar
        End Get
    End Property

    ' Dropdown in an ultragrid should be resizable. It should not be fixed
    ' based upon how it was sized at the time of being dropped down.
    ' Added ability to recalculate and resize the dropdown.
    '
    Friend Sub ReCalculateDropDownSize()
        ' Only the scrollbar flags are refreshed by this call; the size it returns is not
        ' applied here.
        If Not Me.IsDroppedDown Then
            Return
        End If

        Dim tmpNeedsScrollBarTmp As Boolean = False

        Me.CalculateDropDownSize(Me.lastEditAreaInScreenCoords, True, tmpNeedsScrollBarTmp)
    End Sub

    ' Calculates the size of the dropdown. The width is computed from the visible
    ' columns. If the computed width does not fit, a scrollbar is required even though
    ' it didn't appear initially. In that case the isRecalcRequired flag is set to true
    ' indicating that the caller should recalculate the dropdown size.
    '
    Private Function CalculateDropDownSize(editAreaInScreenCoords As Rectangle, determineScrollBarVisibility As Boolean, ByRef isRecalcRequired As Boolean) As Size
        ' Computes the popup size in pixels. Width: a DropDownWidth above 0 is used as is, 0
        ' takes this control's own Width, and the default -1 adds up the band's column extent,
        ' a vertical scrollbar if included, and two outer borders. For example, 300 + 17 + 2 *
        ' 1 = 319. Height: the measured rows plus headers, outer borders and an optional
        ' horizontal scrollbar, capped at the larger free space below or above the edit area.
        ' isRecalcRequired is only ever set to True here, never cleared, so the caller must
        ' start it at False.
        Me.DisplayLayout.ColScrollRegions.DirtyMetrics()

        Dim clientRect As Rectangle = Rectangle.Empty

        If Not Me.IsDroppedDown Then
            clientRect = Infragistics.Win.UIElement.GetDeskTopWorkArea(editAreaInScreenCoords)
        Else
            ' Get the screen rect that the dropdown has to fit in.
            ' 
            clientRect = DropDownManager.GetDropDownScreenRect(Me._owner.Control)
        End If

        ' Use the larger of the available heights below and above the edit area
        ' 
        Dim clientHeightAtPosition As Integer = Math.Max(
            clientRect.Bottom - editAreaInScreenCoords.Bottom, editAreaInScreenCoords.Top - clientRect.Top)

        Dim dropdownListSize As New Size(0, 0)

        ' Determine the inclusion of the scrollbars first
        '
        If determineScrollBarVisibility Then
            ' The scrollbar flags are reset and decided only in the first pass. The second
            ' pass reuses them, so it measures against the same scrollbar choices.
            Me._includeVerticalScrollbar = False
            Me._includeHorizontalScrollbar = False

            Select Case Me.DisplayLayout.Scrollbars
                Case Scrollbars.Vertical, Scrollbars.Both
                    Me._includeVerticalScrollbar = True
            End Select

            Select Case Me.DisplayLayout.Scrollbars
                Case Scrollbars.Horizontal, Scrollbars.Both
                    Me._includeHorizontalScrollbar = True
            End Select
        End If

        ' Get a count of the current items and account for the
        ' max and min dropdown items properties
        '
        Dim numVisibleItems As Integer = DirectCast(Me, IValueList).ItemCount
        ' Worked example: 20 items with MaxDropDownItems 8 give 8. 0 items with
        ' MinDropDownItems 1 still give 1, so an empty list reserves one row of height.
        numVisibleItems = Math.Min(numVisibleItems, Me.MaxDropDownItems)
        numVisibleItems = Math.Max(numVisibleItems, Me.MinDropDownItems)

        ' we had originally turned off the vertical scrollbar but now we need to re-include 
        ' it since now we need it
        If DirectCast(Me, IValueList).ItemCount > numVisibleItems Then
            ' Only Automatic turns the vertical scrollbar on here. Vertical and Both already
            ' did so above, while None or Horizontal keep it off even when rows are cut off.
            If Me.DisplayLayout.Scrollbars = Scrollbars.Automatic Then
                If determineScrollBarVisibility Then
                    Me._includeVerticalScrollbar = True
                End If
            End If
        End If

        ' Initialize metrics on col scroll region just before
        ' getting the extent to calculate the width
        '
        Me.DisplayLayout.ColScrollRegions.InitializeMetrics()

        Dim columnsWidth As Integer = Me.DisplayLayout.Bands(0).Header.OverallExtent

        If Me._includeVerticalScrollbar Then
            columnsWidth += SystemInformation.VerticalScrollBarWidth
        End If

        ' Add room for the line around the dropdown.  (assume
        ' that it is outside the scrollbar)
        columnsWidth += 2 * Me.DisplayLayout.GetBorderThickness(Me.DisplayLayout.BorderStyleResolved)

        ' Branch order matters: 0 is a real setting meaning as wide as this control, so only
        ' negative values autosize.
        If Me.DropDownWidth > 0 Then
            dropdownListSize.Width = Me.DropDownWidth
        ElseIf Me.DropDownWidth = 0 Then
            dropdownListSize.Width = Me.Width
        Else
            dropdownListSize.Width = columnsWidth
            ' If there are no columns, then the width is 0 or 2 meaning that
            ' it is very small. In those cases make the dropdown width as large
            ' as the combo editor width.
            ' 
            If columnsWidth <= 4 AndAlso TypeOf Me Is UltraCombo Then
                dropdownListSize.Width = Me.Width
            End If
        End If

        ' make sure that the dropdown width is no wider than the available
        ' space
        If dropdownListSize.Width > clientRect.Width Then
            dropdownListSize.Width = clientRect.Width
        End If

        ' Autosized columns that were cut to fit the screen need a horizontal scrollbar, which
        ' changes the height, so a second pass is requested.
        If determineScrollBarVisibility AndAlso
            Me.DisplayLayout.Scrollbars = Scrollbars.Automatic AndAlso
            dropdownListSize.Width < columnsWidth Then
            Me._includeHorizontalScrollbar = True
            isRecalcRequired = True
        End If

        ' Determine the row spacing here. The row height is later needed
        ' for figuring out the total visible rows we can display to the user.
        '
        Dim visibleRowHeight As Integer = 0
        Dim firstVisibleRowHasNoSpacing As Boolean = True
        Dim rowBorderStyle As UIElementBorderStyle = Me.DisplayLayout.Bands(0).BorderStyleRowResolved
        Dim borderThickness As Integer = Me.DisplayLayout.GetBorderThickness(rowBorderStyle)
        Dim rowsDisplayed As Integer = 0

        Dim prevVisibleRow As UltraGridRow = Nothing

        ' Use SelectedItemIndex on the value list which returns the index from 
        ' the selected row.
        ' 
        Dim startIndex As Integer = DirectCast(Me, IValueList).SelectedItemIndex

        ' The selected index is clamped into range: -1 becomes 0, and 30 with 20 rows becomes
        ' 19. With no rows it stays 0, and the measuring loop below does nothing.
        If startIndex < 0 Then
            startIndex = 0
        ElseIf startIndex >= Me.Rows.Count Then
            startIndex = Math.Max(0, Me.Rows.Count - 1)
        End If

        If startIndex >= 0 AndAlso startIndex < Me.Rows.Count Then
            Dim selRow As UltraGridRow = Me.Rows(startIndex)
            Dim visInd As Integer = selRow.VisibleIndex
            ' A hidden selected row has no visible index. Measurement then starts from the
            ' next visible row, or from the previous one when none follows.
            If visInd < 0 Then
                If selRow.ParentCollection IsNot Nothing Then
                    Dim tmp As UltraGridRow = selRow.ParentCollection.GetRowAtVisibleIndexOffset(selRow, 1)
                    If tmp IsNot Nothing Then
                        selRow = tmp
                    Else
                        selRow = selRow.ParentCollection.GetRowAtVisibleIndexOffset(selRow, -1)
                    End If
                End If

                If selRow IsNot Nothing Then
                    visInd = selRow.VisibleIndex
                End If
            End If

            ' If the selected row is near the end of the rows collection then display the dropdown list
            ' such that it displays all the rows instead of only a half displayed row at the end.
            ' 
            If Me.Rows.VisibleRowCount - visInd < numVisibleItems Then
                selRow = Me.Rows.GetRowAtVisibleIndex(Math.Max(0, Me.Rows.VisibleRowCount - numVisibleItems))
                startIndex = If(selRow IsNot Nothing, selRow.Index, Me.Rows.Count - numVisibleItems)
            End If
        End If

        ' Total up the actual visible height of the rows shown in the dropdown
        ' list so that we can shrink structured combos. Hidden rows are neither
        ' counted nor included in the height.
        '
        Dim i As Integer = startIndex
        While i < Me.Rows.Count AndAlso rowsDisplayed < numVisibleItems
            Dim row As UltraGridRow = Me.Rows(i)

            ' Rows are measured from the start index, skipping hidden ones, until
            ' numVisibleItems rows are counted. The height therefore follows the real rows
            ' rather than a fixed row height.
            If Not row.HiddenResolved Then
                visibleRowHeight += row.TotalHeight

                If prevVisibleRow IsNot Nothing Then
                    ' Adjacent rows with no spacing between them share one border line when
                    ' the style allows merging, so one border thickness is taken off per such
                    ' pair. Three rows of 20 px with a border of 1 give 60 - 2 = 58.
                    If prevVisibleRow.RowSpacingAfterResolved <= 0 AndAlso
                        row.RowSpacingBeforeResolved <= 0 AndAlso
                        Me.DisplayLayout.CanMergeAdjacentBorders(rowBorderStyle) Then
                        visibleRowHeight -= borderThickness
                    End If
                ElseIf row.RowSpacingBeforeResolved > 0 Then
                    ' Only the first measured row's spacing-before affects this flag, and the
                    ' flag changes the header height requested below.
                    firstVisibleRowHasNoSpacing = False
                End If

                prevVisibleRow = row
                rowsDisplayed += 1
            End If

            i += 1
        End While

        ' make sure the visible row height is greater then zero 
        ' in case there aren't any bands with columns or no bands at all
        '
        If visibleRowHeight <= 0 Then
            ' Fallback estimate from the band's row height. With 8 items and a border of 1,
            ' merged borders add 1 * (1 + 8) = 9 px, and unmerged borders add 2 * 1 * 8 = 16
            ' px.
            visibleRowHeight = numVisibleItems *
                Me.DisplayLayout.Bands(0).RowHeightResolved

            ' Add room for each row's borders
            ' 
            If Me.DisplayLayout.CanMergeAdjacentBorders(rowBorderStyle) AndAlso
                 Me.DisplayLayout.Bands(0).RowSpacingBeforeDefault < 1 AndAlso
                 Me.DisplayLayout.Bands(0).RowSpacingAfterDefault < 1 Then
                visibleRowHeight += borderThickness * (1 + numVisibleItems)
            Else
                visibleRowHeight += 2 * borderThickness * numVisibleItems
            End If
        End If

        ' Add the col headings for first row of the structured combo
        '
        If Me.DisplayLayout.Bands(0).Columns IsNot Nothing AndAlso
             Me.DisplayLayout.Bands(0).Columns.Count > 0 Then
            ' Header height is added only when band zero has columns.
            visibleRowHeight += Me.DisplayLayout.Bands(0).GetTotalHeaderHeight(Not firstVisibleRowHasNoSpacing)
        End If

        dropdownListSize.Height = visibleRowHeight
        dropdownListSize.Height += 2 * Me.DisplayLayout.GetBorderThickness(Me.DisplayLayout.BorderStyleResolved)

        If Me._includeHorizontalScrollbar Then
            dropdownListSize.Height += SystemInformation.HorizontalScrollBarHeight
        End If

        ' When too tall, the height is cut to the free space. In the first pass under
        ' Automatic, the missing vertical scrollbar is added, widening the list by its width.
        ' If that overflows the available width, the list is clamped and a horizontal
        ' scrollbar is added as well. Either case asks the caller for a second pass.
        If dropdownListSize.Height > clientHeightAtPosition Then
            dropdownListSize.Height = clientHeightAtPosition

            ' If the height is too small we need to add a vertical scrollbar,
            ' so the dropdown width has to be recalculated
            ' if the scrollbar isn't already included.
            If Me.DisplayLayout.Scrollbars = Scrollbars.Automatic AndAlso
                Not Me._includeVerticalScrollbar Then
                If determineScrollBarVisibility Then
                    dropdownListSize.Width += SystemInformation.VerticalScrollBarWidth
                    Me._includeVerticalScrollbar = True
                    isRecalcRequired = True
                    If dropdownListSize.Width > clientRect.Width Then
                        dropdownListSize.Width = clientRect.Width
                        Me._includeHorizontalScrollbar = True
                    End If
                End If
            End If
        End If

        Return dropdownListSize
    End Function

#End Region ' Friend Methods

#Region "Public Properties"

    ''' <summary>
    ''' Specifies the DisplayMember. This property returns the actual bound member and the value assigned is stripped and validated, it returns String.Empty if a data member not assigned. The resolved DisplayMember can be obtained from the DisplayMemberResolved property.
    ''' </summary>
    <LocalizedDescription("LD_UltraDropDownBase_P_DisplayMember")>
    <LocalizedCategory("LC_Data")>
    <DefaultValue(CType(Nothing, String))>
    <Editor("System.Windows.Forms.Design.DataMemberFieldEditor, System.Design", "System.Drawing.Design.UITypeEditor, System.Drawing")>
    Public Property DisplayMember As String
        Get
            Return Me._displayMember
        End Get
        Set(value As String)
            Dim strippedMember As String = Me.StripMember(value)

            If Me._displayMember <> strippedMember Then
                Me._displayMember = strippedMember
            End If

            ' Notifies even when the member did not change, unlike ValueMember, which notifies
            ' only on a change.
            Me.NotifyPropChange(PropertyIds.DisplayMember)
        End Set
    End Property

    ''' <summary>
    ''' Returns the DisplayMember resolved for use. If a DisplayMember is not specified, returns the ValueMember. (Read-only).
    ''' </summary>
    <Browsable(False)>
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
    Public ReadOnly Property DisplayMemberResolved As String
        Get
            ' Falls back to ValueMemberResolved, which falls back to the first column's key.
            ' With neither member set, display and value therefore resolve to the same column.
            If Me._displayMember IsNot Nothing AndAlso Me._displayMember.Length > 0 Then
                Return Me._displayMember
            End If

            Return Me.ValueMemberResolved
        End Get
    End Property

    ''' <summary>
    ''' Returns true if DisplayMember is not empty
    ''' </summary>
    Protected Function ShouldSerializeDisplayMember() As Boolean
        Return Me._displayMember <> String.Empty
    End Function

    ''' <summary>
    ''' Resets DisplayMember to String.Empty
    ''' </summary>
    Public Sub ResetDisplayMember()
        Me._displayMember = String.Empty
    End Sub

    ''' <summary>
    ''' True if the User has requested a tooltip
    ''' </summary>
    Friend ReadOnly Property HasTooltipTool As Boolean
        Get
            Return Me.toolTip IsNot Nothing
        End Get
    End Property

    ''' <summary>
    ''' Accessor for CoreTooltip
    ''' </summary>
    Protected Friend Overrides ReadOnly Property TooltipTool As ToolTip
        Get
            ' No tooltip is created at design time. Otherwise a single instance is created on
            ' first use and released in Dispose.
            If Me.DesignMode Then
                Return Nothing
            End If

            If Me.toolTip Is Nothing Then
                Me.toolTip = New ToolTip(Me)
            End If

            Return Me.toolTip
        End Get
    End Property

    ''' <summary>
    ''' Specifies the dropdown width
    ''' </summary>
    <LocalizedCategory("LC_Behavior")>
    <LocalizedDescription("LD_UltraDropDownBase_P_DropDownWidth")>
    Public Property DropDownWidth As Integer
        Get
            Return Me._dropDownWidth
        End Get
        Set(value As Integer)
            If Me._dropDownWidth <> value Then
                Me._dropDownWidth = value

                Me.NotifyPropChange(PropertyIds.DropDownWidth)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Returns true if dropDownWidth field is not equal to -1
    ''' </summary>
    Protected Function ShouldSerializeDropDownWidth() As Boolean
        Return Me._dropDownWidth <> -1
    End Function

    ''' <summary>
    ''' Resets the dropdown width to Autosize
    ''' </summary>
    Public Sub ResetDropDownWidth()
        Me._dropDownWidth = -1
    End Sub

    ''' <summary>
    ''' Specifies the maximum dropdown items
    ''' </summary>
    <LocalizedCategory("LC_Behavior")>
    <LocalizedDescription("LD_UltraDropDownBase_P_MaxDropDownItems")>
    Public Property MaxDropDownItems As Integer
        Get
            Return Me._maxDropDownItems
        End Get
        Set(value As Integer)
            If Me._maxDropDownItems <> value Then
                ' Zero is rejected, and so is any value below the current minimum.
                If value = 0 Then
                    Throw New ArgumentOutOfRangeException(SR.GetString("LE_ArgumentOutOfRangeException_281"), SR.GetString("LE_ArgumentOutOfRangeException_365"))
                End If

                ' Order matters when changing both limits. From the defaults 1 and 8, reaching
                ' Min 10 and Max 12 requires setting Max first, since Min 10 above Max 8 is
                ' rejected. Lowering both requires setting Min first.
                If value >= Me._minDropDownItems Then
                    Me._maxDropDownItems = value
                Else
                    Throw New ArgumentOutOfRangeException(SR.GetString("LE_ArgumentOutOfRangeException_281"), SR.GetString("LE_ArgumentOutOfRangeException_283"))
                End If

                Me.NotifyPropChange(PropertyIds.MaxDropDownItems)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Returns true if the maximum dropdown item is not equal to default
    ''' </summary>
    Protected Function ShouldSerializeMaxDropDownItems() As Boolean
        Return Me._maxDropDownItems <> 8
    End Function

    ''' <summary>
    ''' Resets the maximum dropdown items to 8
    ''' </summary>
    Public Sub ResetMaxDropDownItems()
        Me._maxDropDownItems = 8
    End Sub

    ''' <summary>
    ''' Specifies the minimum dropdown item
    ''' </summary>
    <LocalizedDescription("LD_UltraDropDownBase_P_MinDropDownItems")>
    <LocalizedCategory("LC_Behavior")>
    Public Property MinDropDownItems As Integer
        Get
            Return Me._minDropDownItems
        End Get
        Set(value As Integer)
            If Me._minDropDownItems <> value Then
                ' 0 is allowed here, but the minimum may never exceed MaxDropDownItems.
                If value < 0 Then
                    Throw New ArgumentOutOfRangeException(SR.GetString("LE_ArgumentOutOfRangeException_284"), SR.GetString("LE_ArgumentOutOfRangeException_366"))
                End If

                If value <= Me._maxDropDownItems Then
                    Me._minDropDownItems = value
                Else
                    Throw New ArgumentOutOfRangeException(SR.GetString("LE_ArgumentOutOfRangeException_284"), SR.GetString("LE_ArgumentOutOfRangeException_286"))
                End If

                Me.NotifyPropChange(PropertyIds.MinDropDownItems)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Determines whether the minimum dropdown items is equal to the default dropdown item
    ''' </summary>
    ''' <returns>True if the minimum dropdown item is not equal to the default dropdown items</returns>
    Protected Function ShouldSerializeMinDropDownItems() As Boolean
        Return Me._minDropDownItems <> 1
    End Function

    ''' <summary>
    ''' Resets the Minimum dropdown items to the default items (=1)
    ''' </summary>
    Public Sub ResetMinDropDownItems()
        Me._minDropDownItems = 1
    End Sub

    ''' <summary>
    ''' Gets or sets the currently selected row.
    ''' </summary>
    <Browsable(False)>
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
    Public Property SelectedRow As UltraGridRow
        Get
            Return Me._selectedRow
        End Get
        Set(value As UltraGridRow)
            Me.SelectedItemChangeHelper(ComboSelectedItemChangeContext.SelectedRow, value)
        End Set
    End Property

    ''' <summary>
    ''' returns true if the dropdown  list is active
    ''' </summary>
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
    <Browsable(False)>
    Public ReadOnly Property IsDroppedDown As Boolean
        Get
            ' True only while an owner with a control is registered and DropDownManager
            ' reports that control's dropdown open.
            Return Me._owner IsNot Nothing AndAlso Me._owner.Control IsNot Nothing AndAlso
                DropDownManager.IsDroppedDown(Me._owner.Control)
        End Get
    End Property

    ''' <summary>
    ''' Specifies the ValueMember. This property returns the actual bound member and the value assigned is stripped and validated, it returns String.Empty if a data member not assigned. The resolved ValueMember can be obtained from the ValueMemberResolved property.
    ''' </summary>
    <DefaultValue(CType(Nothing, String))>
    <LocalizedDescription("LD_UltraDropDownBase_P_ValueMember")>
    <LocalizedCategory("LC_Data")>
    <Editor("System.Windows.Forms.Design.DataMemberFieldEditor, System.Design", "System.Drawing.Design.UITypeEditor, System.Drawing")>
    Public Property ValueMember As String
        Get
            Return Me._valueMember
        End Get
        Set(value As String)
            Dim strippedMember As String = Me.StripMember(value)

            If Me._valueMember <> strippedMember Then
                Me._valueMember = strippedMember

                Me.NotifyPropChange(PropertyIds.ValueMember)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Returns the ValueMember resolved for use. If not ValueMember is not specified, returns the DisplayMember. (Read-only)
    ''' </summary>
    <Browsable(False)>
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
    Public ReadOnly Property ValueMemberResolved As String
        Get
            If Me._valueMember IsNot Nothing AndAlso Me._valueMember.Length > 0 Then
                Return Me._valueMember
            End If

            If Me._displayMember IsNot Nothing AndAlso Me._displayMember.Length > 0 Then
                Return Me._displayMember
            End If

            ' If no value or display member is set (Combo is unbound) then always return
            ' the key of the first column. This will cause the GetData call to return
            ' the first value it can find
            '
            Dim band As UltraGridBand = Me.DisplayLayout.Bands(0)

            ' An unbound list with no members and no columns resolves to Nothing.
            If band.Columns.Count <> 0 Then
                Return band.Columns(0).Key
            Else
                Return Nothing
            End If
        End Get
    End Property

    ''' <summary>
    ''' Determines if the valuemember has been set
    ''' </summary>
    ''' <returns>True if valuemember has been set</returns>
    Protected Function ShouldSerializeValueMember() As Boolean
        Return Me._valueMember <> String.Empty
    End Function

    ''' <summary>
    ''' Resets the ValueMember to String.Empty
    ''' </summary>
    Public Sub ResetValueMember()
        Me._valueMember = String.Empty
    End Sub

#End Region ' Public Properties

#Region "Private Methods"

    ''' <summary>
    ''' Keeps only the text after the last dot: "Orders.CustomerID" becomes "CustomerID", and a
    ''' name without dots is kept as is.
    ''' </summary>
    Private Function StripMember(text As String) As String
        If text Is Nothing Then
            Return String.Empty
        End If

        Dim aryStrings As String() = text.Split(New Char() {"."c})
        Dim count As Integer = aryStrings.Length

        Return aryStrings(count - 1)
    End Function

    Private Function DoesDataValueMatch(dataValue1 As Object, dataValue2 As Object) As Boolean
        ' The same reference, including both Nothing, is a match. This check runs before the
        ' DBNull rule, so DBNull.Value compared with itself matches.
        If dataValue1 Is dataValue2 Then
            Return True
        End If

        If dataValue1 Is Nothing OrElse dataValue2 Is Nothing Then
            Return False
        End If

        ' If either is DBNull we want them not to match
        '
        If TypeOf dataValue1 Is DBNull OrElse TypeOf dataValue2 Is DBNull Then
            Return False
        End If

        ' If both data values are of the same type then rely on the 
        ' Equals method to provide a match
        '
        If dataValue1.GetType() Is dataValue2.GetType() Then
            Return dataValue1.Equals(dataValue2)
        End If

        ' Convert them both to strings and compare. This will allow
        ' objects to be added to value lists that store the data as
        ' a different type.
        '
        Dim str1 As String = dataValue1.ToString()
        Dim str2 As String = dataValue2.ToString()

        Return str1.Equals(str2)
    End Function

#Region "ContinueScrolling"

    Private Function ContinueScrolling(ByRef mouseLoc As Point) As Boolean
        Dim neededButtons As System.Windows.Forms.MouseButtons = System.Windows.Forms.MouseButtons.Left

        ' Last click pressed was not left button, so fail
        If (System.Windows.Forms.Control.MouseButtons And neededButtons) <> neededButtons Then
            Return False
        End If

        mouseLoc = Me.ControlForGridDisplay.PointToClient(System.Windows.Forms.Cursor.Position)
        Return True
    End Function

#End Region ' ContinueScrolling

#End Region ' Private Methods

#Region "ReadOnly"

    ' ReadOnly property that's overridden in the UltraCombo class. 
    ' 
    ''' <summary>
    ''' Determines whether the control is in its read only mode.
    ''' </summary>
    Protected Overridable ReadOnly Property IsReadOnly As Boolean
        Get
            Return False
        End Get
    End Property

#End Region ' ReadOnly

#Region "Overrides"

    ''' <summary>
    ''' Retrieves the default size of the control.
    ''' </summary>
    Protected Overrides ReadOnly Property DefaultSize As Size
        Get
            Return New System.Drawing.Size(424, 80)
        End Get
    End Property

#End Region ' Overrides

#Region "ScrollSelectedRowIntoView"

    Friend Sub ScrollSelectedRowIntoView(force As Boolean)
        ' Without force this scrolls only while the list is closed; DropDown passes True to
        ' scroll the list it has just shown.
        If Not Me.IsDroppedDown OrElse force Then
            Try
                Me.BeginUpdate()

                Dim row As UltraGridRow = If(Me.SelectedRow IsNot Nothing, Me.SelectedRow, Me.ActiveRowScrollRegion.FirstRow)
                If Me.ActiveRowScrollRegion IsNot Nothing AndAlso row IsNot Nothing _
                    AndAlso Not row.Disposed AndAlso Not Me.DisplayLayout.Disposed Then

                    Me.ActiveRowScrollRegion.ScrollRowIntoView(row)

                    ' When the last scrollable row is visible, the region is scrolled back to
                    ' the top and the row is scrolled into view once more, all inside one
                    ' update block.
                    If Me.ActiveRowScrollRegion.IsLastScrollableRowVisible(False) Then
                        Me.ActiveRowScrollRegion.Scroll(RowScrollAction.Top)
                        Me.ActiveRowScrollRegion.ScrollRowIntoView(row)
                    End If
                End If
            Finally
                Me.EndUpdate()
            End Try
        End If
    End Sub

#End Region ' ScrollSelectedRowIntoView

#Region "ControlForGridDisplay"

    Private listControl As DropDownListControl = Nothing

    ''' <summary>
    ''' The rows are shown in a list control of their own, which is what drops down.
    ''' </summary>
    Protected Friend Overrides ReadOnly Property ControlForGridDisplay As Control
        Get
            If Me.listControl Is Nothing Then
                Me.listControl = New DropDownListControl(Me)
            End If
            Return Me.listControl
        End Get
    End Property

#End Region ' ControlForGridDisplay

#Region "SelectedRow related code"

    ''' <summary>
    ''' Both SelectedRow and SelectedItemIndex go through here. Setting an unchanged row or
    ''' index returns early with no events. A row that is not in Rows throws before any state
    ''' changes. Order of steps: the old row is unselected, the new one is stored, ActiveRow is
    ''' synced, the new row is selected, the index is set, the row is scrolled into view, the
    ''' owner is notified, and RowSelected is raised last.
    ''' </summary>
    Friend Overridable Sub SelectedItemChangeHelper(context As ComboSelectedItemChangeContext, newData As Object)
        Dim index As Integer = -1
        Dim newRow As UltraGridRow = Nothing

        Select Case context
            Case ComboSelectedItemChangeContext.SelectedIndex
                index = CInt(newData)
                If index = DirectCast(Me, IValueList).SelectedItemIndex Then
                    Return
                End If

                ' An index outside Rows selects nothing and clears the current selection.
                If index >= 0 AndAlso index < Me.Rows.Count Then
                    newRow = Me.Rows(index)
                End If

            Case ComboSelectedItemChangeContext.SelectedRow
                newRow = TryCast(newData, UltraGridRow)

                If newRow Is Me._selectedRow Then
                    Return
                End If

                index = If(newRow IsNot Nothing, Me.Rows.IndexOf(newRow), -1)
        End Select

        If newRow IsNot Nothing AndAlso index < 0 Then
            Throw New ArgumentException(SR.GetString("LE_ArgumentException_287"), SR.GetString("LE_ArgumentException_367"))
        End If

        ' Set the selected row.
        '
        If Me._selectedRow IsNot Nothing Then
            ' Unselecting the old row before selecting the new one keeps at most one row
            ' marked Selected.
            Me._selectedRow.Selected = False
        End If

        Me._selectedRow = newRow

        ' Update the ActiveRow of this control as well
        '
        Me.ActiveRow = newRow

        If Me._selectedRow IsNot Nothing Then
            Me._selectedRow.Selected = True
        End If

        ' Set this last to ensure that the Row accessor is up-to-date.
        '
        DirectCast(Me, IValueList).SelectedItemIndex = index

        ' If we have a selected row scroll it into view
        If Me._selectedRow IsNot Nothing AndAlso DirectCast(Me, IValueList).IsDroppedDown Then
            Me.ActiveRowScrollRegion.ScrollRowIntoView(Me._selectedRow)
            ' The open list shows the new row highlighted.
            Me.ControlForGridDisplay.Invalidate()
        End If

        ' Notify the owner the selected item has changed. This is used to notify
        ' the grid column for IDataErrorInfo processing.
        '
        If Me._owner IsNot Nothing Then
            Me._owner.OnSelectedItemChanged()
        End If

        ' Raise the RowSelected event so that the user can respond
        ' to selected row changes
        '
        Dim args As New RowSelectedEventArgs(Me, Me._selectedRow)

        Me.FireRowSelected(args)
    End Sub

#End Region ' SelectedRow related code

#Region "Abstract Methods + Related Methods"

    ''' <summary>
    ''' Activate processing
    ''' </summary>
    ''' <returns></returns>
    Protected MustOverride Function FireBeforeDropDown() As Boolean

    ''' <summary>
    ''' Fires the AfterCloseUp event
    ''' </summary>
    Protected MustOverride Sub FireAfterCloseUp()

    Private Sub OnCloseUp(sender As Object, e As EventArgs)
        ' AfterCloseUp fires only for a drop down that passed BeforeDropDown.
        If Me.dropdownEventFired Then
            Me.dropdownEventFired = False

            Me.FireAfterCloseUp()
        End If

        ' If the owner object is not 'null', notify it that the combo is being closed up.
        If Me._owner IsNot Nothing Then
            ' The owner is notified on every close, even when AfterCloseUp was not fired.
            Me._owner.OnCloseUp()
        End If
    End Sub

    ''' <summary>
    ''' Fires the AfterDropDown event
    ''' </summary>
    Protected MustOverride Sub FireAfterDropDown()

    ''' <summary>
    ''' Fires the RowSelected event
    ''' </summary>
    ''' <param name="e">Event args</param>
    Protected Overridable Sub FireRowSelected(e As RowSelectedEventArgs)
    End Sub

#End Region ' Abstract Methods + Related Methods

#Region "HeaderClickActionDefault"

    ''' <summary>
    ''' Default behavior for clicking on the header
    ''' </summary>
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
    <Browsable(False)>
    Friend Overrides ReadOnly Property HeaderClickActionDefault As Infragistics.Win.UltraWinGrid.HeaderClickAction
        Get
            Return HeaderClickAction.Select
        End Get
    End Property

#End Region ' HeaderClickActionDefault

#Region "Dispose"

    ' We need to be able to dispose of the tooltip instance
    '
    ''' <summary>
    ''' Disposes of the object and its descendent objects.
    ''' </summary>
    ''' <param name="disposing"></param>
    Protected Overrides Sub Dispose(disposing As Boolean)
        If disposing Then
            If Me.toolTip IsNot Nothing Then
                Me.toolTip.Dispose()
                Me.toolTip = Nothing
            End If
            ' The list control it drops down goes with it, so that it paints no more.
            If Me.listControl IsNot Nothing Then
                Me.listControl.Dispose()
            End If
        End If

        MyBase.Dispose(disposing)
    End Sub

#End Region ' Dispose

End Class
