' Sets column widths, group membership, visible positions and levels, swaps columns, resolves
' filtering, summary and group-by settings against the band, and sizes cell rectangles and
' auto-resize widths. Width changes and swaps follow one pattern. Clones made with Clone carry the
' proposed values in CloneData. The grid fires BeforeColPosChanged with the clones' headers while
' the live headers are marked as in-before-pos-changed. The live column changes only if the event
' is not cancelled, and AfterColPosChanged then reports the live headers. Column-level settings
' left at Default fall back to the band's resolved value.
#Region " Namespaces and Imports "

Imports System.ComponentModel
Imports System.Drawing
Imports System.Runtime.InteropServices
Imports Infragistics.Shared
Imports Infragistics.Win

#End Region 'Namespaces and Imports


#Region "UltraGridColumn Class"

Partial Public Class UltraGridColumn

    ''' <summary>
    ''' Set to True each time SetWidth applies a width, on both the event path and the direct path;
    ''' also read and written through HasWidthSet.
    ''' </summary>
    Friend _hasWidthSet As Boolean
    ''' <summary>
    ''' Only stored and returned by TempIsGroupByColumn in this code.
    ''' </summary>
    Private _tempIsGroupByColumn As Boolean

    ' This is for when we're resizing and locking columns in groups together.

    ' groupId is only used to restore the group of the column
    ' once the band has been initialized.



#Region "Methods"

#Region "Internal Methods"

    ''' <summary>
    ''' Returns Nothing unless the layout is a display, print or export layout. First/Topmost
    ''' recurse through PrevLinkedListItem until a column has no predecessor, and Last/Bottommost do
    ''' the same through NextLinkedListItem, so those return the end of the chain. For a chain
    ''' A-B-C, calling First from C goes to B, then to A, where Prev is Nothing, so A is returned.
    ''' Next/Below and Prev/Above return only the immediate neighbour, which is Nothing at the ends.
    ''' </summary>
    Friend Function GetSynchronizedCol(ByVal navType As NavigateType) As UltraGridColumn

        If (Not Me.Layout.IsDisplayLayout AndAlso Not Me.Layout.IsPrintLayout AndAlso Not Me.Layout.IsExportLayout) Then
            Return Nothing
        End If

        ' We may need to validate the synch lists if we have any 
        ' dirty bands.
        Me.Layout.ValidateSynchronizedColLists()

        ' Starts as Nothing, so any navType not handled by the Select returns Nothing.
        Dim col As UltraGridColumn = Nothing

        Select Case navType
            Case NavigateType.First, NavigateType.Topmost
                col = Me.PrevLinkedListItem
                If Not col Is Nothing Then
                    col = col.GetSynchronizedCol(navType)
                Else
                    col = Me
                End If
                Exit Select
            Case NavigateType.Last, NavigateType.Bottommost
                col = Me.NextLinkedListItem
                If Not col Is Nothing Then
                    col = col.GetSynchronizedCol(navType)
                Else
                    col = Me
                End If
                Exit Select
            Case NavigateType.Next, NavigateType.Below
                col = Me.NextLinkedListItem
                Exit Select
            Case NavigateType.Prev, NavigateType.Above
                col = Me.PrevLinkedListItem
                Exit Select
        End Select

        Return col
    End Function

    ''' <summary>
    ''' Passes False for enforceColumnMinWidthMaxWidth, so the allowed range comes from
    ''' GetColumnWidthRange rather than MinWidthActual/MaxWidthActual.
    ''' </summary>
    Friend Sub SetWidth(ByVal newWidth As Integer, ByVal byMouse As Boolean, ByVal fireEvents As Boolean, ByVal adjustAllColsInGroup As Boolean, ByVal adjustGroupWidthAlso As Boolean, ByVal syncOtherColumns As Boolean)
        Me.SetWidth(newWidth, byMouse, fireEvents, adjustAllColsInGroup, adjustGroupWidthAlso, syncOtherColumns, False)
    End Sub

    Friend Sub SetWidth(ByVal newWidth As Integer, ByVal byMouse As Boolean, ByVal fireEvents As Boolean, ByVal adjustAllColsInGroup As Boolean, ByVal adjustGroupWidthAlso As Boolean, ByVal syncOtherColumns As Boolean, ByVal enforceColumnMinWidthMaxWidth As Boolean)
        Dim minWidth As Integer = 0
        Dim maxWidth As Integer = 0

        ' With enforcement on, the column's actual min and max are used. Otherwise
        ' GetColumnWidthRange fills both ByRef, depending on whether the change comes from the
        ' mouse and whether the group width may also change.
        If (enforceColumnMinWidthMaxWidth) Then
            minWidth = Me.MinWidthActual
            maxWidth = Me.MaxWidthActual
        Else
            Me.GetColumnWidthRange(byMouse, adjustGroupWidthAlso, minWidth, maxWidth)
        End If

        ' Worked case: range min 20, max 0, request 10. The request is raised to 20, and because 0
        ' is not greater than 20 no upper clamp follows, so 20 is applied.
        newWidth = Math.Max(newWidth, minWidth)

        ' Only limit the width to the maximum width when the maximum
        ' is greater than the minimum width.
        If (maxWidth > minWidth) Then
            newWidth = Math.Min(newWidth, maxWidth)
        End If

        ' The clamped value is compared with the Width property. When they are equal, nothing is
        ' assigned, fired or notified.
        Dim needToAdjustWidth As Boolean = (newWidth <> Me.Width)

        If (Not needToAdjustWidth) Then
            Return
        End If

        ' Captured before any assignment so that the delta handed to SynchColsOnWidthChange is new
        ' minus old; going from 100 to 130 passes +30.
        Dim oldWidth As Integer = Me.GetActualWidth()

        Dim grid As UltraGridBase = Me.Band.Layout.Grid

        ' Before/After events are raised only when the layout is attached to a grid; otherwise the
        ' direct path below is taken even when fireEvents is True.
        Dim controlSupportsBeforeAfterPosChanged As Boolean = Not grid Is Nothing

        If (fireEvents AndAlso controlSupportsBeforeAfterPosChanged) Then

            ' declare the array
            Dim array(0) As ColumnHeader

            Dim clonedCol As UltraGridColumn = Nothing

            If array Is Nothing Then
                Throw New OutOfMemoryException(SR.GetString("LE_Exception_90"))
            End If

            ' initialize a temporary col

            clonedCol = Me.Clone(PosChanged.Sized)

            ' A missing clone or missing CloneData raises OutOfMemoryException before the header
            ' is marked and before any event fires.
            If clonedCol Is Nothing Then
                Throw New OutOfMemoryException(SR.GetString("LE_Exception_91"))
            End If

            If clonedCol.CloneData Is Nothing Then
                Throw New OutOfMemoryException(SR.GetString("LE_Exception_92"))
            End If

            ' set its width to the requested width

            clonedCol.CloneData.width = newWidth

            ' set the new col in the array

            array(0) = clonedCol.Header

            ' Increment in-before-pos-changed count.
            ' 
            Me.Header.SetInBeforePosChanged(True)

            ' fire the beforecolposchanged
            '
            Dim cancel As Boolean
            ' The event receives a one-element header array that holds the clone's header, so
            ' handlers see the proposed width while the live column still has the old one.
            Dim e As BeforeColPosChangedEventArgs = New BeforeColPosChangedEventArgs(PosChanged.Sized, array)
            grid.FireCommonEvent(CommonEventIds.BeforeColPosChanged, e)
            cancel = e.Cancel

            ' Decrement in-before-pos-changed count.
            ' 
            Me.Header.SetInBeforePosChanged(False)

            ' if beforecolposchanged is not cancelled, then resize
            '
            If cancel Then
                ' On cancel, the in-before-pos-changed mark has already been cleared, the width is
                ' left alone and AfterColPosChanged is not raised.
                Return
            End If

            ' initialize the width

            Me._width = clonedCol.CloneData.width
            Me._hasWidthSet = True

            ' On the event path a linked synchronization chain takes precedence. Group columns are
            ' adjusted only when the column has no linked neighbours and adjustAllColsInGroup is
            ' True.
            If syncOtherColumns Then

                If Not Me.NextLinkedListItem Is Nothing OrElse Not Me.PrevLinkedListItem Is Nothing Then
                    ' The width is read back from the clone's CloneData rather than newWidth, so
                    ' the delta reflects whatever width the clone held after BeforeColPosChanged.
                    Me.SynchColsOnWidthChange(Me._width - oldWidth, True)

                    ' A zero synchronizedWidth stays zero; only a width already recorded is
                    ' updated. On this path the update follows the chain synchronization, whereas
                    ' the direct path updates it first.
                    If Me.synchronizedWidth <> 0 Then
                        Me.synchronizedWidth = Me._width
                    End If

                Else

                    If Not Me.Group Is Nothing Then
                        If adjustAllColsInGroup Then
                            Me.Group.AdjustAllColumnWidths(True, False, False, False, False, Me)
                        End If
                    End If
                End If
            End If


            ' notify prop change
            '
            MyBase.NotifyPropChange(PropertyIds.Width)

            ' set the single element array back to contain the original column
            array(0) = Me.Header

            ' The array was refilled with the live header, so AfterColPosChanged reports the real
            ' column after the Width notification.
            grid.FireCommonEvent(CommonEventIds.AfterColPosChanged, New AfterColPosChangedEventArgs(PosChanged.Sized, array))

        Else

            ' set the width

            Me._width = newWidth
            Me._hasWidthSet = True

            ' Direct path used when events are off or there is no grid: the width is assigned at
            ' once with no cancel point.
            If Me.synchronizedWidth <> 0 Then
                Me.synchronizedWidth = Me._width
            End If

            ' The ElseIf means group widths are adjusted when syncing is off or the column is not
            ' in a linked chain, unlike the event path, which adjusts groups only inside the
            ' syncOtherColumns branch.
            If syncOtherColumns AndAlso _
                (Not Me.NextLinkedListItem Is Nothing OrElse Not Me.PrevLinkedListItem Is Nothing) Then
                Me.SynchColsOnWidthChange(Me._width - oldWidth, False)
            ElseIf Not Me.Group Is Nothing Then
                If adjustAllColsInGroup Then
                    Me.Group.AdjustAllColumnWidths(True, False, False, False, False, Me)
                End If
            End If

            ' notify prop change
            '
            MyBase.NotifyPropChange(PropertyIds.Width)

        End If

    End Sub

    <Browsable(False)> _
    Friend Property HasWidthSet() As Boolean
        Get
            Return Me._hasWidthSet
        End Get
        Set(ByVal Value As Boolean)
            Me._hasWidthSet = Value
        End Set
    End Property

    ''' <summary>
    ''' Builds a new snapshot on each read. Level and visible position are narrowed with CShort, and
    ''' for a clone the visible position comes from CloneData.
    ''' </summary>
    Friend ReadOnly Property PositionInfo() As PositionInfo
        Get
            Dim info As PositionInfo = New PositionInfo()
            info.Level = CShort(Me.Level)
            info.Group = Me.Group
            info.VisiblePos = CShort(Me.InternalGetVisiblePosition())
            Return info
        End Get
    End Property

    ''' <summary>
    ''' Writes only into CloneData. A live column has no CloneData and gets False back, so this can
    ''' change only a clone; Swap uses it to give each clone the other column's position.
    ''' </summary>
    Friend Function SetPositionInfo(ByVal posInfo As PositionInfo) As Boolean
        If Me.CloneData Is Nothing Then
            Return False
        End If

        Me.CloneData.visiblePosition = posInfo.VisiblePos
        Me.CloneData.level = posInfo.Level
        Me._cloneData.group = posInfo.Group

        Return True
    End Function

    ''' <summary>
    ''' Throws when the target group belongs to another band. An out-of-range level is clamped to
    ''' the last level: with LevelCount 3, both 5 and -1 become 2. Moving to the group the column
    ''' already has returns early, so the new position and level are ignored. When the new group is
    ''' Nothing, the current group is non-null here, because both Nothing would have hit the early
    ''' return.
    ''' </summary>
    Friend Sub SetGroup(ByVal newGroup As UltraGridGroup, ByVal visiblePosition As Integer, ByVal level As Integer)
        If Not newGroup Is Nothing AndAlso Not newGroup.Band Is Me.Band Then
            Throw New Exception(SR.GetString("LE_Exception_93"))
        End If

        ' an invalid level is moved to the last level of the band
        If level < 0 OrElse level >= Me.Band.LevelCount Then
            level = Me.Band.LevelCount - 1
        End If

        If Me.Group Is newGroup Then
            Return
        End If

        Dim columns As GroupColumnsCollection = If(Not newGroup Is Nothing, newGroup.Columns, Me.Group.Columns)

        If Not newGroup Is Nothing Then
            ' The column is added to the new group's collection before it is removed from the old
            ' one.
            columns.InternalAdd(Me, visiblePosition, level)

            If Not Me._group Is Nothing Then
                Me._group.Columns.InternalRemove(Me)
            End If

            Me._group = newGroup
        Else
            columns.InternalRemove(Me)
            Me._level = 0
            Me._group = Nothing
        End If

        ' The clamped level is stored in both the add and the remove branch before the Group
        ' change is notified.
        Me._level = level

        MyBase.NotifyPropChange(PropertyIds.Group)
    End Sub

    ''' <summary>
    ''' Assigns the sort indicator field directly, with no notification.
    ''' </summary>
    Friend Sub InitSortIndicator(ByVal sortIndicator As SortIndicator)
        Me._sortIndicator = sortIndicator
    End Sub

    ''' <summary>
    ''' Two passes. From EndInit, the stored _groupId (when non-zero) is resolved to a group object
    ''' through the band's Groups. Otherwise the cell appearance holder is pointed at the layout's
    ''' Appearances and the header is bound to this column. RowLayoutColumnInfo is bound in both
    ''' passes.
    ''' </summary>
    Friend Sub InitBand(ByVal band As UltraGridBand, ByVal calledFromEndInit As Boolean)
        Me._band = band

        If calledFromEndInit Then
            If Not Me._band Is Nothing AndAlso Me._groupId <> 0 Then
                Me._group = Me._band.Groups.GetGroupFromInternalID(Me._groupId)
            End If
        Else
            If Not Me._band Is Nothing AndAlso Not Me.cellAppearanceHolder Is Nothing Then
                Me.cellAppearanceHolder.Collection = Me._band.Layout.Appearances
            End If

            If Not Me._header Is Nothing Then
                Me._header.InitColumn(Me)
            End If
        End If

        If Not Me._rowLayoutColumnInfo Is Nothing Then
            Me._rowLayoutColumnInfo.InitColumn(Me)
        End If
    End Sub

    ''' <summary>
    ''' Convenience overload that discards whether the position actually changed.
    ''' </summary>
    Friend Sub InternalSetVisiblePosition(ByVal newVisPos As Integer)
        Dim posChanged As Boolean
        Me.InternalSetVisiblePosition(newVisPos, posChanged)
    End Sub

    ''' <summary>
    ''' Refused on clones, which keep their position in CloneData. A grouped column is positioned
    ''' inside its group's collection, with the position narrowed to Short. Otherwise the band
    ''' positions it. VisiblePosition is notified only when the collection reports a real change.
    ''' </summary>
    Friend Sub InternalSetVisiblePosition(ByVal newVisPos As Integer, <Out()> ByRef posChanged As Boolean)
        If Not Me._cloneData Is Nothing Then
            Throw New NotSupportedException(SR.GetString("LE_NotSupportedException_95"))
        End If

        posChanged = False

        If Not Me.Group Is Nothing Then
            Dim columns As GroupColumnsCollection = Me.Group.Columns

            If columns Is Nothing Then
                Throw New OutOfMemoryException()
            End If

            columns.SetVisiblePosition(Me, CShort(newVisPos), posChanged)
        Else
            Me.Band.SetVisiblePosition(Me, newVisPos, posChanged)
        End If

        If posChanged Then
            MyBase.NotifyPropChange(PropertyIds.VisiblePosition)
        End If
    End Sub

    ''' <summary>
    ''' Returns early when the level is unchanged. With notify False the field is simply stored.
    ''' With notify True the group's collection is asked to move the column, and the field is stored
    ''' only when a group and its collection exist. Level is notified on every call that got past
    ''' the early return.
    ''' </summary>
    Friend Sub InternalSetLevel(ByVal level As Integer, ByVal notify As Boolean)
        If Me._level = level Then
            Return
        End If

        If Not notify Then
            Me._level = level
        Else
            Dim grp As UltraGridGroup = Me.Group

            If Not grp Is Nothing Then
                Dim columns As GroupColumnsCollection = grp.Columns

                If Not columns Is Nothing Then
                    Dim levelChanged As Boolean = True
                    columns.SetLevel(Me, CShort(level), levelChanged)
                    Me._level = level
                End If
            End If
        End If

        MyBase.NotifyPropChange(PropertyIds.Level)
    End Sub

    ''' <summary>
    ''' Sets the group reference only; collections are not updated and nothing is notified.
    ''' </summary>
    Friend Sub InternalSetGroup(ByVal group As UltraGridGroup)
        Me._group = group
    End Sub

    ''' <summary>
    ''' Different groups: each column is placed with SetGroup at the other's saved group, position
    ''' and level, swapColumn first. Same non-null group: the group collection swaps them. Both
    ''' ungrouped: each gets the other's visible position and level, each in its own Try, so a
    ''' failure for one column does not stop the other.
    ''' </summary>
    Friend Sub InternalSwapPosition(ByVal swapColumn As UltraGridColumn, ByVal thisColInfo As PositionInfo, ByVal swapColInfo As PositionInfo)
        If Not thisColInfo.Group Is swapColInfo.Group Then
            swapColumn.SetGroup(thisColInfo.Group, thisColInfo.VisiblePos, thisColInfo.Level)
            Me.SetGroup(swapColInfo.Group, swapColInfo.VisiblePos, swapColInfo.Level)
            Return
        End If

        If Not thisColInfo.Group Is Nothing OrElse Not swapColInfo.Group Is Nothing Then
            ' Reached only when both infos share the same non-null group. In Swap, thisColInfo is
            ' taken from this live column, so Me.Group is that group.
            Dim columns As GroupColumnsCollection = Me.Group.Columns

            If Not columns Is Nothing Then
                columns.Swap(Me, swapColumn)
            End If
        Else
            Try
                Me.InternalSetVisiblePosition(swapColInfo.VisiblePos)
                Me.InternalSetLevel(swapColInfo.Level, True)
            Catch
            End Try

            Try
                swapColumn.InternalSetVisiblePosition(thisColInfo.VisiblePos)
                swapColumn.InternalSetLevel(thisColInfo.Level, True)
            Catch
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Clones answer from CloneData. Grouped columns ask the group collection, and -1 stays if it
    ''' does not fill the position. Ungrouped columns ask the band.
    ''' </summary>
    Friend Function InternalGetVisiblePosition() As Integer
        If Not Me._cloneData Is Nothing Then
            Return Me._cloneData.visiblePosition
        End If

        If Not Me._group Is Nothing Then
            Dim columns As GroupColumnsCollection = Me._group.Columns

            If columns Is Nothing Then
                Throw New OutOfMemoryException()
            End If

            Dim visiblePosition As Integer = -1
            columns.GetVisiblePosition(Me, visiblePosition)
            Return visiblePosition
        End If

        Return Me.Band.GetVisiblePosition(Me)
    End Function

    ''' <summary>
    ''' Swapping is supported only on an UltraGrid; any other grid type throws
    ''' NotSupportedException.
    ''' </summary>
    Friend Sub Swap(ByVal swapColumn As UltraGridColumn)
        Dim grid As UltraGrid = TryCast(Me.Band.Layout.Grid, UltraGrid)

        If grid Is Nothing Then
            Throw New NotSupportedException(SR.GetString("LE_NotSupportedException_96"))
        End If

        If Not swapColumn Is Nothing AndAlso Not grid Is Nothing Then
            Dim list As ArrayList = New ArrayList(2)

            If list Is Nothing Then
                Return
            End If

            ' Both clones are made with PosChanged.Swapped. If either clone or its CloneData is
            ' missing, the method returns without firing anything.
            Dim thisClone As UltraGridColumn = Me.Clone(PosChanged.Swapped)
            Dim swapClone As UltraGridColumn = swapColumn.Clone(PosChanged.Swapped)

            If thisClone Is Nothing OrElse swapClone Is Nothing OrElse _
                thisClone.CloneData Is Nothing OrElse swapClone.CloneData Is Nothing Then
                Return
            End If

            Dim fixedStateSwapped As Boolean = False
            ' Fixed state is exchanged only when the active column scroll region allows fixed
            ' headers and the band has no groups. The clones get each other's resolved fixed flag
            ' so handlers see the result.
            Dim scrollRegion As ColScrollRegion = _
                If(Not Me.Band Is Nothing AndAlso Not Me.Band.Layout Is Nothing, Me.Band.Layout.ActiveColScrollRegion, Nothing)
            Dim thisFixed As Boolean = False
            Dim swapFixed As Boolean = False
            ' Visible positions are read from the headers before anything moves, for the direct
            ' header exchange in the fixed-swap case.
            Dim thisVisiblePos As Integer = Me.Header.VisiblePosition
            Dim swapVisiblePos As Integer = swapColumn.Header.VisiblePosition

            If Not scrollRegion Is Nothing AndAlso Me.Band.AreFixedHeadersAllowed(scrollRegion) AndAlso Not Me.Band.HasGroups Then
                thisFixed = thisClone.Header.FixedResolved
                swapFixed = swapClone.Header.FixedResolved

                If thisFixed <> swapFixed Then
                    thisClone.Header.InternalSetFixed(swapFixed)
                    swapClone.Header.InternalSetFixed(thisFixed)
                    fixedStateSwapped = True
                End If
            End If

            ' Each clone receives the other column's position info, so BeforeColPosChanged shows
            ' the layout as it will be after the swap.
            Dim thisPosInfo As PositionInfo = Me.PositionInfo
            Dim swapPosInfo As PositionInfo = swapColumn.PositionInfo

            thisClone.SetPositionInfo(swapPosInfo)
            swapClone.SetPositionInfo(thisPosInfo)

            ' Inserting at 0 twice leaves the list as [swapClone, thisClone]; the After list below
            ' uses the same order with live columns.
            list.Insert(0, thisClone)
            list.Insert(0, swapClone)

            ' Both live headers are marked for the duration of the Before event and unmarked
            ' before the cancel check, so a cancel leaves no mark behind.
            Me.Header.SetInBeforePosChanged(True)
            swapColumn.Header.SetInBeforePosChanged(True)

            Dim beforeArgs As BeforeColPosChangedEventArgs = New BeforeColPosChangedEventArgs(PosChanged.Swapped, DragStrategy.ToColumnHeaderArray(list.ToArray()))
            grid.FireBeforeColPosChanged(beforeArgs)

            Me.Header.SetInBeforePosChanged(False)
            swapColumn.Header.SetInBeforePosChanged(False)

            If beforeArgs.Cancel Then
                Return
            End If

            ' When fixed states differ, the headers exchange fixed flags and visible position
            ' values directly. The band's fixed-header verify version is bumped and both headers
            ' raise fixed-changed, while group and level are left untouched. Otherwise
            ' InternalSwapPosition does the move.
            If fixedStateSwapped Then
                Me.Header.InternalSetFixed(swapFixed)
                swapColumn.Header.InternalSetFixed(thisFixed)
                Me.Header.InternalSetVisiblePosValue(swapVisiblePos)
                swapColumn.Header.InternalSetVisiblePosValue(thisVisiblePos)
                Me.Band.BumpFixedHeadersVerifyVersion(True)
                swapColumn.Header.NotifyFixedChanged()
                Me.Header.NotifyFixedChanged()
            Else
                Me.InternalSwapPosition(swapColumn, thisPosInfo, swapPosInfo)
            End If

            list.Clear()
            list.Insert(0, Me)
            list.Insert(0, swapColumn)

            grid.FireAfterColPosChanged(New AfterColPosChangedEventArgs(PosChanged.Swapped, DragStrategy.ToColumnHeaderArray(list.ToArray())))

            list.Clear()
        End If
    End Sub

    ''' <summary>
    ''' True for every resolved band setting except NotAllowed; evaluates the same as
    ''' IsSwappingAllowed.
    ''' </summary>
    Friend ReadOnly Property AllowSwapping() As Boolean
        Get
            Dim colSwapping As AllowColSwapping = Me.Band.AllowColSwappingResolved

            Return Not (colSwapping = AllowColSwapping.NotAllowed)
        End Get
    End Property

#End Region 'Internal Methods

#End Region 'Methods

#Region "Properties"

#Region "Public Properties"

#Region "AllowRowFiltering"

    ''' <summary>
    ''' Determines whether row filtering is allowed on this column (the default is <b>Default</b>).
    ''' </summary>
    ''' <remarks>
    ''' <p class="body">When the value is <b>Default</b>, the setting of the band is used.</p>
    ''' </remarks>
    <LocalizedDescription("LDR_Column_AllowRowFiltering")> _
    Public Property AllowRowFiltering() As DefaultableBoolean
        Get
            ' Returns the raw setting, including Default; AllowRowFilteringResolved applies the
            ' band fallback.
            Return Me._allowRowFiltering
        End Get
        Set(ByVal Value As DefaultableBoolean)
            ' An invalid value is rejected only when it differs from the current one. The
            ' field is assigned before the change is notified, as in AllowRowSummaries.
            If Me._allowRowFiltering <> Value Then
                If Not [Enum].IsDefined(GetType(DefaultableBoolean), Value) Then
                    Throw New InvalidEnumArgumentException(SR.GetString("LE_ArgumentException_104"), CInt(Value), GetType(DefaultableBoolean))
                End If

                Me._allowRowFiltering = Value

                MyBase.NotifyPropChange(PropertyIds.AllowRowFiltering, Nothing)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Serialized only when the column overrides Default.
    ''' </summary>
    Protected Function ShouldSerializeAllowRowFiltering() As Boolean
        Return DefaultableBoolean.Default <> Me._allowRowFiltering
    End Function

    <EditorBrowsable(EditorBrowsableState.Advanced)> _
    Public Sub ResetAllowRowFiltering()
        Me.AllowRowFiltering = DefaultableBoolean.Default
    End Sub

    ''' <summary>
    ''' The column's own value wins when it is not Default; otherwise the band's resolved value is
    ''' returned.
    ''' </summary>
    Friend ReadOnly Property AllowRowFilteringResolved() As DefaultableBoolean
        Get
            If Me.ShouldSerializeAllowRowFiltering Then
                Return Me.AllowRowFiltering
            Else
                Return Me.Band.AllowRowFilteringResolved
            End If
        End Get
    End Property

