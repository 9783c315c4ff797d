''' <summary>
''' The summaries of a band. Each one is computed over the rows of every rows collection of the
''' band (see RowsCollection.SummaryValues).
''' </summary>
<Serializable()> _
Public Class SummarySettingsCollection
	Inherits SerializedItemsCollectionBase(Of SummarySettings)

	<NonSerialized()> Private bandValue As UltraGridBand = Nothing
	<NonSerialized()> Private summariesVersionValue As Integer = 0

	Friend Sub New(ByVal band As UltraGridBand)
		Me.bandValue = band
	End Sub

	Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
		MyBase.New(info, context)
	End Sub

	''' <summary>
	''' Joins loaded summaries to the band: each finds its source column again.
	''' </summary>
	Friend Sub InitBand(ByVal band As UltraGridBand)
		Me.bandValue = band
		For i As Integer = 0 To Me.Count - 1
			Me(i).OnDeserializationComplete(Me)
		Next
	End Sub

	''' <summary>
	''' Takes over the loaded summaries (by key) that this collection lacks.
	''' </summary>
	Friend Sub InitializeFrom(ByVal source As SummarySettingsCollection)
		For i As Integer = 0 To source.Count - 1
			Dim summary As SummarySettings = source(i)
			If Not Me.Exists(summary.Key) Then
				MyBase.InternalAdd(summary)
				summary.OnDeserializationComplete(Me)
			End If
		Next
		Me.BumpSummariesVersion()
	End Sub

	Public ReadOnly Property Band() As UltraGridBand
		Get
			Return Me.bandValue
		End Get
	End Property

	Default Public ReadOnly Property Item(ByVal index As Integer) As SummarySettings
		Get
			Return CType(Me.GetItem(index), SummarySettings)
		End Get
	End Property

	Default Public ReadOnly Property Item(ByVal key As String) As SummarySettings
		Get
			Return CType(Me.GetItem(key), SummarySettings)
		End Get
	End Property

	''' <summary>
	''' Adds a summary of the given type over the source column.
	''' </summary>
	Public Function Add(ByVal summaryType As SummaryType, ByVal sourceColumn As UltraGridColumn) As SummarySettings
		Return Me.Add(Nothing, summaryType, Nothing, sourceColumn, SummaryPosition.UseSummaryPositionColumn, Nothing)
	End Function

	Public Function Add(ByVal key As String, ByVal summaryType As SummaryType, ByVal sourceColumn As UltraGridColumn) As SummarySettings
		Return Me.Add(key, summaryType, Nothing, sourceColumn, SummaryPosition.UseSummaryPositionColumn, Nothing)
	End Function

	''' <summary>
	''' Adds a summary; a Custom one is computed by the given calculator.
	''' </summary>
	Public Function Add(ByVal key As String, ByVal summaryType As SummaryType, ByVal customSummaryCalculator As ICustomSummaryCalculator, ByVal sourceColumn As UltraGridColumn, ByVal summaryPosition As SummaryPosition, ByVal summaryPositionColumn As UltraGridColumn) As SummarySettings
		If Not key Is Nothing AndAlso key.Length > 0 Then
			Me.ValidateKeyDoesNotExist(key)
		End If
		Dim summary As New SummarySettings(If(key, String.Empty), Me, summaryType, customSummaryCalculator, sourceColumn, summaryPosition, summaryPositionColumn, Nothing)
		MyBase.InternalAdd(summary)
		Me.BumpSummariesVersion()
		Return summary
	End Function

	Public Sub Remove(ByVal summary As SummarySettings)
		MyBase.InternalRemove(summary)
		Me.BumpSummariesVersion()
	End Sub

	Public Sub Clear()
		MyBase.InternalClear()
		Me.BumpSummariesVersion()
	End Sub

	Friend ReadOnly Property SummariesVersion() As Integer
		Get
			Return Me.summariesVersionValue
		End Get
	End Property

	Friend Sub BumpSummariesVersion()
		Me.summariesVersionValue += 1
	End Sub

	Friend Function HasFixedSummaries(ByVal context As SummaryDisplayAreaContext) As Boolean
		For i As Integer = 0 To Me.Count - 1
			If Me(i).IsFixedSummary AndAlso Not Me(i).HiddenResolvedHelper Then
				Return True
			End If
		Next
		Return False
	End Function

	Friend Function HasFreeFormSummaries(ByVal context As SummaryDisplayAreaContext) As Boolean
		For i As Integer = 0 To Me.Count - 1
			If Me(i).IsFreeFormSummary AndAlso Not Me(i).HiddenResolvedHelper Then
				Return True
			End If
		Next
		Return False
	End Function

	Friend Sub GetFixedSummariesForLevel(ByVal context As SummaryDisplayAreaContext, ByVal level As Integer, ByVal list As IList)
		For i As Integer = 0 To Me.Count - 1
			If Me(i).IsFixedSummary AndAlso Not Me(i).HiddenResolvedHelper AndAlso Me(i).Lines > level Then
				list.Add(Me(i))
			End If
		Next
	End Sub

	Friend Sub GetFreeFormSummariesForLevel(ByVal context As SummaryDisplayAreaContext, ByVal level As Integer, ByVal list As IList)
		For i As Integer = 0 To Me.Count - 1
			If Me(i).IsFreeFormSummary AndAlso Not Me(i).HiddenResolvedHelper AndAlso Me(i).Lines > level Then
				list.Add(Me(i))
			End If
		Next
	End Sub

End Class
