''' <summary>
''' The summary values of one rows collection: one SummaryValue for each summary of the band.
''' </summary>
Public Class SummaryValuesCollection
	Inherits SubObjectsCollectionBase

	Private ReadOnly rowsValue As RowsCollection
	Private verifiedSummariesVersion As Integer = -1

	Friend Sub New(ByVal rows As RowsCollection)
		Me.rowsValue = rows
	End Sub

	Public ReadOnly Property Rows() As RowsCollection
		Get
			Return Me.rowsValue
		End Get
	End Property

	''' <summary>
	''' Makes one value for each summary of the band, keeping the values still wanted.
	''' </summary>
	Private Sub EnsureInSync()
		Dim summaries As SummarySettingsCollection = Me.rowsValue.Band.Summaries
		If Me.verifiedSummariesVersion = summaries.SummariesVersion Then
			Return
		End If
		Dim old As New Hashtable()
		For i As Integer = 0 To MyBase.Count - 1
			Dim value As SummaryValue = CType(Me.GetItem(i), SummaryValue)
			old(value.SummarySettings) = value
		Next
		Me.InternalClear()
		For i As Integer = 0 To summaries.Count - 1
			Dim value As SummaryValue = CType(old(summaries(i)), SummaryValue)
			If value Is Nothing Then
				value = New SummaryValue(Me, summaries(i))
			End If
			Me.InternalAdd(value)
		Next
		Me.verifiedSummariesVersion = summaries.SummariesVersion
	End Sub

	Public Overrides ReadOnly Property Count() As Integer
		Get
			Me.EnsureInSync()
			Return MyBase.Count
		End Get
	End Property

	Default Public ReadOnly Property Item(ByVal index As Integer) As SummaryValue
		Get
			Me.EnsureInSync()
			Return CType(Me.GetItem(index), SummaryValue)
		End Get
	End Property

	Default Public ReadOnly Property Item(ByVal key As String) As SummaryValue
		Get
			Me.EnsureInSync()
			For i As Integer = 0 To MyBase.Count - 1
				Dim value As SummaryValue = CType(Me.GetItem(i), SummaryValue)
				If String.Compare(value.SummarySettings.Key, key, True) = 0 Then
					Return value
				End If
			Next
			Return Nothing
		End Get
	End Property

	Friend Function GetSummaryValueFor(ByVal summary As SummarySettings) As SummaryValue
		Me.EnsureInSync()
		For i As Integer = 0 To MyBase.Count - 1
			Dim value As SummaryValue = CType(Me.GetItem(i), SummaryValue)
			If value.SummarySettings Is summary Then
				Return value
			End If
		Next
		Return Nothing
	End Function

	''' <summary>
	''' A cell value of the rows changed: each summary is computed again and reports a change.
	''' </summary>
	Friend Sub OnDataChanged()
		If MyBase.Count = 0 AndAlso Not Me.rowsValue.Band.HasSummaries Then
			Return
		End If
		Me.EnsureInSync()
		For i As Integer = 0 To MyBase.Count - 1
			CType(Me.GetItem(i), SummaryValue).Recalculate()
		Next
	End Sub

	Friend Function GetSummaryFooterCaption() As String
		Return String.Empty
	End Function

	Friend Function GetFixedSummaryLineHeight(ByVal summaryDisplayAreaContext As SummaryDisplayAreaContext, ByVal level As Integer) As Integer
		Return Nothing
	End Function

	Friend Function GetFreeFormSummaryLineHeight(ByVal summaryDisplayAreaContext As SummaryDisplayAreaContext, ByVal level As Integer) As Integer
		Return Nothing
	End Function

	Friend Sub ResolveSummaryFooterCaptionAppearance(ByVal appearance As Global.Infragistics.Win.AppearanceData, ByVal requestedProps As Global.Infragistics.Win.AppearancePropFlags)
	End Sub

	Friend Function GetSummaryValueFromPosition(ByVal useSummaryPositionColumn As SummaryPosition, ByVal value2 As UltraGridColumn, ByVal index As Integer) As SummaryValue
		Return Nothing
	End Function

End Class
