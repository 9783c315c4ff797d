''' <summary>
''' ClippingOverride: whether drawing clips to the visible area.
''' </summary>
Public Enum ClippingOverride
	[Auto]
End Enum
