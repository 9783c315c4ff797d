Public Class GroupHeader
	Inherits HeaderBase

	Friend ReadOnly Property Band() As UltraGridBand

	Friend ReadOnly Property FixedResolved() As Boolean

	Friend ReadOnly Property Group() As UltraGridGroup

	Friend ReadOnly Property Selected() As Boolean

End Class
