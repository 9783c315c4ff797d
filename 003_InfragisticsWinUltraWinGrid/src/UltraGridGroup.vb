''' <summary>
''' A group of columns of a band under one group header.
''' </summary>
Public Class UltraGridGroup
	Inherits KeyedSubObjectBase

	Private bandValue As UltraGridBand
	Private headerValue As GroupHeader = Nothing
	Private columnsValue As GroupColumnsCollection = Nothing
	Private hiddenValue As Boolean = False

	Friend Sub New(ByVal band As UltraGridBand, ByVal key As String)
		MyBase.New(key)
		Me.bandValue = band
	End Sub

	Public ReadOnly Property Band() As UltraGridBand
		Get
			Return Me.bandValue
		End Get
	End Property

	Public ReadOnly Property Header() As GroupHeader
		Get
			If Me.headerValue Is Nothing Then
				Me.headerValue = New GroupHeader(Me)
			End If
			Return Me.headerValue
		End Get
	End Property

	Public ReadOnly Property Columns() As GroupColumnsCollection
		Get
			If Me.columnsValue Is Nothing Then
				Me.columnsValue = New GroupColumnsCollection(Me)
			End If
			Return Me.columnsValue
		End Get
	End Property

	Public Property Hidden() As Boolean
		Get
			Return Me.hiddenValue
		End Get
		Set(ByVal value As Boolean)
			Me.hiddenValue = value
		End Set
	End Property

	Friend Function Clone(ByVal moved As PosChanged, ByVal value2 As Boolean) As UltraGridGroup
		Return Nothing
	End Function

	Friend ReadOnly Property LastItem() As Boolean

	Friend ReadOnly Property OverallWidth() As Integer

	Friend Sub Reset()
	End Sub

	Friend Sub SetPositionInfo(ByVal postionInfo As PositionInfo)
	End Sub

	Friend Sub AdjustAllColumnWidths(ByVal value1 As Boolean, ByVal value2 As Boolean, ByVal value3 As Boolean, ByVal value4 As Boolean, ByVal value5 As Boolean, ByVal value6 As UltraGridColumn)
	End Sub

	Friend Sub CalculateHeaderRect(ByVal emptyRect As Rectangle, ByVal prcFixedHeaders As Rectangle)
	End Sub

	Friend Sub GetColumnWidthRange(ByVal byMouse As Boolean, ByVal adjustGroupWidthAlso As Boolean, ByVal value3 As UltraGridColumn, ByVal minimumWidth As Integer, ByVal maximumWidth As Integer)
	End Sub

	Friend ReadOnly Property InternalID() As Integer

	Friend Sub ResolveAppearance(ByVal appData As Global.Infragistics.Win.AppearanceData, ByVal context As ResolveAppearanceContext)
	End Sub

	Friend Function GetClonedFromGroup() As Object
		Return Nothing
	End Function

End Class
