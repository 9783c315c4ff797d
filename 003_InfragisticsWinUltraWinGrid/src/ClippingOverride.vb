''' <summary>
''' ClippingOverride.
''' </summary>
Public Enum ClippingOverride
	[Auto]
	Yes
	No
End Enum
