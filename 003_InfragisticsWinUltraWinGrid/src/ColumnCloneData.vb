' Plain data holders: ColumnCloneData keeps a source column, group, width, visible position, level
' and posChanged, with the constructor clearing all but posChanged, and ChapteredColumnType is
' empty.
#Region "ColumnCloneData class"

Friend Class ColumnCloneData

	Friend Sub New()
		Me.clonedFromCol = Nothing
		Me.group = Nothing
		Me.width = 0
		Me.visiblePosition = 0
		Me.level = 0
	End Sub

	Friend posChanged As PosChanged
	Friend clonedFromCol As UltraGridColumn
	Friend width As Integer
	Friend visiblePosition As Integer
	Friend group As UltraGridGroup
	Friend level As Integer
End Class

#End Region

#Region "ChapteredColumnType class"

Friend Class ChapteredColumnType
End Class

#End Region
