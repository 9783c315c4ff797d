Public Class VisibleRow

	Friend ReadOnly Property Row() As UltraGridRow

End Class
