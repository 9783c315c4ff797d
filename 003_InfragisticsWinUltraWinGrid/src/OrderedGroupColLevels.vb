#Region "Using directives."

Imports System.Collections

#End Region

''' <summary>
''' Splits a group's column headers into one list per level, using Column.Level. Levels(n) holds
''' level n, and headers are expected in ascending level order.
''' </summary>
Friend Class OrderedGroupColLevels
#Region "Member variables"

	Private levelList As ArrayList = Nothing
	Private levelCountValue As Integer = -1

#End Region ' Member variables

#Region "Constructor and destructor"

	Friend Sub New(ByVal colHeaderList As ArrayList, ByVal levelCount As Integer)
		Me.levelCountValue = levelCount
		Me.CreateColLevels(colHeaderList)
	End Sub ' New

	Friend Sub Dispose()
		If Not levelList Is Nothing Then
			Me.Levels.Clear()
		End If
	End Sub ' Dispose()

#End Region ' Constructor and destructor

#Region "Methods that manipulate columns headers in the list"

	Friend Function GetLevelColHeaderList(ByVal level As Integer) As ArrayList
		If level < 0 OrElse level >= Me.Levels.Count Then
			Return Nothing
		End If
		Return CType(Me.Levels(level), ArrayList)
	End Function ' GetLevelColHeaderList()

#End Region ' Methods that manipulate columns headers in the list

#Region "Properties"

	Friend ReadOnly Property Levels() As ArrayList
		Get
			If levelList Is Nothing Then
				levelList = New ArrayList
			End If
			Return levelList
		End Get
	End Property

	Friend ReadOnly Property LevelCount() As Integer
		Get
			Return Me.levelCountValue
		End Get
	End Property ' LevelCount

#End Region ' Properties

#Region "Sort methods"

	''' <summary>
	''' Flattens the lists from level 0 upward. Returns Nothing if an Add fails.
	''' </summary>
	Friend Function GetHeaderList() As ArrayList
		Dim i As Integer, j As Integer
		Dim list As ArrayList
		Dim colHeaderList As ArrayList
		list = New ArrayList
		For i = 0 To LevelCount - 1
			' get the col header list for the current level
			colHeaderList = GetLevelColHeaderList(i)
			If Not colHeaderList Is Nothing Then
				For j = 0 To colHeaderList.Count - 1
					Try
						list.Add(colHeaderList(j))
					Catch ' Exception was thrown.
						list.Clear()
						list = Nothing
						Return Nothing
					End Try
				Next ' for j
			End If

		Next ' for i

		Return list
	End Function

	Friend Function ClearLevels() As Boolean
		Dim i As Integer
		For i = 0 To Me.Levels.Count - 1
			Dim colHeaderList As ArrayList = TryCast(Me.Levels(i), ArrayList)
			If Not colHeaderList Is Nothing Then
				ClearLevel(colHeaderList)
				colHeaderList.Clear()
				colHeaderList = Nothing
			End If
		Next ' for i
		Me.Levels.Clear()
		Return True
	End Function ' ClearLevels()

	Friend Function ClearLevel(ByVal columnHeaderList As ArrayList) As Boolean
		If columnHeaderList Is Nothing Then
			Return False
		End If

		columnHeaderList.Clear()
		Return True
	End Function

	Friend Function CreateColLevels(ByVal colHeaderList As ArrayList) As Boolean
		' Clear the col levels list.
		ClearLevels()
		CreateLevel(colHeaderList, 0, 0)
		Return True
	End Function ' CreateColLevels()

	''' <summary>
	''' Recursive. Each call adds the list for level lastLevel and takes headers from startCol
	''' while their level matches, then continues at the first mismatch with the next level.
	''' Example: levels 0,0,1 with LevelCount 3 give [h0,h1], [h2] and [].
	''' </summary>
	Friend Function CreateLevel(ByVal colHeaderList As ArrayList, _
		ByVal startCol As Integer, ByVal lastLevel As Integer) As Boolean

		' If startCol > 0 then it's previous level
		' Copy all the other columns to the next level
		Dim newLastLevel As Integer = lastLevel
		Dim returnValue As Boolean = True
		Dim columnHeaderList As New ArrayList
		Dim curColHeader As ColumnHeader

		' Empty input still yields LevelCount empty lists, one per level.
		If Not colHeaderList Is Nothing AndAlso colHeaderList.Count = 0 Then
			Try
				Me.Levels.Add(columnHeaderList)
			Catch
				returnValue = False
			End Try

			If newLastLevel < Me.LevelCount - 1 Then
				newLastLevel += 1
				Me.CreateLevel(colHeaderList, 0, newLastLevel)
				Return True
			End If

			Return returnValue
		End If

		Try
			Me.Levels.Add(columnHeaderList)
			Dim i As Integer
			For i = startCol To colHeaderList.Count - 1
				curColHeader = TryCast(colHeaderList(i), ColumnHeader)
				If Not curColHeader Is Nothing Then
					' Since we start with the top most level if levels 0, 1, 2
					' have columns and the 3rd one doesn't contain any, we should
					' have an empty columnheaderlist for level 2 so that level 3's
					' columns are discarded.  
					' 
					' Also specifying empty string in a group by mode serves as a separator in the 
					' chapter field (to separate chapters from levels that we don't want to repeat)
					' in a group by row.
					' 
					If newLastLevel <> curColHeader.Column.Level Then
						newLastLevel += 1
						Me.CreateLevel(colHeaderList, i, newLastLevel)
						Return True
					Else
						columnHeaderList.Add(curColHeader)
					End If
				End If
			Next ' for i

			' Pads the remaining levels with empty lists so every level below LevelCount has a
			' list. These calls start at Count and so add no headers.
			If i >= colHeaderList.Count AndAlso newLastLevel < Me.LevelCount - 1 Then
				newLastLevel += 1
				Me.CreateLevel(colHeaderList, i, newLastLevel)
				Return True
			End If
		Catch
			returnValue = False
		End Try

		Return returnValue
	End Function ' CreateLevel()

#End Region ' Sort methods

End Class ' OrderedGroupColLevels
