Friend Class ViewStyleHorizontal
	Inherits ViewStyleBase



End Class
