''' <summary>
''' TabNavigation: where the Tab key moves the focus.
''' </summary>
Public Enum TabNavigation
	NextCell
	NextControl
	NextControlOnLastCell
End Enum
