Friend Class ViewStyleVertical
	Inherits ViewStyleSingle



End Class
