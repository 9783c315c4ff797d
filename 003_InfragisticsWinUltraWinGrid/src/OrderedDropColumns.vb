#Region "Using directives."

Imports System.Collections

#End Region

''' <summary>
''' Computes a group's new header order after a drop. The dragged headers are removed from their
''' level lists and then reinserted at the drop position.
''' </summary>
Friend Class OrderedDropColumns
#Region "Member variables"

	Private validValue As Boolean
	Private dropLocationValue As DropLocation
	Private dropGroupHeader As GroupHeader = Nothing
	Private dragItems As ArrayList = Nothing
	Private groupColLevels As OrderedGroupColLevels = Nothing

#End Region ' Member variables

#Region "Constructor and destructor"

	Friend Sub New(ByVal dropLocationInfo As DropLocationInfo, ByVal dragItems As ArrayList)
		Me.dropLocationValue = dropLocationInfo.DropLocation
		Me.dragItems = dragItems
		Me.dropGroupHeader = dropLocationInfo.GroupHeader
		Me.groupColLevels = Nothing
		Me.Valid = True
		Me.CreateDropColumnsList(dropLocationInfo)
	End Sub


	Friend Sub Dispose()
		If Not Me.groupColLevels Is Nothing Then
			Me.groupColLevels.Dispose()
			Me.groupColLevels = Nothing
		End If
	End Sub ' Dispose()

#End Region ' Constructor and destructor

#Region "Sort methods"

	Friend Function GetHeaderList() As ArrayList
		If Not Me.groupColLevels Is Nothing Then
			Return Me.groupColLevels.GetHeaderList()
		End If
		Return Nothing
	End Function

	Friend Function GetPositionInfo(ByVal columnHeader As ColumnHeader) As PositionInfo

		Dim posInfo As New PositionInfo()
		Dim i As Integer, j As Integer
		Dim colHeaderList As ArrayList

		If Me.groupColLevels Is Nothing Then
			Return Nothing
		End If

		' Get the column position in ordered list.
		posInfo.Level = -1
		posInfo.VisiblePos = -1
		posInfo.Group = Nothing

		' Get the lowest level to which the column belongs.
		For i = 0 To Me.groupColLevels.LevelCount - 1
			' get the col header list for the current level
			colHeaderList = Me.groupColLevels.GetLevelColHeaderList(i)
			If Not colHeaderList Is Nothing Then
				j = 0
				For Each curHeader As Object In colHeaderList
					If columnHeader Is curHeader Then
						posInfo.Level = CShort(i)
						posInfo.VisiblePos = CShort(j)
						posInfo.Group = Me.dropGroupHeader.Group
						Return posInfo
					End If
					j += 1
				Next ' for j
			End If
		Next ' for i

		Return Nothing
	End Function


#End Region ' Sort methods

#Region "Properties"

	Friend Property Valid() As Boolean
		Get
			Return validValue
		End Get
		Set(ByVal Value As Boolean)
			Me.validValue = Value
		End Set
	End Property

#End Region ' Properties

