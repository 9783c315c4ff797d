''' <summary>
''' The value of one summary over the rows of one rows collection, computed by the calculator of
''' its SummaryType (Sum, Average, Minimum, Maximum, Count) or by its custom calculator.
''' </summary>
Public Class SummaryValue
	Inherits SubObjectBase

	Private ReadOnly parentValue As SummaryValuesCollection
	Private ReadOnly summarySettingsValue As SummarySettings
	Private cachedValue As Object = Nothing
	Private calculated As Boolean = False

	Friend Sub New(ByVal parent As SummaryValuesCollection, ByVal summarySettings As SummarySettings)
		Me.parentValue = parent
		Me.summarySettingsValue = summarySettings
	End Sub

	Public ReadOnly Property SummarySettings() As SummarySettings
		Get
			Return Me.summarySettingsValue
		End Get
	End Property

	Public ReadOnly Property ParentRows() As RowsCollection
		Get
			Return Me.parentValue.Rows
		End Get
	End Property

	Public ReadOnly Property Band() As UltraGridBand
		Get
			Return Me.parentValue.Rows.Band
		End Get
	End Property

	Friend ReadOnly Property Layout() As UltraGridLayout
		Get
			Return Me.Band.Layout
		End Get
	End Property

	Friend ReadOnly Property IsStillValid() As Boolean
		Get
			Return Not Me.Disposed AndAlso Me.summarySettingsValue.IsStillValid
		End Get
	End Property

	''' <summary>
	''' The summary's value over the rows (the rows that filters hide count not).
	''' </summary>
	Public ReadOnly Property Value() As Object
		Get
			' Computed on each read, so filters and values changed since are taken in; the
			' value is kept to tell a change from the last one read.
			Me.cachedValue = Me.Calculate()
			Me.calculated = True
			Return Me.cachedValue
		End Get
	End Property

	''' <summary>
	''' The value as shown: formatted by the summary's display format.
	''' </summary>
	Public ReadOnly Property SummaryText() As String
		Get
			Dim v As Object = Me.Value
			Dim format As String = Me.summarySettingsValue.DisplayFormatResolved
			If Not format Is Nothing AndAlso format.Length > 0 Then
				Try
					Return String.Format(format, v)
				Catch ex As FormatException
				End Try
			End If
			Return If(v Is Nothing, String.Empty, v.ToString())
		End Get
	End Property

	Private Function GetCalculator() As ICustomSummaryCalculator
		Select Case Me.summarySettingsValue.SummaryType
			Case SummaryType.Sum
				Return New SumSummaryCalculator()
			Case SummaryType.Average
				Return New AverageSummaryCalculator()
			Case SummaryType.Minimum
				Return New MinimumSummaryCalculator()
			Case SummaryType.Maximum
				Return New MaximumSummaryCalculator()
			Case SummaryType.Count
				Return New CountSummaryCalculator()
			Case SummaryType.Custom
				Return Me.summarySettingsValue.CustomSummaryCalculator
		End Select
		Return Nothing
	End Function

	Private Function Calculate() As Object
		Dim calculator As ICustomSummaryCalculator = Me.GetCalculator()
		If calculator Is Nothing Then
			Return Nothing
		End If
		Dim rows As RowsCollection = Me.ParentRows
		calculator.BeginCustomSummary(Me.summarySettingsValue, rows)
		For i As Integer = 0 To rows.Count - 1
			Dim row As UltraGridRow = rows(i)
			If Not row.IsFilteredOut Then
				calculator.AggregateCustomSummary(Me.summarySettingsValue, row)
			End If
		Next
		Return calculator.EndCustomSummary(Me.summarySettingsValue, rows)
	End Function

	''' <summary>
	''' Computes the value again and raises SummaryValueChanged when it changed.
	''' </summary>
	Friend Sub Recalculate()
		If Not Me.calculated Then
			Return
		End If
		Dim prevValue As Object = Me.cachedValue
		Me.cachedValue = Me.Calculate()
		Me.OnSummaryValueChanged(prevValue, Me.cachedValue)
	End Sub

	Friend Sub OnSummaryValueChanged(ByVal prevValue As Object, ByVal newValue As Object)
		If Object.Equals(prevValue, newValue) Then
			Return
		End If
		Me.cachedValue = newValue
		Me.calculated = True
		Dim grid As UltraGrid = If(Me.Layout Is Nothing, Nothing, TryCast(Me.Layout.Grid, UltraGrid))
		If Not grid Is Nothing Then
			grid.FireEvent(GridEventIds.SummaryValueChanged, New SummaryValueChangedEventArgs(Me))
		End If
	End Sub

	Public Overrides Function ToString() As String
		Return Me.SummaryText
	End Function

	Friend ReadOnly Property BorderStyleResolved() As UIElementBorderStyle

	Friend Sub InvalidateItemAllRegions()
	End Sub

	Friend Sub ResolveAppearance(ByVal appearance As Global.Infragistics.Win.AppearanceData, ByVal requestedProps As Global.Infragistics.Win.AppearancePropFlags, Optional ByVal summaryDisplayAreaContext As SummaryDisplayAreaContext = Nothing)
	End Sub

	Friend ReadOnly Property ToolTipTextResolved() As String

End Class
