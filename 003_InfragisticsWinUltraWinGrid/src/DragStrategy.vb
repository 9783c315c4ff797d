''' <summary>
''' How the headers being dragged in a band are moved: which items are dragged, whether and where
''' they may be dropped, and what the drop does. The group drag (DragStrategyGroup) derives from it.
''' </summary>
Friend MustInherit Class DragStrategy

	Friend band As UltraGridBand
	Friend grid As UltraGrid
	Friend selected As Selected
	Friend csr As ColScrollRegion = Nothing
	Friend sameCSR As Boolean = False
	Friend dragItems As New ArrayList()

	Friend Sub New(ByVal band As UltraGridBand, ByVal grid As UltraGrid, ByVal selected As Selected)
		Me.band = band
		Me.grid = grid
		Me.selected = selected
	End Sub

	Friend MustOverride Function BeginDrag(ByVal headerItem As HeaderBase) As Boolean

	Friend MustOverride Function IsDropValid(ByVal mouseLoc As Point, ByVal dropLocationInfo As DropLocationInfo, ByVal itemBounds As Rectangle) As Boolean

	Friend MustOverride Function Drop(ByVal point As Point, ByVal dropLocationInfo As DropLocationInfo, ByVal itemBounds As Rectangle) As Boolean

	Friend MustOverride Function CreateDragItemsList(ByVal headerItem As HeaderBase) As Boolean

	Protected MustOverride Function IsGridItemValid(ByVal gridItem As GridItemBase) As Boolean

	''' <summary>
	''' The header that draws the drag image: the first one dragged.
	''' </summary>
	Friend Function GetDragBitmapItem() As HeaderBase
		Return If(Me.dragItems.Count > 0, TryCast(Me.dragItems(0), HeaderBase), Nothing)
	End Function

	Friend Function IsMultiItemDrag() As Boolean
		Return Me.dragItems.Count > 1
	End Function

	''' <summary>
	''' Whether the dragged items may be dropped at the point.
	''' </summary>
	Friend Overridable Function IsLocationValid(ByVal point As Point, ByVal dropLocationInfo As DropLocationInfo, ByVal itemBounds As Rectangle) As Boolean
		Return Me.IsDropValid(point, dropLocationInfo, itemBounds)
	End Function

	''' <summary>
	''' How many headers are being dragged.
	''' </summary>
	Friend Function GetItemCount() As Integer
		Return Me.dragItems.Count
	End Function

	''' <summary>
	''' Fills in where the drop goes: before or after the header under the point, by which half
	''' of it the point is in.
	''' </summary>
	Friend Sub GetDropLocation(ByVal dropLocationInfo As DropLocationInfo, ByVal point As Point, ByVal itemBounds As Rectangle)
		If point.X < itemBounds.Left + itemBounds.Width \ 2 Then
			dropLocationInfo.DropLocation = DropLocation.Before
		Else
			dropLocationInfo.DropLocation = DropLocation.After
		End If
	End Sub

	''' <summary>
	''' Whether the dragged headers keep their visible positions in the new order (the drop
	''' would change nothing).
	''' </summary>
	Friend Function CompareVisiblePositions(ByVal orderedHeaders As ArrayList, ByVal items As ArrayList) As Boolean
		For Each header As HeaderBase In items
			If orderedHeaders.IndexOf(header) <> header.VisiblePosition Then
				Return False
			End If
		Next
		Return True
	End Function

	''' <summary>
	''' The position the header takes in the new order.
	''' </summary>
	Friend Function GetNewVisiblePos(ByVal header As HeaderBase, ByVal orderedHeaders As ArrayList) As Integer
		Return orderedHeaders.IndexOf(header)
	End Function

	''' <summary>
	''' Marks the dragged headers as being inside a before-position-changed event.
	''' </summary>
	Friend Sub SetInBeforePosChanged(ByVal value As Boolean)
		For Each header As HeaderBase In Me.dragItems
			header.SetInBeforePosChanged(value)
		Next
	End Sub

	Friend Shared Function ToColumnHeaderArray(ByVal items As Object()) As ColumnHeader()
		Return DragStrategy.ToArray(Of ColumnHeader)(items)
	End Function

	Friend Shared Function ToGroupHeaderArray(ByVal items As Object()) As GroupHeader()
		Return DragStrategy.ToArray(Of GroupHeader)(items)
	End Function

	''' <summary>
	''' The headers of the moved groups.
	''' </summary>
	Friend Shared Function ToHeaderArray(ByVal groups As GroupsCollection) As HeaderBase()
		Dim headers As New List(Of HeaderBase)
		For i As Integer = 0 To groups.Count - 1
			headers.Add(groups(i).Header)
		Next
		Return headers.ToArray()
	End Function

	''' <summary>
	''' The items of the given kind (groups give their headers); Nothing when there are none.
	''' </summary>
	Private Shared Function ToArray(Of T As HeaderBase)(ByVal items As Object()) As T()
		If items Is Nothing Then
			Return Nothing
		End If
		Dim list As New List(Of T)
		For Each item As Object In items
			If TypeOf item Is T Then
				list.Add(CType(item, T))
			ElseIf TypeOf item Is UltraGridGroup AndAlso TypeOf CType(item, UltraGridGroup).Header Is T Then
				list.Add(CType(CObj(CType(item, UltraGridGroup).Header), T))
			ElseIf TypeOf item Is UltraGridColumn AndAlso TypeOf CType(item, UltraGridColumn).Header Is T Then
				list.Add(CType(CObj(CType(item, UltraGridColumn).Header), T))
			End If
		Next
		Return If(list.Count = 0, Nothing, list.ToArray())
	End Function

End Class
