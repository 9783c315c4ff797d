Friend Class ViewStyleOutlookGroupBySingle
	Inherits ViewStyleSingle



End Class
