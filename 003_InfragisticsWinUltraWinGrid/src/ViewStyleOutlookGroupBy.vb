Friend Class ViewStyleOutlookGroupBy
	Inherits ViewStyleVertical



End Class
