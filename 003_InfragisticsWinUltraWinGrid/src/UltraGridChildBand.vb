Public Class UltraGridChildBand
	Inherits SubObjectBase

	Friend ReadOnly Property Band() As UltraGridBand

	Friend ReadOnly Property ParentRow() As UltraGridRow

	Friend ReadOnly Property Rows() As RowsCollection

End Class
