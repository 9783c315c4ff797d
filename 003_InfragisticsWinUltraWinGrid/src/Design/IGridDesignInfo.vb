Namespace Design

	''' <summary>
	''' What the grid's designers ask of the grid.
	''' </summary>
	Public Interface IGridDesignInfo

		Function GetCellAreaGridBagLayoutManager(ByVal band As UltraGridBand) As GridBagLayoutManager

		Function GetHeaderAreaGridBagLayoutManager(ByVal band As UltraGridBand) As GridBagLayoutManager

		Function GetSummaryAreaGridBagLayoutManager(ByVal band As UltraGridBand) As GridBagLayoutManager

		Sub EnsureColScrollRegionMetricsInitialized()

		Sub ExtractDataStructure(ByVal dataSource As Object, ByVal dataMember As String)

		Property DesignMode() As Boolean

	End Interface

End Namespace
