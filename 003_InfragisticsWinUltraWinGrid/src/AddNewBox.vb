Public Class AddNewBox
	Inherits SubObjectBase

	Friend Const ADDNEWBTN_BAND_HEIGHT_OFFSET As Integer = 0

	Friend Const ADDNEWBTN_BAND_HEIGHT_OFFSET_COMPACT As Integer = 0

	Friend Const ADDNEWBTN_MIN_SPACING_VERT As Integer = 0

	Friend ReadOnly Property BorderStyle() As Object

	Friend ReadOnly Property ButtonHeight() As Integer

	Friend ReadOnly Property ButtonStyleResolved() As Object

	Friend ReadOnly Property Hidden() As Boolean

	Friend Sub InitializeFrom(ByVal ParamArray args() As Object)
	End Sub

	Friend ReadOnly Property PromptSize() As Object

	Friend Sub Reset(ByVal ParamArray args() As Object)
	End Sub

	Friend Function ShouldSerialize() As Boolean
		Return Nothing
	End Function

	Friend ReadOnly Property Style() As Object

	Friend ReadOnly Property SubObjectPropChanged() As Object

End Class
