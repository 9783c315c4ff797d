#Region "Using directives"
Imports System
Imports System.Drawing
Imports System.Collections
#End Region

''' <summary>
''' Drag strategy for moving group headers within a band. It collects the dragged groups, checks
''' the drop target, reorders the band's groups and fires the before and after position events.
''' </summary>
Friend Class DragStrategyGroup
    Inherits DragStrategy
    ' Inits
    '
    Friend Sub New(ByVal band As UltraGridBand, ByVal grid As UltraGrid, ByVal selected As Selected)
        MyBase.New(band, grid, selected)
    End Sub
    ' BeginDrag
    '
    Friend Overrides Function BeginDrag(ByVal headerItem As HeaderBase) As Boolean
        ' Check to see if group moving is allowed. If not, then simply return false. This
        ' will prevent the drag effects from kicking in.
        ' Only do this in runtime mode
        '
        Dim bRetVal As Boolean = True

        Dim groupMoving As AllowGroupMoving = Me.band.AllowGroupMovingResolved

        If AllowGroupMoving.NotAllowed = groupMoving Then
            '  Check if we are in designtime and reject base on that.
            '
            If Not band.Layout.Grid.DesignMode Then
                bRetVal = False
            End If
        End If

        If bRetVal = True Then
            Me.CreateDragItemsList(headerItem)
        End If

        ' The column scroll region under the cursor is recorded even when the drag is refused.
        ' Drop refuses whenever sameCSR is False.
        Dim clientPoint As Point = grid.PointToClient(System.Windows.Forms.Cursor.Position)
        Dim csrc As ColScrollRegionsCollection = Me.grid.DisplayLayout.GetColScrollRegions(False)

        Me.csr = csrc.GetRegionFromOrigin(clientPoint.X)
        Me.sameCSR = True
        Return bRetVal
    End Function
    ' IsDropValid
    '
    Friend Overrides Function IsDropValid(ByVal mouseLoc As Point, ByVal dropLocationInfo As DropLocationInfo, ByVal itemBounds As Rectangle) As Boolean
        ' If there is more than one item we just say drop is valid
        '
        If Me.GetItemCount() > 1 Then
            Return True
        End If

        Dim targetHeader As GroupHeader = Nothing

        ' If target is a column then the column has to be on a group
        '   
        If dropLocationInfo.IsDropTargetColumn Then
            targetHeader = dropLocationInfo.GroupHeader
            ' Or if target is group itself, than we have to make sure
            '
        ElseIf dropLocationInfo.IsDropTargetGroup Then
            targetHeader = dropLocationInfo.GroupHeader
        Else
            Return False
        End If

        ' If header is null, something is wrong, bail
        '
        If targetHeader Is Nothing Then
            Return False
        End If

        ' Determine where the drop location is, column or group
        ' Make sure that the drop location columns vis position doesn't match
        '   that of the selected column.
        '   
        Me.GetDropLocation(dropLocationInfo, mouseLoc, itemBounds)
        Dim newVisiblePos As Integer = -1
        Dim orderedGroupHeaders As ArrayList = Me.CreateNewOrderedGroupHeaders(dropLocationInfo.GroupHeader, dropLocationInfo.DropLocation, newVisiblePos)

        If orderedGroupHeaders Is Nothing Then
            Return False
        End If

        ' Per the note above, True means the visible positions match, so such a drop is
        ' refused.
        Dim result As Boolean = Me.CompareVisiblePositions(orderedGroupHeaders, dragItems)

        ' The proposed order is a throwaway clone and is cleared as soon as it has been
        ' compared.
        Me.CleanUp(orderedGroupHeaders, Nothing)
        Return Not result
    End Function
    ' Drop
    '
    Friend Overrides Function Drop(ByVal point As Point, ByVal dropLocationInfo As DropLocationInfo, ByVal itemBounds As Rectangle) As Boolean
        ' Make sure the col scroll region has not changed between the mouse down
        ' and the mouse up.
        '
        If Not Me.sameCSR Then
            Return False
        End If

        ' drop location must be a group header
        '
        Dim gridItem As GridItemBase = dropLocationInfo.GridItem

        ' A drop on anything other than a group header changes nothing but still returns True.
        If Not gridItem Is Nothing Then
            Select Case gridItem.SelectChangeType
                Case SelectChange.Group
                    Dim dropHeader As GroupHeader = TryCast(gridItem, GroupHeader)
                    If Not dropHeader Is Nothing Then
                        Me.GetDropLocation(dropLocationInfo, point, itemBounds)
                        Dim newVisiblePos As Integer = -1
                        Dim orderedGroupHeaders As ArrayList = Me.CreateNewOrderedGroupHeaders(dropLocationInfo.GroupHeader, dropLocationInfo.DropLocation, newVisiblePos)
                        ' CreateMovedGroupsClone returns Nothing for a Nothing list, so the
                        ' check below covers both failures. newVisiblePos stays -1 when the
                        ' drop group was not found.
                        Dim movedColumns As GroupsCollection = Me.CreateMovedGroupsClone(orderedGroupHeaders, dropHeader)

                        If orderedGroupHeaders Is Nothing OrElse movedColumns Is Nothing OrElse newVisiblePos = -1 Then
                            Me.CleanUp(orderedGroupHeaders, movedColumns)
                            Return False
                        End If

                        Dim beforeGroupPosChangedArgs As New BeforeGroupPosChangedEventArgs(PosChanged.Moved, ToGroupHeaderArray(movedColumns.All))

                        Me.grid.FireBeforeGroupPosChanged(beforeGroupPosChangedArgs)
                        ' The flag set while building the clones is cleared right after the
                        ' before event fires, whether or not the event is cancelled.
                        Me.SetInBeforePosChanged(False)
                        ' Check for the cancel property after firing the before event.
                        '
                        If beforeGroupPosChangedArgs.Cancel Then
                            Me.CleanUp(orderedGroupHeaders, movedColumns)
                            Return False
                        End If
                        ' The new order is applied only after the before event, so a cancelled
                        ' drop leaves the band untouched.
                        Me.band.SetOrderedGroups(orderedGroupHeaders, ToHeaderArray(movedColumns))

                        Dim movedGroups As New GroupsCollection(Me.band)
                        Dim i As Integer

                        ' A failure partway through stops collecting silently. The after event
                        ' then gets the collected groups, or the moved clones when that array
                        ' is Nothing.
                        Try
                            For i = 0 To movedColumns.Count - 1
                                movedGroups.Add(movedColumns(i).GetClonedFromGroup())
                            Next i
                        Catch
                        End Try

                        Dim grpArgs As New AfterGroupPosChangedEventArgs(PosChanged.Moved, If(ToGroupHeaderArray(movedGroups.All) IsNot Nothing, ToGroupHeaderArray(movedGroups.All), ToGroupHeaderArray(movedColumns.All)))
                        Me.grid.FireAfterGroupPosChanged(grpArgs)
                        Me.CleanUp(orderedGroupHeaders, movedColumns)
                        If movedGroups IsNot Nothing Then
                            movedGroups.ClearClonedGroups()
                        End If
                    End If
            End Select
        End If

        Return True
    End Function 'Drop
    ' CreateDragItemsList
    ' Get one group header if group is selected and then drag all the groups
    '
    Friend Overrides Function CreateDragItemsList(ByVal headerItem As HeaderBase) As Boolean
        Me.dragItems.Clear()
        Dim orderedHeaders As HeadersCollection = Me.band.OrderedHeaders

        If Not orderedHeaders Is Nothing Then
            Dim i As Integer
            Dim header As HeaderBase

            For i = 0 To orderedHeaders.Count - 1
                header = orderedHeaders(i)

                If header.IsGroup Then
                    Dim selectedHeader As GroupHeader = TryCast(header, GroupHeader)

                    If Not selectedHeader Is Nothing AndAlso selectedHeader.Selected Then
                        Me.dragItems.Add(selectedHeader)
                    End If
                End If
            Next i
        End If

        ' If nothing was selected then add the source of mouse down as
        '   drag item
        '
        If Me.dragItems.Count = 0 Then
            Dim sourceHeader As GroupHeader = TryCast(headerItem, GroupHeader)

            If sourceHeader Is Nothing Then
                Return False
            Else
                Me.dragItems.Add(sourceHeader)
            End If
        End If

        Return True
    End Function
    ' CreateNewOrderedGroupHeaders
    '
    Friend Function CreateNewOrderedGroupHeaders(ByVal dropGroupHeader As GroupHeader, ByVal dropLocation As DropLocation, ByRef newDropPos As Integer) As ArrayList
        Dim orderedGroupHeaders As ArrayList = Me.band.GetOrderedGroupHeadersClone()

        If Not orderedGroupHeaders Is Nothing Then
            ' Remove the drag items from the clone of collection
            '
            Dim i As Integer

            For i = 0 To Me.dragItems.Count - 1
                Try
                    orderedGroupHeaders.Remove(Me.dragItems(i))
                Catch
                End Try
            Next i

            ' Get the drop location position. Actually here the drop location is
            '   always  group header, becasue we came here only in that case
            '
            Dim dropLocationVisiblePos As Integer = -1
            Dim counter As Integer = 0
            Dim j As Integer = 0

            While j < orderedGroupHeaders.Count
                If orderedGroupHeaders(j) Is dropGroupHeader Then
                    dropLocationVisiblePos = counter

                    Exit While
                End If

                j += 1
                counter += 1
            End While

            ' If the drop location is -1, we didn't find the drop
            '   location group, so bail
            '
            If -1 = dropLocationVisiblePos Then
                ' Add the drag items back to the clone of the ordered groups 
                '   collection
                '
                For i = 0 To dragItems.Count - 1
                    orderedGroupHeaders.Add(dragItems(i))
                Next i

                ' The clone is cleared as well, so the caller receives Nothing and never a
                ' partial order.
                Me.CleanUp(orderedGroupHeaders, Nothing)
                Return Nothing
            End If

            ' Here we add the drag items before or after the drop location ...
            ' depending upon the position of the drop location group items and 
            ' relation to the drop column location
            '
            If DropLocation.After = dropLocation Then
                ' After inserts behind the drop group. Any other location inserts in front of
                ' it.
                dropLocationVisiblePos += 1
            End If

            Dim orderedIndex As Integer = dropLocationVisiblePos
            Dim x As Integer

            For x = 0 To dragItems.Count - 1
                orderedGroupHeaders.Insert(orderedIndex, dragItems(x))
                orderedIndex += 1
            Next x

            ' newDropPos is left untouched when the band gives no ordered clone, so callers
            ' must preset it, as Drop does with -1.
            newDropPos = dropLocationVisiblePos
        End If

        Return orderedGroupHeaders
    End Function
    ' CreateMovedGroupsClone
    '
    Friend Function CreateMovedGroupsClone(ByVal orderedGroupHeadersClone As ArrayList, ByVal dropGroup As GroupHeader) As GroupsCollection
        If Nothing Is orderedGroupHeadersClone Then
            Return Nothing
        End If

        Dim movedGroups As New GroupsCollection(Me.band)

        If Not movedGroups Is Nothing Then
            Dim dragHeader As GroupHeader
            Dim postionInfo As PositionInfo
            Dim movedGroup As UltraGridGroup = Nothing
            Dim i As Integer

            Me.SetInBeforePosChanged(True)

            For i = 0 To Me.dragItems.Count - 1
                ' Create a position info clone here
                '
                postionInfo = New PositionInfo()

                ' Here assign the drag item's group to moved group members
                '
                dragHeader = TryCast(Me.dragItems(i), GroupHeader)

                If Not dragHeader Is Nothing Then
                    Dim groupRef As UltraGridGroup = dragHeader.Group

                    movedGroup = groupRef.Clone(PosChanged.Moved, False)
                    postionInfo.VisiblePos = CShort(Me.GetNewVisiblePos(dragHeader, orderedGroupHeadersClone))
                    movedGroup.SetPositionInfo(postionInfo)

                    If Not movedGroup Is Nothing Then
                        movedGroups.Add(movedGroup)

                        ' The moved group takes over the fixed state of the drop group
                        '
                        If Not dropGroup Is Nothing AndAlso Not movedGroup.Header Is Nothing Then
                            If dropGroup.FixedResolved Then
                                movedGroup.Header.InternalSetFixed(True)
                            Else
                                movedGroup.Header.InternalSetFixed(False)
                            End If
                        End If
                    End If

                    movedGroup = Nothing
                End If
            Next i
        End If

        Return movedGroups
    End Function
    ' CleanUp
    '
Friend Sub CleanUp(ByVal orderedGroupsClone As ArrayList, ByVal movedGroups As GroupsCollection)
If orderedGroupsClone IsNot Nothing Then
orderedGroupsClone.Clear()
End If

If movedGroups IsNot Nothing Then
movedGroups.ClearClonedGroups()
End If
End Sub

''' <summary>
''' Only group items are valid grid items for this strategy.
''' </summary>
Protected Overrides Function IsGridItemValid(ByVal gridItem As GridItemBase) As Boolean
Return (gridItem IsNot Nothing AndAlso gridItem.SelectChangeType = SelectChange.Group)
End Function
End Class
