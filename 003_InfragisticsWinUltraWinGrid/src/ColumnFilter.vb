''' <summary>
''' The filter of one column: its conditions, joined by LogicalOperator (And: a row must meet all
''' of them, Or: one is enough). A filter without conditions lets every row through.
''' </summary>
Public Class ColumnFilter
	Inherits SubObjectBase

	Private columnValue As UltraGridColumn
	Private filterConditionsValue As FilterConditionsCollection = Nothing
	Private logicalOperatorValue As FilterLogicalOperator = FilterLogicalOperator.And

	' What the filter row holds for this column until it is applied.
	Friend filterRowOperandValue As Object = Nothing
	Friend filterRowOperatorValue As Object = Nothing
	Friend filterRowOperatorEditorContext As Object = Nothing
	Friend filterOperandModifiedSinceLastApply As Boolean = False
	Friend filterOperatorModifiedSinceLastApply As Boolean = False

	Friend Sub New(ByVal column As UltraGridColumn)
		Me.columnValue = column
	End Sub

	Public ReadOnly Property Column() As UltraGridColumn
		Get
			Return Me.columnValue
		End Get
	End Property

	Public ReadOnly Property FilterConditions() As FilterConditionsCollection
		Get
			If Me.filterConditionsValue Is Nothing Then
				Me.filterConditionsValue = New FilterConditionsCollection(Me)
			End If
			Return Me.filterConditionsValue
		End Get
	End Property

	Friend ReadOnly Property HasFilterConditions() As Boolean
		Get
			Return Not Me.filterConditionsValue Is Nothing AndAlso Me.filterConditionsValue.Count > 0
		End Get
	End Property

	Public Property LogicalOperator() As FilterLogicalOperator
		Get
			Return Me.logicalOperatorValue
		End Get
		Set(ByVal value As FilterLogicalOperator)
			Me.logicalOperatorValue = value
		End Set
	End Property

	Public Sub ClearFilterConditions()
		If Not Me.filterConditionsValue Is Nothing Then
			Me.filterConditionsValue.Clear()
		End If
	End Sub

	''' <summary>
	''' Whether the row meets the filter's conditions.
	''' </summary>
	Public Function MeetsCriteria(ByVal row As UltraGridRow) As Boolean
		If Not Me.HasFilterConditions Then
			Return True
		End If
		Dim isAnd As Boolean = FilterLogicalOperator.And = Me.logicalOperatorValue
		For i As Integer = 0 To Me.filterConditionsValue.Count - 1
			Dim meets As Boolean = Me.filterConditionsValue(i).MeetsCriteria(row)
			If isAnd AndAlso Not meets Then
				Return False
			End If
			If Not isAnd AndAlso meets Then
				Return True
			End If
		Next
		Return isAnd
	End Function

	Friend Function Clone() As ColumnFilter
		Dim filter As New ColumnFilter(Me.columnValue)
		filter.InitializeFrom(Me)
		Return filter
	End Function

	Friend Sub InitializeFrom(ByVal source As ColumnFilter)
		Me.logicalOperatorValue = source.logicalOperatorValue
		If source.HasFilterConditions Then
			Me.FilterConditions.InitializeFrom(source.filterConditionsValue)
		Else
			Me.ClearFilterConditions()
		End If
	End Sub

	Friend Shared Function GetLogicalOperatorText(ByVal logicalOperator As FilterLogicalOperator) As String
		Return If(FilterLogicalOperator.And = logicalOperator, "And", "Or")
	End Function

	''' <summary>
	''' The conditions as text, joined by the logical operator.
	''' </summary>
	Public Overrides Function ToString() As String
		If Not Me.HasFilterConditions Then
			Return String.Empty
		End If
		Dim text As New System.Text.StringBuilder()
		For i As Integer = 0 To Me.filterConditionsValue.Count - 1
			If i > 0 Then
				text.Append(" ").Append(ColumnFilter.GetLogicalOperatorText(Me.logicalOperatorValue)).Append(" ")
			End If
			text.Append(Me.filterConditionsValue(i).ToString())
		Next
		Return text.ToString()
	End Function

End Class
