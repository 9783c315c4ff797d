''' <summary>
''' TabNavigation.
''' </summary>
Public Enum TabNavigation
	NextCell
	NextControl
	NextControlOnLastCell
End Enum