#End Region 'AllowRowFiltering

#Region "AllowRowSummaries"

    ''' <summary>
    ''' Determines whether row summaries are available for this column (the default is <b>Default</b>).
    ''' </summary>
    ''' <remarks>
    ''' <p class="body">When the value is <b>Default</b>, the setting of the band is used.</p>
    ''' <p class="body">The <b>BasedOnDataType</b> settings allow summaries only for numeric columns.</p>
    ''' </remarks>
    <LocalizedDescription("LDR_Column_AllowRowSummaries")> _
    Public Property AllowRowSummaries() As AllowRowSummaries
        Get
            Return Me._allowRowSummaries
        End Get
        Set(ByVal Value As AllowRowSummaries)
            If Me.AllowRowSummaries <> Value Then
                If Not [Enum].IsDefined(GetType(AllowRowSummaries), Value) Then
                    Throw New InvalidEnumArgumentException(SR.GetString("LE_ArgumentException_314"), CInt(Value), GetType(AllowRowSummaries))
                End If

                Me._allowRowSummaries = Value

                MyBase.NotifyPropChange(PropertyIds.AllowRowSummaries, Nothing)
            End If
        End Set
    End Property

    ''' <summary>
    ''' An exact Type match against eleven integral, floating-point and Decimal types. Nullable
    ''' numeric types, Char and any other type give False.
    ''' </summary>
    Friend ReadOnly Property IsColumnNumeric() As Boolean
        Get
            Dim valueType As System.Type = Me.DataType

            If GetType(Int32) Is valueType _
            OrElse GetType(UInt32) Is valueType _
            OrElse GetType(Int16) Is valueType _
            OrElse GetType(UInt16) Is valueType _
            OrElse GetType(Int64) Is valueType _
            OrElse GetType(UInt64) Is valueType _
            OrElse GetType(Single) Is valueType _
            OrElse GetType(Double) Is valueType _
            OrElse GetType(Decimal) Is valueType _
            OrElse GetType(Byte) Is valueType _
            OrElse GetType(SByte) Is valueType _
            Then
                Return True
            End If

            Return False
        End Get
    End Property

    ''' <summary>
    ''' The column's value is used unless it is Default, in which case the band's resolved value is
    ''' used. Both single-summary settings count, whatever the column's data type.
    ''' </summary>
    Friend ReadOnly Property SingleSummariesOnly() As Boolean
        Get
            ' Use the column override if it 
            ' is not default
            Dim allowed As AllowRowSummaries = Me.AllowRowSummaries
            If allowed = Infragistics.Win.UltraWinGrid.AllowRowSummaries.Default Then
                allowed = Me.Band.AllowRowSummariesResolved
            End If

            Return Infragistics.Win.UltraWinGrid.AllowRowSummaries.SingleSummary = allowed _
                OrElse Infragistics.Win.UltraWinGrid.AllowRowSummaries.SingleSummaryBasedOnDataType = allowed
        End Get
    End Property

    ''' <summary>
    ''' False when there is no layout or the grid is not an UltraGrid. True and SingleSummary allow
    ''' summaries outright; the two BasedOnDataType settings allow them only for numeric columns.
    ''' For example, band BasedOnDataType with column Default gives True for Double and False for
    ''' String.
    ''' </summary>
    Friend ReadOnly Property AllowRowSummariesResolved() As Boolean
        Get

            If Me.Layout Is Nothing OrElse Not TypeOf Me.Layout.Grid Is UltraGrid Then Return False

            ' Use the column override if it 
            ' is not default
            Dim allowed As AllowRowSummaries = Me.AllowRowSummaries
            If allowed = Infragistics.Win.UltraWinGrid.AllowRowSummaries.Default Then
                allowed = Me.Band.AllowRowSummariesResolved
            End If

            Select Case allowed
                Case Infragistics.Win.UltraWinGrid.AllowRowSummaries.True
                    Return True
                Case Infragistics.Win.UltraWinGrid.AllowRowSummaries.False
                    Return False
                Case Infragistics.Win.UltraWinGrid.AllowRowSummaries.BasedOnDataType
                    Return Me.IsColumnNumeric
                Case Infragistics.Win.UltraWinGrid.AllowRowSummaries.SingleSummary
                    Return True
                Case Infragistics.Win.UltraWinGrid.AllowRowSummaries.SingleSummaryBasedOnDataType
                    Return Me.IsColumnNumeric
                Case Else
                    Return False
            End Select
        End Get
    End Property

    Protected Function ShouldSerializeAllowRowSummaries() As Boolean
        Return Infragistics.Win.UltraWinGrid.AllowRowSummaries.Default <> Me._allowRowSummaries
    End Function

    <EditorBrowsable(EditorBrowsableState.Advanced)> _
    Public Sub ResetAllowRowSummaries()
        Me.AllowRowSummaries = Infragistics.Win.UltraWinGrid.AllowRowSummaries.Default
    End Sub

#End Region 'AllowRowSummaries

#Region "AllowGroupBy"

    ''' <summary>
    ''' The AllowGroupBy getter already substitutes the band's resolved value, so the first branch
    ''' is taken only when both the column and the band are Default. A band resolved to False
    ''' overrides a column set to True; otherwise the column's explicit value is returned.
    ''' </summary>
    Friend ReadOnly Property AllowGroupByResolved() As DefaultableBoolean
        Get
            If Me.AllowGroupBy = DefaultableBoolean.Default Then
                Return Me.Band.AllowGroupByResolved
            End If
            If DefaultableBoolean.False = Me.Band.AllowGroupByResolved Then
                Return DefaultableBoolean.False
            Else
                Return Me.AllowGroupBy
            End If
        End Get
    End Property

    '''	<summary>
    '''	<para>Gets or sets a value that determines whether rows can be grouped by this column.</para>
    '''	</summary>
    '''	<remarks>
    '''	<p class="body">When the value is <b>Default</b>, the setting of the band is returned.</p>
    '''	</remarks>
    <LocalizedCategory("LC_Behavior"), LocalizedDescription("LD_AppearanceCache_P_AllowGroupBy")> _
    Public Property AllowGroupBy() As DefaultableBoolean
        Get
            ' Callers see Default only when the field is Default and the band also resolves to
            ' Default.
            If Me._allowGroupBy = DefaultableBoolean.Default Then
                Return Me.Band.AllowGroupByResolved
            Else
                Return Me._allowGroupBy
            End If
        End Get
        Set(ByVal Value As DefaultableBoolean)
            ' The comparison uses the raw field. An undefined value throws ArgumentException only
            ' when it differs from the stored one.
            If Value <> Me._allowGroupBy Then
                If Not [Enum].IsDefined(GetType(DefaultableBoolean), Value) Then
                    Throw New ArgumentException(SR.GetString("LE_ArgumentException_98"))
                End If

                Me._allowGroupBy = Value

                ' notifyPropChange 
                '
                MyBase.NotifyPropChange(PropertyIds.AllowGroupBy, Nothing)
            End If
        End Set
    End Property

