''' <summary>
''' BandOrigin: the part of a band from whose left edge an origin is measured.
''' </summary>
Public Enum BandOrigin
	PreRowArea
End Enum
