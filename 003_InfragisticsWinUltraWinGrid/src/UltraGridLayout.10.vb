' Extends the grid layout with lazily created shared editors, the filter-operator tables and value
' lists, image properties that fall back to embedded resources, and several layout settings whose
' setters invalidate cached state. Filter operators flow through one flat object array built once
' by InitFilterRowCache: each six-slot entry ties a drop-down flag to a comparison operator, a
' default value, a localized name, a symbol and a cached image, and the lookup, value-list and
' image methods all read it by offset. The all-operators value list is built from that cache, and
' ClearFilterRowCache tears down the cache, its images and that list together so they are rebuilt
' on next use. Image properties store only an image the user set and treat the resource image as
' the default, so serialization and reset see Nothing for the default.
Imports System.ComponentModel
Imports System.Drawing
Imports Infragistics.Shared
Imports Infragistics.Win.UltraWinEditors
Imports Infragistics.Win.UltraWinMaskedEdit

Partial Public Class UltraGridLayout

    ''' <summary>
    ''' Runs when a masked editor rejects a typed character and turns it into the grid's Error
    ''' event; nothing happens unless this layout belongs to an UltraGrid and the editor currently
    ''' in edit mode is a masked editor that is still editing.
    ''' </summary>
    Private Sub OnMaskEditControlInvalidChar(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinMaskedEdit.InvalidCharEventArgs)

        Dim gridControl As UltraGrid = TryCast(Me.Grid, UltraGrid)

        If gridControl Is Nothing Then
            Return
        End If

        Dim editor As EditorWithMask = TryCast(Me.EditorInEditMode, EditorWithMask)

        If Not (editor Is Nothing) AndAlso editor.IsInEditMode Then

            ' The error position is the index of the rejected display character within the
            ' layout's masked editor display characters, or 0 when there are none; concatenating
            ' with an empty string turns the Char into a String.
            Dim info As New MaskErrorInfo("" & e.Char, If(Not (Me.EditorWithMask.DisplayChars Is Nothing), Me.EditorWithMask.DisplayChars.IndexOf(e.DisplayChar), 0))
            Dim errorArgs As New ErrorEventArgs(info, "Invalid character typed.")

            gridControl.FireEvent(GridEventIds.Error, errorArgs)

            ' An Error handler can set CancelBeep on the mask info to silence the beep; otherwise
            ' the editor still beeps.
            e.Beep = Not errorArgs.MaskErrorInfo.CancelBeep

        End If

    End Sub

    ''' <summary>
    ''' Invalid operations in the masked editor are silenced unconditionally and raise no grid
    ''' event.
    ''' </summary>
    Private Sub OnMaskEditControlInvalidOperation(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinMaskedEdit.InvalidOperationEventArgs)
        e.Beep = False
    End Sub

#Region "Cached Editors"

    ' The editors are cached.
    Friend ReadOnly Property EditorWithText() As EditorWithText
        Get
            ' Each cached editor is created on first access and the same instance is returned on
            ' every later access, so settings applied at creation are shared by all its users.
            If Me._editorWithText Is Nothing Then
                Me._editorWithText = New EditorWithText()
            End If

            Return Me._editorWithText
        End Get
    End Property

    Friend ReadOnly Property ColorPickerEditor() As ColorPickerEditor
        Get
            If Me._colorPickerEditor Is Nothing Then
                Me._colorPickerEditor = New ColorPickerEditor
            End If

            Return Me._colorPickerEditor
        End Get
    End Property

    Friend ReadOnly Property CheckEditorTriState() As CheckEditor
        Get
            If Me._checkEditorTriState Is Nothing Then
                Me._checkEditorTriState = New CheckEditor()
                ' Differs from CheckEditor only by allowing the indeterminate third state; both
                ' center the check box.
                Me._checkEditorTriState.ThreeState = True
                Me._checkEditorTriState.CheckAlign = ContentAlignment.MiddleCenter
            End If

            Return Me._checkEditorTriState
        End Get
    End Property

    Friend ReadOnly Property ImageRenderer() As EmbeddableImageRenderer
        Get
            If Me._imageRenderer Is Nothing Then
                Me._imageRenderer = New EmbeddableImageRenderer()
                ' Created once with the border shadow turned off.
                Me._imageRenderer.DrawBorderShadow = False
            End If

            Return Me._imageRenderer
        End Get
    End Property

    Friend ReadOnly Property CheckEditor() As CheckEditor
        Get
            If Me._checkEditor Is Nothing Then
                Me._checkEditor = New CheckEditor()
                Me._checkEditor.CheckAlign = ContentAlignment.MiddleCenter
            End If

            Return Me._checkEditor
        End Get
    End Property

    Friend ReadOnly Property DateTimeEditor() As DateTimeEditor
        Get
            If Me._dateTimeEditor Is Nothing Then
                Me._dateTimeEditor = New DateTimeEditor()

                ' When in a grid we don't want to support tabbing to the next segment.
                ' Rather, the keystroke will end the edit mode and then move to the
                ' next cell. Therefore remove the tab key actions.
                RemoveTabKeyActions(DirectCast(Me._dateTimeEditor, EditorWithMask).KeyActionMappings)
            End If

            Return Me._dateTimeEditor
        End Get
    End Property

    Friend Function GetFilterOperatorEditor(ByVal column As UltraGridColumn) As EmbeddableEditorBase
        ' Two separate combo editors are cached because the two operator locations need different
        ' button setups; changing a column's resolved location just picks the other instance.
        Dim operatorLocation As FilterOperatorLocation = column.FilterOperatorLocationResolved

        If operatorLocation = FilterOperatorLocation.AboveOperand Then
            If Me.filterOperatorEditor_AboveOperand Is Nothing Then
                ' Above the operand the operator combo gets no extra button.
                Me.filterOperatorEditor_AboveOperand = New EditorWithCombo()
            End If

            Return Me.filterOperatorEditor_AboveOperand
        Else
            If Me.filterOperatorEditor_WithOperand Is Nothing Then
                ' Create a dropdown with a button to match the appearance
                ' of the ole combo. However, we will be owner drawing
                ' and we won't actually use the button.
                Dim comboEditor As New EditorWithCombo()
                comboEditor.ButtonDisplayStyle = ButtonDisplayStyle.Always

                Dim comboBtn As New EditorButton()
                comboBtn.Width = 18
                comboEditor.ButtonsRight.Add(comboBtn)
                Me.filterOperatorEditor_WithOperand = comboEditor
            End If

            Return Me.filterOperatorEditor_WithOperand
        End If
    End Function

#End Region

#Region "Filter Operators"

    ''' <summary>
    ''' Scans the filter cache entry by entry with a stride of six, slot 2 holding the default
    ''' value, and returns slot 1 of the first match; for example the NotEquals default value
    ''' matches the second entry, which starts at index 6, and returns the operator stored at index
    ''' 7. With no match the result is Custom.
    ''' </summary>
    Friend Function GetAssociatedFilterComparisionOperator(ByVal defaultValue As FilterOperatorDefaultValue) As FilterComparisionOperator
        Me.InitFilterRowCache()

        For i As Integer = 0 To Me.filterRowCache.Length - 1 Step 6
            If defaultValue = DirectCast(filterRowCache(2 + i), FilterOperatorDefaultValue) Then
                Return DirectCast(filterRowCache(1 + i), FilterComparisionOperator)
            End If
        Next

        Return FilterComparisionOperator.Custom
    End Function

    ''' <summary>
    ''' Same scan keyed on slot 1, returning the drop-down flag in slot 0 of the first matching
    ''' entry, or None when no entry carries the operator.
    ''' </summary>
    Friend Function GetAssociatedFilterDropDownItem(ByVal comparisionOperator As FilterComparisionOperator) As FilterOperatorDropDownItems
        Me.InitFilterRowCache()

        For i As Integer = 0 To Me.filterRowCache.Length - 1 Step 6
            If comparisionOperator = DirectCast(filterRowCache(1 + i), FilterComparisionOperator) Then
                Return DirectCast(filterRowCache(i), FilterOperatorDropDownItems)
            End If
        Next

        Return FilterOperatorDropDownItems.None
    End Function

    Friend Function GetAssociatedFilterDropDownItem(ByVal defaultValue As FilterOperatorDefaultValue) As FilterOperatorDropDownItems
        ' Chains the two lookups through the comparison operator; a default value with no entry
        ' goes on as Custom, which comes back as None unless some entry holds Custom.
        Return Me.GetAssociatedFilterDropDownItem(Me.GetAssociatedFilterComparisionOperator(defaultValue))
    End Function

    ' Takes in both the symbol to use as well as the filter operator.
    Private Function GetFilterComparisonOperatorSymbolHelper(ByVal filterOperator As FilterComparisionOperator, ByVal symbol As String) As Image
        ' An embedded PNG named after the operator, such as Images.FilterOp_Contains.png, takes
        ' priority over drawing the symbol text.
        Dim resourceImage As Image = GetImageFromResourse("Images.FilterOp_" & filterOperator.ToString() & ".png")

        If Not (resourceImage Is Nothing) AndAlso TypeOf resourceImage Is Bitmap Then
            ' The padded copy replaces the loaded bitmap, which is disposed at once since only the
            ' copy is returned.
            Dim result As Bitmap = Infragistics.Win.UltraWinGrid.GridUtils.AddPadding(DirectCast(resourceImage, Bitmap), New Infragistics.Win.Layout.Insets(1, 0, 0, 0), Color.Transparent)
            resourceImage.Dispose()

            resourceImage = result
        End If

        If Not (resourceImage Is Nothing) Then
            Return resourceImage
        End If

        ' Fallback: render the symbol text, such as "..T.." for Contains, onto a bitmap sized by
        ' CalculateFontSize for that text.
        Dim appData As New AppearanceData()

        Dim fontSize As Size = Me.CalculateFontSize(appData, symbol)

        Dim fnt As Font = FontDefault

        ' A font created from the appearance replaces the default only when one is made, and only
        ' that created font is disposed in Finally, never FontDefault.
        Dim tempFont As Font = appData.CreateFont(fnt)

        If Not (tempFont Is Nothing) Then
            fnt = tempFont
        End If

        Dim g As Graphics = Nothing
        Dim bmpg As Graphics = Nothing
        Dim bmp As Bitmap = Nothing

        Try
            g = Me.GetCachedGraphics()

            ' The bitmap takes its resolution from the cached graphics, which is handed back in
            ' Finally whether drawing succeeds or not.
            bmp = New Bitmap(fontSize.Width, fontSize.Height, g)

            Dim rect As New Rectangle(0, 0, bmp.Width, bmp.Height)

            bmpg = Graphics.FromImage(bmp)

            bmpg.FillRectangle(Brushes.Transparent, rect)
            bmpg.DrawString(symbol, fnt, Brushes.Black, rect)

            ' The bitmap is not disposed here: the caller keeps it, and
            ' LoadFilterOperatorValueList stores it in slot 5, where ClearFilterRowCache disposes
            ' it.
            Return bmp
        Finally
            If Not (g Is Nothing) Then
                Me.ReleaseCachedGraphics(g)
            End If

            If Not (bmpg Is Nothing) Then
                bmpg.Dispose()
            End If

            If Not (tempFont Is Nothing) Then
                tempFont.Dispose()
            End If
        End Try
    End Function

    ''' <summary>
    ''' Returns slot 3 of the first entry whose operator matches, converted with ToString; after
    ''' initialization that slot normally holds a LocalizedResourceGetter built from the resource
    ''' key. An unmatched operator yields an empty string.
    ''' </summary>
    Friend Function GetFilterComparisonOperatorName(ByVal comparisionOperator As FilterComparisionOperator) As String
        Me.InitFilterRowCache()

        For i As Integer = 0 To Me.filterRowCache.Length - 1 Step 6
            If comparisionOperator = DirectCast(filterRowCache(1 + i), FilterComparisionOperator) Then
                Return filterRowCache(3 + i).ToString()
            End If
        Next

        Return String.Empty

    End Function

    Friend Sub InitFilterRowCache()
        ' We will build the cache only once.
        If Not (Me.filterRowCache Is Nothing) Then
            Return
        End If

        ' Sixteen entries of six slots, 96 items in all: 0 drop-down flag, 1 comparison operator,
        ' 2 default value, 3 resource key for the display name, 4 symbol text, 5 cached symbol
        ' image. Slots 1, 2 and 5 start as Nothing and are filled by the loop below or later by
        ' LoadFilterOperatorValueList.
        Me.filterRowCache = New Object() _
         {FilterOperatorDropDownItems.Equals, Nothing, Nothing, "RowFilterDropDownEquals", "=", Nothing, _
          FilterOperatorDropDownItems.NotEquals, Nothing, Nothing, "RowFilterDropDownNotEquals", "!=", Nothing, _
          FilterOperatorDropDownItems.LessThan, Nothing, Nothing, "RowFilterDropDownLessThan", "<", Nothing, _
          FilterOperatorDropDownItems.LessThanOrEqualTo, Nothing, Nothing, "RowFilterDropDownLessThanOrEqualTo", "<=", Nothing, _
          FilterOperatorDropDownItems.GreaterThan, Nothing, Nothing, "RowFilterDropDownGreaterThan", ">", Nothing, _
          FilterOperatorDropDownItems.GreaterThanOrEqualTo, Nothing, Nothing, "RowFilterDropDownGreaterThanOrEqualTo", ">=", Nothing, _
          FilterOperatorDropDownItems.Like, Nothing, Nothing, "RowFilterDropDownLike", "L", Nothing, _
          FilterOperatorDropDownItems.Match, Nothing, Nothing, "RowFilterDropDownMatch", "M", Nothing, _
          FilterOperatorDropDownItems.StartsWith, Nothing, Nothing, "RowFilterDropDown_Operator_StartsWith", "T..", Nothing, _
          FilterOperatorDropDownItems.Contains, Nothing, Nothing, "RowFilterDropDown_Operator_Contains", "..T..", Nothing, _
          FilterOperatorDropDownItems.EndsWith, Nothing, Nothing, "RowFilterDropDown_Operator_EndsWith", "..T", Nothing, _
          FilterOperatorDropDownItems.DoesNotStartWith, Nothing, Nothing, "RowFilterDropDown_Operator_DoesNotStartWith", "!T..", Nothing, _
          FilterOperatorDropDownItems.DoesNotContain, Nothing, Nothing, "RowFilterDropDown_Operator_DoesNotContain", "!..T..", Nothing, _
          FilterOperatorDropDownItems.DoesNotEndWith, Nothing, Nothing, "RowFilterDropDown_Operator_DoesNotEndWith", "!..T", Nothing, _
          FilterOperatorDropDownItems.DoesNotMatch, Nothing, Nothing, "RowFilterDropDown_Operator_DoesNotMatch", "!M", Nothing, _
          FilterOperatorDropDownItems.NotLike, Nothing, Nothing, "RowFilterDropDown_Operator_NotLike", "!L", Nothing}

        ' Slots 1 and 2 come from parsing the drop-down flag's name into the other two enums, so
        ' all three enums must share member names, such as LessThanOrEqualTo, for an entry to be
        ' filled.
        For i As Integer = 0 To filterRowCache.Length - 1 Step 6
            Dim dropDownItems As FilterOperatorDropDownItems = DirectCast(filterRowCache(i), FilterOperatorDropDownItems)

            Try
                ' Extract the filter comparision operator at index 1 from the drop down items
                ' filter operator name.
                Dim filterOperatorName As String = dropDownItems.ToString()

                Dim comparisionOperator As FilterComparisionOperator = DirectCast([Enum].Parse(GetType(FilterComparisionOperator), filterOperatorName), FilterComparisionOperator)
                Debug.Assert([Enum].IsDefined(GetType(FilterComparisionOperator), comparisionOperator))
                filterRowCache((i + 1)) = comparisionOperator

                ' Extract the filter comparison default value from the drop down items
                ' filter operator name.
                Dim defaultValue As FilterOperatorDefaultValue = DirectCast(System.Enum.Parse(GetType(FilterOperatorDefaultValue), filterOperatorName), FilterOperatorDefaultValue)
                Debug.Assert(System.Enum.IsDefined(GetType(FilterOperatorDefaultValue), defaultValue))
                Me.filterRowCache(i + 2) = defaultValue
            Catch
                Continue For
            End Try

            If TypeOf filterRowCache((i + 3)) Is String Then
                filterRowCache((i + 3)) = New LocalizedResourceGetter(DirectCast(filterRowCache((i + 3)), String))
            End If
        Next

    End Sub

    ''' <summary>
    ''' Clearing the field before disposing means the next lookup rebuilds a fresh cache rather than
    ''' reaching images already disposed; only slot 5 images are disposed, as they are the ones this
    ''' cache creates.
    ''' </summary>
    Friend Sub ClearFilterRowCache()
        If Not (Me.filterRowCache Is Nothing) Then
            Dim cache As Object() = Me.filterRowCache
            Me.filterRowCache = Nothing

            For i As Integer = 0 To cache.Length - 1 Step 6
                If TypeOf cache(i + 5) Is Image Then
                    DirectCast(cache(i + 5), Image).Dispose()
                End If
            Next
        End If

        ' The filter clear button image and the all-operators value list are dropped too, so they
        ' are rebuilt alongside the cache.
        If Not (Me._filterClearButtonImageFromResource Is Nothing) Then
            Me._filterClearButtonImageFromResource.Dispose()
            Me._filterClearButtonImageFromResource = Nothing
        End If

        Me.InternalResetFilterOperatorsValueList()
    End Sub

    ''' <summary>
    ''' The change handler is removed before disposal so the layout stops listening to the old list;
    ''' the next FilterOperatorValueListAll access builds a new one holding every operator.
    ''' </summary>
    Friend Sub InternalResetFilterOperatorsValueList()
        If Not (Me._filterOperatorValueListAll Is Nothing) Then
            RemoveHandler Me._filterOperatorValueListAll.SubObjectPropChanged, MyBase.SubObjectPropChangeHandler
            Me._filterOperatorValueListAll.Dispose()
            Me._filterOperatorValueListAll = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Fills a value list with the operators selected by items, either by copying from the
    ''' all-operators list or by building from the filter cache.
    ''' </summary>
    Friend Sub LoadFilterOperatorValueList(ByVal valueList As ValueList, ByVal items As FilterOperatorDropDownItems)
        ' The list starts empty each time, so repeated calls do not add duplicates.
        valueList.ValueListItems.Clear()

        Me.InitFilterRowCache()

        ' When the all-operators list exists and is not the target, items are copied from it, so
        ' display style, sorting, texts, appearances and tags set on that public list carry into
        ' every filtered list.
        If Not (Me._filterOperatorValueListAll Is Nothing) AndAlso valueList IsNot Me._filterOperatorValueListAll Then
            valueList.DisplayStyle = Me._filterOperatorValueListAll.DisplayStyle
            valueList.ScaleItemImage = Me._filterOperatorValueListAll.ScaleItemImage
            valueList.SortStyle = Me._filterOperatorValueListAll.SortStyle

            Dim enumerator As ValueListItemEnumerator = Me._filterOperatorValueListAll.ValueListItems.GetEnumerator()
            Do While enumerator.MoveNext()
                Dim item As ValueListItem = enumerator.Current
                If TypeOf item.DataValue Is FilterComparisionOperator Then
                    Dim dropDownItem As FilterOperatorDropDownItems = GetAssociatedFilterDropDownItem(DirectCast(item.DataValue, FilterComparisionOperator))

                    ' In this path a single shared bit suffices: an item is copied when its
                    ' operator's drop-down flag overlaps items at all.
                    If (dropDownItem And items) <> 0 Then
                        Dim newItem As ValueListItem = New ValueListItem()
                        newItem.Appearance = item.Appearance
                        newItem.DataValue = item.DataValue
                        newItem.DisplayText = item.DisplayText
                        newItem.Tag = item.Tag

                        valueList.ValueListItems.Add(newItem)
                    End If
                End If
            Loop

            Return
        End If

        ' Building from the cache, which also happens when the target is the all-operators list
        ' itself, as during its creation.
        valueList.DisplayStyle = ValueListDisplayStyle.DisplayTextAndPicture
        valueList.ScaleItemImage = ScaleImage.Never

        For i As Integer = 0 To filterRowCache.Length - 1 Step 6
            Dim dropDownItems As FilterOperatorDropDownItems = DirectCast(filterRowCache(i), FilterOperatorDropDownItems)
            Dim comparisionOperator As FilterComparisionOperator = DirectCast(filterRowCache(i + 1), FilterComparisionOperator)

            ' In this path every bit of the entry's flag must lie in items; with items set to just
            ' Equals, only the Equals entry is taken.
            If dropDownItems = (dropDownItems And items) Then
                Dim text As String = filterRowCache(i + 3).ToString()
                Dim symbol As String = filterRowCache(i + 4).ToString()

                ' Try and resolve the filter comparision operator symbol using the helper method.
                Dim symbolImage As Image = DirectCast(filterRowCache((i + 5)), Image)
                If symbolImage Is Nothing Then
                    symbolImage = GetFilterComparisonOperatorSymbolHelper(comparisionOperator, symbol)
                    filterRowCache((i + 5)) = symbolImage
                End If

                ' The comparison operator becomes the data value and the localized name the
                ' display text; GetAssociatedFilterDropDownItem later maps that data value back to
                ' its flag.
                Dim item As ValueListItem = valueList.ValueListItems.Add(comparisionOperator, text)
                If Not (symbolImage Is Nothing) Then
                    item.Appearance.Image = symbolImage
                End If
            End If
        Next

    End Sub

    Friend ReadOnly Property FilterOperatorValueListAll() As ValueList
        Get
            If Me._filterOperatorValueListAll Is Nothing Then
                ' The field is set before loading, so LoadFilterOperatorValueList sees the target
                ' is this very list and builds from the cache instead of copying from itself.
                Me._filterOperatorValueListAll = New ValueList()
                ' Load it up with all the operators by default.
                Me.LoadFilterOperatorValueList(Me._filterOperatorValueListAll, FilterOperatorDropDownItems.All)

                ' The property-change handler is attached only after the list is filled, and
                ' InternalResetFilterOperatorsValueList removes it again.
                AddHandler Me._filterOperatorValueListAll.SubObjectPropChanged, MyBase.SubObjectPropChangeHandler
            End If

            Return Me._filterOperatorValueListAll
        End Get
    End Property

    <LocalizedDescription("LD_UltraGridLayout_P_FilterOperatorsValueList")> _
    <LocalizedCategory("LC_Display")> _
    <Browsable(False)> _
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property FilterOperatorsValueList() As ValueList
        Get
            ' Public face of the lazily built list; resetting disposes it, so the next read yields
            ' a fresh list with all operators.
            Return Me.FilterOperatorValueListAll
        End Get
    End Property

    Public Sub ResetFilterOperatorsValueList()
        Me.InternalResetFilterOperatorsValueList()
    End Sub

    Friend Function GetFilterOperandEditor(ByVal column As UltraGridColumn) As EmbeddableEditorBase
        ' Combo and DropDownList styles share one combo editor, UseColumnEditor hands back the
        ' column's own editor, and every other style shares one text editor.
        Select Case column.FilterOperandStyleResolved
            Case FilterOperandStyle.Combo, FilterOperandStyle.DropDownList
                If Me.filterRowComboEditor Is Nothing Then
                    Me.filterRowComboEditor = New FilterOperandEditorWithCombo()
                End If

                Return Me.filterRowComboEditor

            Case FilterOperandStyle.UseColumnEditor

                Return column.Editor

            Case Else

                If Me.filterRowTextEditor Is Nothing Then
                    Me.filterRowTextEditor = New EditorWithText()
                End If

                Return Me.filterRowTextEditor
        End Select
    End Function

#End Region

#Region "MaxBandDepth"

    ' Allows the depth of the bands to be set on a property basis rather
    ' than just a constant.
    '
    <LocalizedDescription("LD_UltraGridLayout_P_MaxBandDepth")> _
    <LocalizedCategory("LC_Behavior")> _
    Public Property MaxBandDepth() As Integer
        Get
            Return Me._maxBandDepth
        End Get
        Set(ByVal Value As Integer)
            ' Accepts 1 through UltraGridBand.MAX_BAND_DEPTH inclusive; 0, negatives and anything
            ' above the maximum throw before the field changes.
            If Value < 1 OrElse Value > UltraGridBand.MAX_BAND_DEPTH Then
                Throw New ArgumentNullException(SR.GetString("LE_ArgumentNullException_184"), SR.GetString("LE_ArgumentNullException_335"))
            End If

            Me._maxBandDepth = Value
        End Set
    End Property

    Protected Function ShouldSerializeMaxBandDepth() As Boolean
        ' The maximum is the default, so only a lower depth is serialized, and reset restores the
        ' maximum.
        Return UltraGridBand.MAX_BAND_DEPTH <> Me.MaxBandDepth
    End Function

    Public Sub ResetMaxBandDepth()
        Me.MaxBandDepth = UltraGridBand.MAX_BAND_DEPTH
    End Sub

    Friend ReadOnly Property MaxBandDepthEnforced() As Integer
        Get
            ' Reads maxBandDepthCurrentlyEnforced, a field separate from the one MaxBandDepth
            ' sets.
            Return Me.maxBandDepthCurrentlyEnforced
        End Get
    End Property

#End Region

#Region "PriorityScrolling"

    <LocalizedCategory("LC_Behavior")> _
    <LocalizedDescription("LD_DisplayLayoutTypeConverter_P_PriorityScrolling")> _
    Public Property PriorityScrolling() As Boolean
        Get
            Return Me._priorityScrolling
        End Get
        Set(ByVal Value As Boolean)
            ' Only an actual change pushes the value to the scroll regions and raises the property
            ' notification.
            If Value <> Me._priorityScrolling Then
                Me._priorityScrolling = Value
                Me.SyncronizePriorityScrollingToScrollRegions()
                MyBase.NotifyPropChange(PropertyIds.PriorityScrolling)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Copies the flag to the scroll bar info of each row and column scroll region that already has
    ''' one; null regions and regions without scroll bar info are skipped, and either collection may
    ''' be Nothing.
    ''' </summary>
    Private Sub SyncronizePriorityScrollingToScrollRegions()
        If Not (Me._rowScrollRegions Is Nothing) Then
            For i As Integer = 0 To Me._rowScrollRegions.Count - 1
                Dim region As ScrollRegionBase = Me._rowScrollRegions(i)
                If Not (region Is Nothing) AndAlso region.HasScrollBarInfo Then
                    region.ScrollBarInfo.PriorityScrolling = Me.PriorityScrolling
                End If
            Next
        End If

        If Not (Me._colScrollRegions Is Nothing) Then
            For i As Integer = 0 To Me._colScrollRegions.Count - 1
                Dim region As ScrollRegionBase = Me._colScrollRegions(i)
                If Not (region Is Nothing) AndAlso region.HasScrollBarInfo Then
                    region.ScrollBarInfo.PriorityScrolling = Me.PriorityScrolling
                End If
            Next
        End If
    End Sub

    Protected Function ShouldSerializePriorityScrolling() As Boolean
        ' False is the default, so only True is serialized.
        Return Me._priorityScrolling
    End Function

    Public Sub ResetPriorityScrolling()
        Me.PriorityScrolling = False
    End Sub

