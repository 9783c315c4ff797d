''' <summary>
''' Activation: whether a cell or row can be activated and edited.
''' </summary>
Public Enum Activation
	AllowEdit
	NoEdit
	Disabled
End Enum
