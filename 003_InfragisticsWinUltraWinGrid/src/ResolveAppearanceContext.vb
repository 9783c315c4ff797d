''' <summary>
''' One appearance resolution: the kind of object resolved, the appearance properties still
''' unresolved, and whether it is for a caption or for a cell alone. A value type, so a copy
''' can narrow UnresolvedProps without touching the original.
''' </summary>
Friend Structure ResolveAppearanceContext

	Friend ObjectType As Type
	Friend UnresolvedProps As AppearancePropFlags
	Friend IsCaption As Boolean
	Friend IsCellOnly As Boolean

	Friend Sub New(ByVal objectType As Type, ByVal unresolvedProps As AppearancePropFlags)
		Me.ObjectType = objectType
		Me.UnresolvedProps = unresolvedProps
	End Sub

End Structure