#Region "Private Methods"


	''' <summary>
	''' Returns False and sets Valid to False when the drop position cannot be found.
	''' </summary>
	Friend Function CreateDropColumnsList(ByVal dropLocationInfo As DropLocationInfo) As Boolean
		Dim i As Integer
		Dim dropGroup As GroupHeader = dropLocationInfo.GroupHeader
		Dim refColumnHeader As ColumnHeader = dropLocationInfo.ColumnHeader
		Dim result As Boolean = False
		' If column levels are filled then clear the levels first
		If Not Me.groupColLevels Is Nothing Then
			Me.groupColLevels.ClearLevels()
			Me.groupColLevels = Nothing
		End If

		If Me.dragItems Is Nothing OrElse dropGroup Is Nothing Then
			Return False
		End If

		Dim groupColumns As GroupColumnsCollection = dropGroup.Group.Columns
		Dim colHeaderList As ArrayList = New ArrayList(groupColumns.Count)

		For i = 0 To groupColumns.Count - 1
			colHeaderList.Add(groupColumns(i).Header)
		Next

		If groupColumns Is Nothing Then
			Return False
		End If

		' Dragged headers are removed first, so the reference position is measured without
		' them. A dragged reference header is then not found, and the drop becomes invalid.
		Me.groupColLevels = New OrderedGroupColLevels(colHeaderList, dropGroup.Band.LevelCount)

		For i = 0 To Me.dragItems.Count - 1
			Dim curColHeader As ColumnHeader = TryCast(Me.dragItems(i), ColumnHeader)
			If Not curColHeader Is Nothing Then
				Me.Remove(curColHeader)
			End If
		Next ' for i

		' Get the column header position of the selected item.  
		Dim refPos As New PositionInfo
		If Not refColumnHeader Is Nothing Then
			refPos = GetPositionInfo(refColumnHeader)
			result = refPos Is Nothing = False
		ElseIf Not dropGroup Is Nothing Then
			' Without a reference header, the drop goes to position 0 of level 0 for a group
			' target, or of the given level for an empty-level target.
			refPos.Group = dropGroup.Group
			refPos.VisiblePos = 0
			If dropLocationInfo.IsDropTargetGroup Then
				refPos.Level = 0
			ElseIf dropLocationInfo.IsDropTargetEmptyLevel Then
				refPos.Level = CShort(dropLocationInfo.Level)
			End If
			result = True
		Else
			result = False
		End If

		If result = False Then
			Me.Valid = False
			Return False
		End If

		' If the item is dropped after a column that is selected then 
		' increment its position in its level so that it comes after it
		If DropLocation.After = Me.dropLocationValue Then
			' Places the items after the reference header, for example at position 3 when the
			' reference is at 2.
			refPos.VisiblePos += 1
		End If

		' Went through all items in the DragItems list. 
		' It's always insert
		' Add the dragged items in the reverse order
		For i = Me.dragItems.Count - 1 To 0 Step -1
			Dim curColHeader As ColumnHeader = TryCast(Me.dragItems(i), ColumnHeader)

			If Not curColHeader Is Nothing Then
				Me.Insert(curColHeader, refPos)
			End If
		Next
		Return result
	End Function

	Friend Function Insert(ByVal columnHeader As ColumnHeader, _
		ByVal newPosInfo As PositionInfo) As Boolean

		If Me.groupColLevels Is Nothing Then
			Return False
		End If
		Dim returnValue As Boolean = False

		Dim columnHeaderList As ArrayList = Me.groupColLevels.GetLevelColHeaderList(newPosInfo.Level)
		Try
			If Not columnHeaderList Is Nothing Then
				' Clamps the position, so a position past the end appends.
				columnHeaderList.Insert(Math.Min(CInt(newPosInfo.VisiblePos), columnHeaderList.Count), columnHeader)
				returnValue = True
			End If
		Catch
			Return False
		End Try
		Return returnValue
	End Function

	Friend Function Remove(ByVal columnHeader As ColumnHeader) As Boolean
		If Me.groupColLevels Is Nothing Then
			Return False
		End If
		' If the column is from a different group then don't remove it.
		If Not columnHeader.Group.Header Is Me.dropGroupHeader Then
			Return True
		End If

		Dim returnValue As Boolean = False

		' Looks only in the list for the column's own Level.
		Dim columnHeaderList As ArrayList = Me.groupColLevels.GetLevelColHeaderList(columnHeader.Column.Level)

		If Not columnHeaderList Is Nothing Then
			Try
				Dim index As Integer = columnHeaderList.IndexOf(columnHeader)
				If index >= 0 Then
					columnHeaderList.Remove(columnHeader)
				End If
				returnValue = True
			Catch
				returnValue = False
			End Try
		End If
		Return returnValue
	End Function


#End Region ' Private Methods

End Class ' OrderedDropColumns
