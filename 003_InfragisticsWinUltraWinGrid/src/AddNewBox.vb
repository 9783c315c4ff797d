''' <summary>
''' The area with a button for each band to add a new row to it.
''' </summary>
Public Class AddNewBox
	Inherits SubObjectBase

	Friend Const ADDNEWBTN_BAND_HEIGHT_OFFSET As Integer = 6
	Friend Const ADDNEWBTN_BAND_HEIGHT_OFFSET_COMPACT As Integer = 3
	Friend Const ADDNEWBTN_MIN_SPACING_VERT As Integer = 2

	Private ReadOnly layoutValue As UltraGridLayout
	Private hiddenValue As Boolean = True

	Friend Sub New(ByVal layout As UltraGridLayout)
		Me.layoutValue = layout
	End Sub

	Public Property Hidden() As Boolean
		Get
			Return Me.hiddenValue
		End Get
		Set(ByVal value As Boolean)
			Me.hiddenValue = value
		End Set
	End Property

	Friend ReadOnly Property BorderStyle() As Global.Infragistics.Win.UIElementBorderStyle

	Friend ReadOnly Property ButtonHeight() As Integer

	Friend ReadOnly Property ButtonStyleResolved() As Global.Infragistics.Win.UIElementButtonStyle

	Friend Sub InitializeFrom(ByVal addNewBox As AddNewBox, ByVal propertyCategories As PropertyCategories)
	End Sub

	Friend ReadOnly Property PromptSize() As Object

	Friend Sub Reset()
	End Sub

	Friend Function ShouldSerialize() As Boolean
		Return Nothing
	End Function

	Friend ReadOnly Property Style() As AddNewBoxStyle

End Class
