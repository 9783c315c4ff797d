''' <summary>
''' PositionDimensions: which part of a header its dimensions are measured over.
''' </summary>
Public Enum PositionDimensions
	InsidePreRowSelectors
End Enum
