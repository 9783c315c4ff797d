Public Class BandHeader
	Inherits HeaderBase



End Class
