''' <summary>
''' The drag of column headers (the drag effect tells it from the group drag by its type).
''' </summary>
Friend MustInherit Class DragStrategyColumn
	Inherits DragStrategy

	Friend Sub New(ByVal band As UltraGridBand, ByVal grid As UltraGrid, ByVal selected As Selected)
		MyBase.New(band, grid, selected)
	End Sub

End Class
