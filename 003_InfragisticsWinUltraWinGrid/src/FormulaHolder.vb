''' <summary>
''' The formula of a column or a summary and its reference in the calc network.
''' </summary>
Friend Class FormulaHolder

	Private ReadOnly ownerValue As Object

	Friend Sub New(ByVal owner As Object)
		Me.ownerValue = owner
	End Sub

	Friend ReadOnly Property Owner() As Object
		Get
			Return Me.ownerValue
		End Get
	End Property

	Private calcReferenceValue As UltraGridRefBase = Nothing

	''' <summary>
	''' The reference of the column or summary in the calc network.
	''' </summary>
	Friend ReadOnly Property CalcReference() As UltraGridRefBase
		Get
			If Me.calcReferenceValue Is Nothing Then
				If TypeOf Me.ownerValue Is UltraGridColumn Then
					Me.calcReferenceValue = New ColumnReference(CType(Me.ownerValue, UltraGridColumn))
				ElseIf TypeOf Me.ownerValue Is SummarySettings Then
					Me.calcReferenceValue = New SummarySettingsReference(CType(Me.ownerValue, SummarySettings))
				End If
			End If
			Return Me.calcReferenceValue
		End Get
	End Property

	Friend ReadOnly Property HasCalcReference() As Boolean
		Get
			Return Not Me.calcReferenceValue Is Nothing
		End Get
	End Property

	Friend Sub AddReferenceToCalcNetwork()
	End Sub

	Friend ReadOnly Property CalcManager() As Object

	Friend Property Formula() As String

	Friend Property FormulaValueConverter() As Global.Infragistics.Win.CalcEngine.IFormulaValueConverter

	Friend ReadOnly Property HasActiveFormula() As Boolean

	Friend ReadOnly Property NormalizedCalcReferenceName() As String

	Friend Sub ReaddFormulaToCalcNetwork()
	End Sub

	Friend Sub ReaddReferenceToCalcNetwork(ByVal oldCalcManager As Global.Infragistics.Win.CalcEngine.IUltraCalcManager)
	End Sub

	Friend ReadOnly Property ReferenceName() As String

	Friend Sub RemoveReferenceFromCalcNetwork()
	End Sub

End Class