#End Region ' AllowGroupBy

#Region "IsGroupByColumn"

    '''	<summary>
    '''	<para>Gets a value indicating whether the rows of the band are grouped by this column.</para>
    '''	</summary>
    '''	<remarks>
    '''	<p class="body">Returns <b>False</b> when the view style of the layout does not support group-by rows.</p>
    '''	</remarks>
    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property IsGroupByColumn() As Boolean
        Get
            ' The raw flag counts only when the view style supports group-by rows. With no layout
            ' or no view style implementation, the raw flag alone decides.
            Return Me._isGroupByColumn AndAlso _
                    (Me.Layout Is Nothing OrElse Me.Layout.ViewStyleImpl Is Nothing OrElse Me.Layout.ViewStyleImpl.SupportsGroupByRows)
        End Get
    End Property

    ''' <summary>
    ''' Sort direction for grouping: an existing Ascending or Descending is kept, while None or
    ''' Disabled becomes Ascending. Disabled is reset to None first. Grouping registers the column
    ''' as a sorted column with the band. Ungrouping removes it from SortedColumns when it is found,
    ''' and any exception from the lookup or removal is swallowed.
    ''' </summary>
    Friend Sub SetGroupByColumnStatus(ByVal groupedBy As Boolean)
        If groupedBy <> Me._isGroupByColumn Then
            Dim sortDirection As SortIndicator = Infragistics.Win.UltraWinGrid.SortIndicator.Ascending

            If Me.SortIndicator <> Infragistics.Win.UltraWinGrid.SortIndicator.None AndAlso _
                Infragistics.Win.UltraWinGrid.SortIndicator.Disabled <> Me.SortIndicator Then
                sortDirection = Me.SortIndicator
            End If

            If Infragistics.Win.UltraWinGrid.SortIndicator.Disabled = Me._sortIndicator Then
                Me._sortIndicator = Infragistics.Win.UltraWinGrid.SortIndicator.None
            End If

            If groupedBy Then
                Me.Band.SetSortedColumn(Me, sortDirection, True, False)
            ElseIf Me.Band.HasSortedColumns AndAlso Me.Band.SortedColumns.Count > 0 Then
                Try
                    Dim index As Integer = Me.Band.SortedColumns.GetColumnIndex(Me)

                    If index >= 0 Then
                        Me.Band.SortedColumns.Remove(index)
                    End If
                Catch
                End Try
            End If

            MyBase.NotifyPropChange(PropertyIds.IsGroupByColumn, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Ascending becomes Descending; any other indicator becomes Ascending. The flipped value is
    ''' put in the field only while BeforeSortChange runs, so handlers see the new direction, and it
    ''' is restored before the cancel check. The process mode defaults to Lazy and can be changed by
    ''' the event. Without an UltraGrid, the indicator still toggles but no events fire and rows are
    ''' not re-sorted here.
    ''' </summary>
    Friend Sub ClickGroupByButton()
        Dim grid As UltraGrid = TryCast(Me.Band.Layout.Grid, UltraGrid)
        Dim sortProcessMode As ProcessMode = ProcessMode.Lazy

        If Not grid Is Nothing Then
            ' temporarily set the new sort direction so the before event sees it
            Dim oldSortIndicator As SortIndicator = Me._sortIndicator

            If Infragistics.Win.UltraWinGrid.SortIndicator.Ascending = Me.SortIndicator Then
                Me._sortIndicator = Infragistics.Win.UltraWinGrid.SortIndicator.Descending
            Else
                Me._sortIndicator = Infragistics.Win.UltraWinGrid.SortIndicator.Ascending
            End If

            Dim e As BeforeSortChangeEventArgs = New BeforeSortChangeEventArgs(Me.Band, Me.Band.SortedColumns)
            grid.FireEvent(GridEventIds.BeforeSortChange, e)

            Me._sortIndicator = oldSortIndicator

            If e.Cancel Then
                Return
            End If

            sortProcessMode = e.ProcessMode
        End If

        If Infragistics.Win.UltraWinGrid.SortIndicator.Ascending = Me.SortIndicator Then
            Me.InternalSetSortIndicator(Infragistics.Win.UltraWinGrid.SortIndicator.Descending)
        Else
            Me.InternalSetSortIndicator(Infragistics.Win.UltraWinGrid.SortIndicator.Ascending)
        End If

        ' Sorted columns are told of the change and the grid element is dirtied before rows are
        ' re-sorted and filtered with the chosen process mode.
        Me.Band.SortedColumns.OnSortChanged()
        Me._band.Layout.DirtyGridElement()

        If Not grid Is Nothing Then
            grid.Rows.EnsureSortedAndFilteredHelper(sortProcessMode, Me.Band)

            Dim afterArgs As BandEventArgs = New BandEventArgs(Me.Band)
            grid.FireEvent(GridEventIds.AfterSortChange, afterArgs)
        End If
    End Sub

#End Region ' IsGroupByColumn

#End Region 'Public Properties

#Region "Private/Internal Properties"

#Region "TempIsGroupByColumn"

    Friend Property TempIsGroupByColumn() As Boolean
        Get
            Return Me._tempIsGroupByColumn
        End Get
        Set(ByVal Value As Boolean)
            Me._tempIsGroupByColumn = Value
        End Set
    End Property

#End Region ' TempIsGroupByColumn

#End Region 'Private/Internal Properties

#Region "Methods"

#Region "Public Methods"

#Region "ResetIsGroupByColumn"

    ''' <summary>
    ''' Uses the effective IsGroupByColumn, so a column grouped under a view style without group-by
    ''' rows is not serialized.
    ''' </summary>
    Protected Function ShouldSerializeIsGroupByColumn() As Boolean
        Return Me.IsGroupByColumn
    End Function

    ''' <summary>
    ''' Goes through SetGroupByColumnStatus(False), which also drops the column from the band's
    ''' sorted columns.
    ''' </summary>
    <EditorBrowsable(EditorBrowsableState.Advanced)> _
    Public Sub ResetIsGroupByColumn()
        Me.SetGroupByColumnStatus(False)
    End Sub

#End Region ' ResetIsGroupByColumn

#End Region 'Public Methods

#Region "Internal Methods"

    ''' <summary>
    ''' Sets only the raw flag: no sort changes and no property notification. It bumps the band's
    ''' fixed-header verify version when a band exists, and does nothing when the value is
    ''' unchanged.
    ''' </summary>
    Friend Sub InternalSetIsGroupByColumn(ByVal val As Boolean)
        If Me._isGroupByColumn = val Then Return

        Me._isGroupByColumn = val

        If Me.Band Is Nothing Then Return
        Me.Band.BumpFixedHeadersVerifyVersion()
    End Sub

    ''' <summary>
    ''' Raw flag, without the view-style check made by IsGroupByColumn.
    ''' </summary>
    Friend Function InternalGetIsGroupByColumn() As Boolean
        Return Me._isGroupByColumn
    End Function

    Protected Function ShouldSerializeAllowGroupBy() As Boolean
        Return Me._allowGroupBy <> DefaultableBoolean.Default
    End Function

    <EditorBrowsable(EditorBrowsableState.Advanced)> _
    Public Sub ResetAllowGroupBy()
        Me.AllowGroupBy = DefaultableBoolean.Default
    End Sub

#End Region 'Internal Methods

#Region "Private Methods"

#Region "IsSwappingAllowed()"

    Friend ReadOnly Property IsSwappingAllowed() As Boolean
        Get
            Dim allowColSwapping As AllowColSwapping = Me.Band.AllowColSwappingResolved

            Return Not (allowColSwapping = Infragistics.Win.UltraWinGrid.AllowColSwapping.NotAllowed)
        End Get
    End Property

#End Region 'IsSwappingAllowed()

#End Region 'Private Methods

#End Region 'Methods

#End Region 'Properties

#Region "Friend Properties and Methods"

#Region "CreateSwapList()"

    ''' <summary>
    ''' Adds the band's fix/unfix item for this header first, then one entry per other column that
    ''' is not chaptered or hidden and passes the fixed-header and group rules, using the column as
    ''' value and the header caption as text.
    ''' </summary>
    Friend Sub CreateSwapList(ByVal swapDropDown As ValueList)

        ' A missing Columns collection returns before anything is added to the drop-down.
        Dim columns As ColumnsCollection = Me.Band.Columns

        If columns Is Nothing Then
            Return
        End If

        Dim scrollRegion As ColScrollRegion = _
            If(Not Me.Band Is Nothing AndAlso _
                Not Me.Band.Layout Is Nothing, Me.Band.Layout.ActiveColScrollRegion, Nothing)

        Me.Band.AddSwapDropdownFixUnfixItem(swapDropDown, _
            Me.Header)

        For i As Integer = 0 To columns.Count - 1
            Dim column As UltraGridColumn = columns(i)

            If Not column Is Me AndAlso _
                Not column.IsChaptered AndAlso _
                Not column.Hidden Then

                ' Same band-level value on every pass; it matters only for the WithinGroup check
                ' below.
                Dim colAllowColSwapping As AllowColSwapping = Me.Band.AllowColSwappingResolved

                ' Do not allow swapping of columns that are fixed with
                ' columns that are not fixed when fixing is allowed for the band.
                '
                If Not scrollRegion Is Nothing AndAlso _
                    Me.Band.AreFixedHeadersAllowed(scrollRegion) Then

                    ' When either column is grouped, both must be. Fixing then happens on group
                    ' headers: a column with a different fixed state needs both group headers to
                    ' allow fixing, and a column with the same fixed state needs both group
                    ' headers to agree on whether fixing is allowed.
                    If Not Me.Group Is Nothing OrElse _
                        Not column.Group Is Nothing Then

                        ' both columns must be in a group
                        If Me.Group Is Nothing OrElse _
                            column.Group Is Nothing Then
                            Continue For
                        End If

                        If Me.Band.IsHeaderFixed(scrollRegion, Me.Header) <> _
                            Me.Band.IsHeaderFixed(scrollRegion, column.Header) Then
                            ' With groups in effect the fixing is done for the group
                            ' headers, so both groups must allow fixing.
                            '
                            If FixedHeaderIndicator.None = Me.Group.Header.FixedHeaderIndicatorResolved OrElse _
                                FixedHeaderIndicator.None = column.Group.Header.FixedHeaderIndicatorResolved Then
                                Continue For
                            End If
                        ElseIf (FixedHeaderIndicator.None = Me.Group.Header.FixedHeaderIndicatorResolved) <> _
                            (FixedHeaderIndicator.None = _
                            column.Group.Header.FixedHeaderIndicatorResolved) Then
                            Continue For
                        End If
                    ElseIf Me.Band.IsHeaderFixed(scrollRegion, Me.Header) <> _
                        Me.Band.IsHeaderFixed(scrollRegion, column.Header) AndAlso _
                        (FixedHeaderIndicator.None = _
                        Me.Header.FixedHeaderIndicatorResolved OrElse _
                        FixedHeaderIndicator.None = _
                        column.Header.FixedHeaderIndicatorResolved) Then
                        Continue For
                    End If
                End If

                ' WithinGroup needs the same group; two ungrouped columns both have Nothing and so
                ' pass.
                If colAllowColSwapping = AllowColSwapping.WithinGroup Then
                    If Not Me.Group Is column.Group Then
                        Continue For
                    End If
                End If

                swapDropDown.ValueListItems.Add(column, column.Header.Caption)
            End If
        Next

    End Sub

#End Region 'CreateSwapList()

#Region "Rectangle Adjustments"

    ''' <summary>
    ''' Insets a cell rectangle for row borders. Each inset is capped so that it never exceeds half
    ''' the side minus one and the border thickness. For 100x20 with thickness 1, the caps are 48
    ''' and 8, so both insets are 1. The top moves down 1 and the height becomes 19. Only the top
    ''' edge is trimmed vertically.
    ''' </summary>
    Friend Sub AdjustForRowBorders(ByRef rect As Rectangle)
        Dim borderStyle As UIElementBorderStyle = Me.Band.BorderStyleRowResolved
        Dim borderThickness As Integer = Me.Layout.GetBorderThickness(borderStyle)

        If borderThickness < 1 Then
            Return
        End If

        Dim maxHorizontal As Integer = rect.Width \ 2 - (1 + borderThickness)
        Dim maxVertical As Integer = rect.Height \ 2 - (1 + borderThickness)
        Dim vertical As Integer = Math.Max(0, Math.Min(borderThickness, maxVertical))
        Dim horizontal As Integer = Math.Max(0, Math.Min(borderThickness, maxHorizontal))

        rect.Offset(0, vertical)
        rect.Height -= vertical

        If horizontal < 1 Then
            Return
        End If

        ' The first column is trimmed on the left unless the layout can merge adjacent borders and
        ' a row selector is shown to supply that border.
        If Me.FirstItem Then
            If Not Me.Layout.CanMergeAdjacentBorders(Me._band.BorderStyleRowResolved) OrElse Me._band.RowSelectorExtent < 1 Then
                rect.X += horizontal
                rect.Width -= horizontal
            End If
        End If

        ' The last column is trimmed on the right by the same horizontal amount.
        If Me.LastItem Then
            rect.Width -= horizontal
        End If
    End Sub

    ''' <summary>
    ''' Moves the rectangle to the row's offset for the column's display level and caps its height
    ''' at that level's height without passing the original bottom. Top 100, bottom 160, offset 20,
    ''' level height 25 gives top 120 and height 25.
    ''' </summary>
    Friend Sub AdjustForCellLevel(ByRef rect As Rectangle, ByVal Row As UltraGridRow)
        Dim bottom As Integer = rect.Bottom
        Dim displayLevel As Integer = Me.GetDisplayLevel()

        rect.Offset(0, Row.GetLevelOffset(displayLevel, True))
        rect.Height = Math.Min(bottom - rect.Top, Row.GetLevelHeight(displayLevel))
    End Sub

    ''' <summary>
    ''' Shrinks every side by the band's cell spacing, capped as in AdjustForRowBorders but using
    ''' the layout's border style. Spacing 2 on 60x18 with border 1 gives caps of 28 and 7, so both
    ''' insets are 2 and the size becomes 56x14.
    ''' </summary>
    Friend Sub AdjustForCellSpacing(ByRef rect As Rectangle)
        Dim cellSpacing As Integer = Me._band.CellSpacingResolved

        If cellSpacing < 1 Then
            Return
        End If

        Dim borderThickness As Integer = Me.Layout.GetBorderThickness(Me._band.Layout.BorderStyle)
        Dim maxHorizontal As Integer = rect.Width \ 2 - (1 + borderThickness)
        Dim maxVertical As Integer = rect.Height \ 2 - (1 + borderThickness)
        Dim vertical As Integer = Math.Max(0, Math.Min(cellSpacing, maxVertical))
        Dim horizontal As Integer = Math.Max(0, Math.Min(cellSpacing, maxHorizontal))

        rect.Inflate(-horizontal, -vertical)
    End Sub

#End Region 'Rectangle Adjustments

#Region "Auto Resize"

    ''' <summary>
    ''' An explicit positive _minWidth wins. Otherwise button, check box and drop-down styles
    ''' default to the system vertical scroll bar width, other styles to 8, and XP-themed headers
    ''' add 6. With a scroll bar width of 17, a CheckBox column with themed headers gets 23.
    ''' </summary>
    Protected Function GetMinWidth() As Integer
        If Me._minWidth > 0 Then
            Return Me._minWidth
        End If

        Dim defaultMinWidth As Integer = 0

        Select Case Me.GetStyleResolved(Nothing)
            Case ColumnStyle.EditButton, _
                ColumnStyle.CheckBox, _
                ColumnStyle.TriStateCheckBox, _
                ColumnStyle.DropDown, _
                ColumnStyle.DropDownList, _
                ColumnStyle.DropDownValidate, _
                ColumnStyle.DropDownCalendar
                defaultMinWidth = System.Windows.Forms.SystemInformation.VerticalScrollBarWidth
            Case Else
                defaultMinWidth = 8
        End Select

        If Not Me.Band Is Nothing AndAlso Me.Band.HeaderStyleResolved = HeaderStyle.XPThemed Then
            defaultMinWidth += 6
        End If

        Return Math.Max(Me._minWidth, defaultMinWidth)
    End Function

    ''' <summary>
    ''' nRows must be positive; the rows collection is left as Nothing.
    ''' </summary>
    Public Sub PerformAutoResize(ByVal nRows As Integer)
        If nRows <= 0 Then
            Throw New ArgumentOutOfRangeException("nRows", nRows, SR.GetString("LER_ArgumentException_3"))
        End If

        Me.PerformAutoResizeHelper(Nothing, nRows)
    End Sub

    Friend Sub PerformAutoResize(ByVal rows As RowsCollection, ByVal nRows As Integer)
        If nRows <= 0 Then
            Throw New ArgumentOutOfRangeException("nRows", nRows, SR.GetString("LER_ArgumentException_3"))
        End If

        Me.PerformAutoResizeHelper(rows, nRows)
    End Sub

    ''' <summary>
    ''' AllRowsInBand maps to 0 rows; every other value, None included, maps to -1, just as
    ''' VisibleRows does.
    ''' </summary>
    Public Sub PerformAutoResize(ByVal autoSizeType As PerformAutoSizeType)
        Me.PerformAutoResizeHelper(Nothing, If(PerformAutoSizeType.AllRowsInBand = autoSizeType, 0, -1))
    End Sub

    ''' <summary>
    ''' Same row mapping, with includeHeader forwarded to the helper and the helper's result
    ''' discarded.
    ''' </summary>
    Public Sub PerformAutoResize(ByVal autoSizeType As PerformAutoSizeType, ByVal includeHeader As Boolean)
        Me.PerformAutoResizeHelper(Nothing, If(PerformAutoSizeType.AllRowsInBand = autoSizeType, 0, -1), True, includeHeader, True)
    End Sub

    Public Sub PerformAutoResize()
        Me.PerformAutoResize(PerformAutoSizeType.VisibleRows)
    End Sub

    ''' <summary>
    ''' With None, a header-only measurement uses 0 rows and False as the last argument, while
    ''' excluding the header returns the current Width untouched. Other types use the same row
    ''' mapping as PerformAutoResize, but pass False where PerformAutoResize passes True as the
    ''' third argument.
    ''' </summary>
    Public Function CalculateAutoResizeWidth(ByVal autoSizeType As PerformAutoSizeType, ByVal includeHeader As Boolean) As Integer
        If PerformAutoSizeType.None = autoSizeType Then
            If includeHeader Then
                Return Me.PerformAutoResizeHelper(Nothing, 0, False, True, False)
            End If

            Return Me.Width
        End If

        Return Me.PerformAutoResizeHelper(Nothing, If(PerformAutoSizeType.AllRowsInBand = autoSizeType, 0, -1), False, includeHeader, True)
    End Function

    ''' <summary>
    ''' Rejects a non-positive nRows before calling the helper.
    ''' </summary>
    Public Function CalculateAutoResizeWidth(ByVal nRows As Integer, ByVal includeHeader As Boolean) As Integer
        If nRows <= 0 Then
            Throw New ArgumentOutOfRangeException("nRows", nRows, SR.GetString("LER_ArgumentException_3"))
        End If

        Return Me.PerformAutoResizeHelper(Nothing, nRows, False, includeHeader, True)
    End Function

    ''' <summary>
    ''' Forwards True for all three flags, matching PerformAutoResize(type, True) except for the row
    ''' count.
    ''' </summary>
    Friend Sub PerformAutoResizeHelper(ByVal rows As RowsCollection, ByVal nRows As Integer)
        Me.PerformAutoResizeHelper(rows, nRows, True, True, True)
    End Sub

#End Region 'Auto Resize

#End Region ' Friend Properties and Methods

End Class 'UltraGridColumn

#End Region 'UltraGridColumn Class
