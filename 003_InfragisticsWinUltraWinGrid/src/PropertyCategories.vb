''' <summary>
''' PropertyCategories: which parts of a layout are copied, saved or loaded.
''' </summary>
<Flags()> _
Public Enum PropertyCategories
	General = &H1
	AppearanceCollection = &H2
	Bands = &H4
	ColScrollRegions = &H8
	RowScrollRegions = &H10
	ValueLists = &H20
	All = &H3F
End Enum