#End Region

#Region "Button Images"

    <LocalizedCategory("LC_Appearance")> _
    <LocalizedDescription("LDR_FilterDropDownButtonImage")> _
    Public Property FilterDropDownButtonImage() As Image
        Get
            ' A user-set image wins; otherwise the embedded filter.bmp is returned, so the getter
            ' gives Nothing only when that resource is absent.
            If Not (Me._filterDropDownButtonImage Is Nothing) Then
                Return Me._filterDropDownButtonImage
            End If

            Return Me.FilterDropDownButtonImageFromResource
        End Get
        Set(ByVal Value As Image)
            If Not (Value Is Me._filterDropDownButtonImage) Then
                Dim gridControl As UltraGrid = TryCast(Me.Grid, UltraGrid)

                ' Assigning the resource image itself stores Nothing, keeping the property at its
                ' default so ShouldSerialize returns False; this check applies only when the
                ' layout's grid is an UltraGrid.
                If Not (gridControl Is Nothing) AndAlso Me.FilterDropDownButtonImageFromResource Is Value Then
                    Me._filterDropDownButtonImage = Nothing
                Else
                    Me._filterDropDownButtonImage = Value
                End If

                Me.DirtyGridElement(False, True)
                MyBase.NotifyPropChange(PropertyIds.FilterDropDownButtonImage)
            End If
        End Set
    End Property

    Friend ReadOnly Property FilterDropDownButtonImageFromResource() As Image
        Get
            If Me._filterDropDownButtonImageFromResource Is Nothing Then
                ' Loaded once and cached; ClearFilterRowCache leaves this image alone.
                Me._filterDropDownButtonImageFromResource = GetImageFromResourse("filter.bmp")
            End If

            Return Me._filterDropDownButtonImageFromResource
        End Get
    End Property

    <LocalizedDescription("LDR_FilterDropDownButtonImageActive")> _
    <LocalizedCategory("LC_Appearance")> _
    Public Property FilterDropDownButtonImageActive() As Image
        Get
            If Not (Me._filterDropDownButtonImageActive Is Nothing) Then
                Return Me._filterDropDownButtonImageActive
            End If

            Return Me.FilterDropDownButtonImageFromResourceActive
        End Get
        Set(ByVal Value As Image)
            If Not (Value Is Me._filterDropDownButtonImageActive) Then
                ' Unlike the inactive variant, this resource comparison does not depend on the
                ' grid type.
                If Me.FilterDropDownButtonImageFromResourceActive Is Value Then
                    Me._filterDropDownButtonImageActive = Nothing
                Else
                    Me._filterDropDownButtonImageActive = Value
                End If

                Me.DirtyGridElement(False, True)
                MyBase.NotifyPropChange(PropertyIds.FilterDropDownButtonImageActive)
            End If
        End Set
    End Property

    Friend ReadOnly Property FilterDropDownButtonImageFromResourceActive() As Image
        Get
            ' Derives the active image from a copy of filter.bmp, recoloring each pixel that is
            ' exactly gray 120, 220 or 240 on all three channels to blue (0, 0, 240); a pixel such
            ' as (121, 120, 120) is left as is, and alpha is not compared.
            If Me.defaultActiveFilterDropDownButtonImage Is Nothing Then
                Dim sourceBitmap As Bitmap = TryCast(Me.FilterDropDownButtonImageFromResource, Bitmap)

                If Not (sourceBitmap Is Nothing) Then
                    Dim activeBitmap As New Bitmap(sourceBitmap)

                    For y As Integer = 0 To sourceBitmap.Height - 1
                        For x As Integer = 0 To sourceBitmap.Width - 1
                            Dim pixel As Color = sourceBitmap.GetPixel(x, y)

                            If (pixel.R = 120 AndAlso pixel.G = 120 AndAlso pixel.B = 120) OrElse _
                               (pixel.R = 220 AndAlso pixel.G = 220 AndAlso pixel.B = 220) OrElse _
                               (pixel.R = 240 AndAlso pixel.G = 240 AndAlso pixel.B = 240) Then
                                pixel = Color.FromArgb(0, 0, 240)
                                activeBitmap.SetPixel(x, y, pixel)
                            End If
                        Next
                    Next

                    ' The recolored copy is cached; if the resource is missing or not a Bitmap
                    ' nothing is cached and the work is retried on the next read.
                    Me.defaultActiveFilterDropDownButtonImage = activeBitmap
                End If
            End If

            Return Me.defaultActiveFilterDropDownButtonImage
        End Get
    End Property

    Friend ReadOnly Property FilterClearButtonImageFromResource() As Image
        Get
            If Me._filterClearButtonImageFromResource Is Nothing Then
                ' Disposed and cleared by ClearFilterRowCache, after which this property reloads
                ' it.
                Me._filterClearButtonImageFromResource = GetImageFromResourse("Images.FilterClearButton.png")
            End If

            Return Me._filterClearButtonImageFromResource
        End Get
    End Property

    Friend ReadOnly Property FilterRowSelectorImageFromResource() As Image
        Get
            If Me._filterRowSelectorImageFromResource Is Nothing Then
                Me._filterRowSelectorImageFromResource = GetImageFromResourse("Images.Filter.png")
            End If

            Return Me._filterRowSelectorImageFromResource
        End Get
    End Property

    Friend ReadOnly Property SummaryButtonImageFromResource() As Image
        Get
            If Me.sigmaImageFromResource Is Nothing Then
                Me.sigmaImageFromResource = GetImageFromResourse("sigma.bmp")
            End If

            Return Me.sigmaImageFromResource
        End Get
    End Property

    Protected Function ShouldSerializeFilterDropDownButtonImage() As Boolean
        ' Only a user-set image is serialized; the resource fallback never is, because the setter
        ' stores Nothing for it.
        Return Not (Me._filterDropDownButtonImage Is Nothing)
    End Function

    Public Sub ResetFilterDropDownButtonImage()
        ' Setting Nothing clears the user image and the getter falls back to the resource image.
        Me.FilterDropDownButtonImage = Nothing
    End Sub

    Protected Function ShouldSerializeFilterDropDownButtonImageActive() As Boolean
        Return Not (Me._filterDropDownButtonImageActive Is Nothing)
    End Function

    Public Sub ResetFilterDropDownButtonImageActive()
        Me.FilterDropDownButtonImageActive = Nothing
    End Sub

    <LocalizedCategory("LC_Appearance")> _
    <LocalizedDescription("LDR_SummaryButtonImage")> _
    Public Property SummaryButtonImage() As Image
        Get
            If Not (Me.sigmaImage Is Nothing) Then
                Return Me.sigmaImage
            End If

            Return Me.SummaryButtonImageFromResource
        End Get
        Set(ByVal Value As Image)
            If Not (Value Is Me.sigmaImage) Then
                ' Same default rule as the filter button: assigning the resource sigma image
                ' stores Nothing.
                If Me.SummaryButtonImageFromResource Is Value Then
                    Me.sigmaImage = Nothing
                Else
                    Me.sigmaImage = Value
                End If

                Me.DirtyGridElement(False, True)
                MyBase.NotifyPropChange(PropertyIds.SummaryButtonImage)
            End If
        End Set
    End Property

    Protected Function ShouldSerializeSummaryButtonImage() As Boolean
        Return Not (Me.sigmaImage Is Nothing)
    End Function

    Public Sub ResetSummaryButtonImage()
        Me.SummaryButtonImage = Nothing
    End Sub

    Friend ReadOnly Property CardExpansionImage() As Image
        Get
            If Me._cardExpansionImage Is Nothing Then
                Me._cardExpansionImage = GetImageFromResourse("cardcompress.bmp")
            End If

            Return Me._cardExpansionImage
        End Get
    End Property

    Friend ReadOnly Property CardExpansionImageInverse() As Image
        Get
            If Me._cardExpansionImageInverse Is Nothing Then
                ' The inverse is a copy of the card expansion image rotated 180 degrees, built
                ' once; the rotation works on the copy, so the cached original is untouched.
                Dim expansionImage As Image = Me.CardExpansionImage

                If Not (expansionImage Is Nothing) Then
                    Dim inverse As New Bitmap(expansionImage)
                    inverse.RotateFlip(RotateFlipType.Rotate180FlipNone)
                    Me._cardExpansionImageInverse = inverse
                End If
            End If

            Return Me._cardExpansionImageInverse
        End Get
    End Property

