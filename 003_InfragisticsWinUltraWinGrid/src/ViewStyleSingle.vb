Friend Class ViewStyleSingle
	Inherits ViewStyleBase



End Class
