''' <summary>
''' Activation.
''' </summary>
Public Enum Activation
	AllowEdit
	NoEdit
	Disabled
End Enum