#End Region

    Friend ReadOnly Property ThemesBeingUsed() As Boolean
        Get
            ' All five conditions must hold; a layout with no grid never reports themes in use.
            Return Not (Me.Grid Is Nothing) AndAlso Me.Grid.SupportThemes AndAlso XPThemes.ThemesSupported AndAlso XPThemes.IsThemeActive AndAlso XPThemes.AppControlsThemeThemed
        End Get
    End Property

    Public Sub RefreshFilters()
        ' Advancing the row-filter and scrollable-row-count version counters lets anything
        ' compared against them see that filters and row counts changed, and dirtying the grid
        ' element brings a redraw.
        Me.BumpRowFiltersVersion()
        Me.BumpScrollableRowCountVersion()
        Me.DirtyGridElement(True)
    End Sub

#Region "Cached Cell Appearance"

    Friend Sub ResolvedCachedCellAppearance(ByVal row As UltraGridRow, ByVal column As UltraGridColumn, ByRef appData As AppearanceData, ByRef flags As AppearancePropFlags)
        ' One-entry cache for cell appearance keyed on row and column identity; a request with any
        ' flag bit outside the fixed mask bypasses the cache and resolves straight into appData.
        If (17179869183L And CLng(flags)) <> CLng(flags) Then
            row.ResolveCellAppearance(column, appData, flags, False, False, ForceActive.None, False)
            Return
        End If

        ' On a miss, every property within the mask is resolved into fresh data and the row and
        ' column are recorded as the new key.
        If Not (Me.lastResolvedCellColumn Is column) OrElse Not (Me.lastResolvedCellRow Is row) Then
            Me.lastResolvedCellFlags = CType(17179869183L, AppearancePropFlags)
            Me.lastResolvedCellAppData = New AppearanceData()
            row.ResolveCellAppearance(column, Me.lastResolvedCellAppData, Me.lastResolvedCellFlags, False, False, ForceActive.None, False)
            Me.lastResolvedCellColumn = column
            Me.lastResolvedCellRow = row
        End If

        ' A request for exactly the full mask takes the cached data as a whole and narrows flags
        ' to those also left in the cached flags after resolution.
        If 17179869183L = CLng(flags) Then
            appData = Me.lastResolvedCellAppData
            flags = flags And Me.lastResolvedCellFlags
            Return
        End If

        ' A narrower request merges only the requested properties from the cached data into the
        ' caller's appData.
        AppearanceData.Merge(appData, Me.lastResolvedCellAppData, flags)
    End Sub

    ''' <summary>
    ''' Forgetting the key forces the next ResolvedCachedCellAppearance call to resolve again; since
    ''' the cache checks only row and column identity, this must run whenever a cell's appearance
    ''' can change while its row and column stay the same.
    ''' </summary>
    Friend Sub DirtyCachedCellAppearanceData()
        Me.lastResolvedCellRow = Nothing
        Me.lastResolvedCellColumn = Nothing
    End Sub

#End Region

    Friend Property RetainRowPropertyCategories() As RowPropertyCategories
        Get
            Return Me._retainRowPropertyCategories
        End Get
        Set(ByVal Value As RowPropertyCategories)
            Me._retainRowPropertyCategories = Value
        End Set
    End Property

#Region "ForceSerialization"

    <Browsable(False), EditorBrowsable(EditorBrowsableState.Never), DesignerSerializationVisibility(DesignerSerializationVisibility.Visible), DefaultValue(False)> _
    Public Property ForceSerialization() As Boolean
        Get
            ' Reports True only in design mode, for the display layout of an inherited grid, when
            ' the layout would otherwise serialize nothing; with DefaultValue False the designer
            ' then writes this property out. The setter discards the value, so loading it back
            ' changes nothing.
            If Not (Me.Grid Is Nothing) AndAlso Me.Grid.DesignMode AndAlso Me.IsDisplayLayout Then
                Dim inheritance As InheritanceAttribute = Utilities.GetInheritanceAttribute(Me.Grid)

                If Not (inheritance Is Nothing) AndAlso inheritance.InheritanceLevel = System.ComponentModel.InheritanceLevel.Inherited Then
                    Return Not Me.ShouldSerialize()
                End If
            End If

            Return False
        End Get
        Set(ByVal Value As Boolean)
        End Set
    End Property

#End Region

#Region "LayoutVersion"

    Friend ReadOnly Property RowLayoutVersion() As Integer
        Get
            Return Me._rowLayoutVersion
        End Get
    End Property

    Friend Sub BumpRowLayoutVersion()
        ' Dirties the grid element and the column scroll regions' metrics before advancing the row
        ' layout version, then the grand verify version, so both counters move together.
        Me.DirtyGridElement(True)

        If Not (Me._colScrollRegions Is Nothing) Then
            Me._colScrollRegions.DirtyMetrics()
        End If

        Me._rowLayoutVersion += 1
        Me.BumpGrandVerifyVersion()
    End Sub

#End Region

#Region "IsExportLayout"

    <Browsable(False)> _
    Public ReadOnly Property IsExportLayout() As Boolean
        Get
            ' Read-only to the public; only InternalSetIsExportLayout changes it.
            Return Me._isExportLayout
        End Get
    End Property

    Friend Sub InternalSetIsExportLayout(ByVal exportLayout As Boolean)
        Me._isExportLayout = exportLayout
    End Sub

#End Region

    Friend Property CellGoingIntoEditMode() As UltraGridCell
        Get
            Return Me._cellGoingIntoEditMode
        End Get
        Set(ByVal Value As UltraGridCell)
            Me._cellGoingIntoEditMode = Value
        End Set
    End Property

#Region "UseFixedHeaders"

    <LocalizedCategory("LC_Behavior")> _
    <LocalizedDescription("LDR_UseFixedHeaders")> _
    Public Property UseFixedHeaders() As Boolean
        Get
            Return Me._useFixedHeaders
        End Get
        Set(ByVal Value As Boolean)
            ' A change affects header height, column metrics, synchronized column lists and cell
            ' child elements, so each of those caches is invalidated before the notification.
            If Value <> Me._useFixedHeaders Then
                Me._useFixedHeaders = Value
                Me.BumpColumnHeaderHeightVersionNumber()
                Me.DirtyGridElement(True)
                Me.ColScrollRegions.DirtyMetrics()
                Me.SynchronizedColListsDirty = True
                Me.BumpCellChildElementsCacheVersion()
                Me.BumpFixedHeadersVerifyVersion()
                MyBase.NotifyPropChange(PropertyIds.UseFixedHeaders)
            End If
        End Set
    End Property

    Protected Function ShouldSerializeUseFixedHeaders() As Boolean
        Return Me._useFixedHeaders
    End Function

    Public Sub ResetUseFixedHeaders()
        Me.UseFixedHeaders = False
    End Sub

#End Region

#Region "Resource Images"

    Friend Function GetIconFromResourseAsBitmap(ByVal resourceName As String) As Image
        ' GetManifestResourceStream with a type resolves the name within that type's namespace, so
        ' resourceName is the bare resource name; a missing resource yields Nothing.
        Dim stream As System.IO.Stream = GetType(UltraGrid).Module.Assembly.GetManifestResourceStream(GetType(UltraGrid), resourceName)
        Dim bmp As Bitmap = Nothing

        If Not (stream Is Nothing) Then
            ' The icon is converted to a bitmap, and the icon and stream are released once the
            ' bitmap exists.
            Dim resourceIcon As New Icon(stream)
            bmp = resourceIcon.ToBitmap()
            resourceIcon.Dispose()
            stream.Close()
        End If

        Return bmp
    End Function

    Friend Function GetImageFromResourse(ByVal resourceName As String) As Image
        Dim stream As System.IO.Stream = GetType(UltraGrid).Module.Assembly.GetManifestResourceStream(GetType(UltraGrid), resourceName)
        Dim resourceImage As Image = Nothing

        If Not (stream Is Nothing) Then
            ' The stream is left open: an Image loaded with FromStream needs its stream for as
            ' long as the image lives.
            resourceImage = Image.FromStream(stream)
        End If

        Return resourceImage
    End Function

#End Region

#Region "FixedHeaderOnImage And FixedHeaderOffImage"

    <LocalizedCategory("LC_Appearance")> _
    <LocalizedDescription("LDR_FixedHeaderOnImage")> _
    Public Property FixedHeaderOnImage() As Image
        Get
            If Not (Me._fixedHeaderOnImage Is Nothing) Then
                Return Me._fixedHeaderOnImage
            End If

            Return Me.FixedHeaderOnImageFromResource
        End Get
        Set(ByVal Value As Image)
            If Not (Value Is Me._fixedHeaderOnImage) Then
                Dim gridControl As UltraGrid = TryCast(Me.Grid, UltraGrid)

                ' Compares against the resource field directly, so assigning the resource image
                ' stores Nothing only once that field has been loaded and the grid is an
                ' UltraGrid.
                If Not (gridControl Is Nothing) AndAlso Me._fixedHeaderOnImageFromResource Is Value Then
                    Me._fixedHeaderOnImage = Nothing
                Else
                    Me._fixedHeaderOnImage = Value
                End If

                Me.DirtyGridElement(False, True)
                MyBase.NotifyPropChange(PropertyIds.FixedHeaderOnImage)
            End If
        End Set
    End Property

    Protected Friend Function ShouldSerializeFixedHeaderOnImage() As Boolean
        ' Excludes both Nothing and the resource image itself from serialization.
        Return Not (Me._fixedHeaderOnImage Is Nothing) AndAlso Not (Me._fixedHeaderOnImage Is Me._fixedHeaderOnImageFromResource)
    End Function

    Public Sub ResetFixedHeaderOnImage()
        Me.FixedHeaderOnImage = Nothing
    End Sub

    ''' <summary>
    ''' Lazily loaded off-state resource image, held in its own field apart from the on-state image.
    ''' </summary>
    Private ReadOnly Property FixedHeaderOffImageFromResource() As Image
        Get
            If Me._fixedHeaderOffImageFromResource Is Nothing Then
                Me._fixedHeaderOffImageFromResource = GetImageFromResourse("FixedHeaderOff.bmp")
            End If

            Return Me._fixedHeaderOffImageFromResource
        End Get
    End Property

#End Region

End Class
