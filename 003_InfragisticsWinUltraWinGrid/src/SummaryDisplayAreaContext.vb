#Region "Imports"
Option Strict On

Imports Infragistics.Win

#End Region ' Imports

''' <summary>
''' Represents an object that can be used as a context on UI Elements. You use
''' these objects to differentiate UI Elements that use the same pr primary context
''' </summary>
Friend class SummaryDisplayAreaContext

	#Region "Constants"
	' Constant that provides a shortcut to "OR-ing" together SummaryDisplayArea enumeration values
	Friend Const ALL_SUMMARIES As SummaryDisplayAreas = SummaryDisplayAreas.Top Or _
													   SummaryDisplayAreas.TopFixed Or _
													   SummaryDisplayAreas.Bottom Or _
													   SummaryDisplayAreas.BottomFixed Or _
													   SummaryDisplayAreas.InGroupByRows Or _
													   SummaryDisplayAreas.GroupByRowsFooter
	' Constant that provides a shortcut to "OR-ing" together SummaryDisplayArea enumeration values
	Friend Const ALL_EXCEPT_GROUPBY_SUMMARIES As SummaryDisplayAreas = SummaryDisplayAreas.Top Or _
																	  SummaryDisplayAreas.TopFixed Or _
																	  SummaryDisplayAreas.Bottom Or _
																	  SummaryDisplayAreas.BottomFixed
	#End Region 'Constants

	#Region "Member Vars"

	''' <summary>
	''' A summary matches when it shares an area with matchAny (not checked when matchAny is
	''' None), has every area in matchAll, has none in matchNone, and is not hidden.
	''' </summary>
	Private matchAny As SummaryDisplayAreas
	Private matchAll As SummaryDisplayAreas
	Private matchNone As SummaryDisplayAreas
	Private m_displayArea As SummaryDisplayAreas


	''' <summary>
	''' constructor
	''' </summary>
	''' <param name="matchAny">match any</param>
	Friend Sub New( matchAny as SummaryDisplayAreas )
		' Single-argument form: matchAll and matchNone are None, and the display area equals
		' matchAny.
		Me.New( matchAny, SummaryDisplayAreas.None, SummaryDisplayAreas.None, matchAny )
	End Sub

	''' <summary>
	''' Set only by GetInGroupByRowsSummariesContext; Nothing for every other context.
	''' </summary>
	Private m_groupByRowContext As UltraGridGroupByRow = Nothing

	Friend Sub New( matchAny as SummaryDisplayAreas, _
					matchAll as SummaryDisplayAreas, _
					matchNone as SummaryDisplayAreas, _
					displayArea as SummaryDisplayAreas )

		Me.matchAny = matchAny
		Me.matchAll = matchAll
		Me.matchNone = matchNone
		Me.m_displayArea = displayArea

	End Sub

	#End Region ' Member Vars

	#Region "Methods"


	#Region "IsGroupBySummariesContext"

	''' <summary>
	''' Returns true if this context matches exactly the InGroupByRows summaries.
	''' </summary>
	Friend ReadOnly Property IsGroupByRowSummaries() As Boolean
		Get
			' This is exact equality, so a matchAny that combines InGroupByRows with other
			' areas is not treated as a group-by row context.
			Return SummaryDisplayAreas.InGroupByRows = Me.matchAny
		End Get
	End Property

	''' <summary>
	''' Returns true if this context is for the summary footer of a group-by rows collection.
	''' </summary>
	Friend ReadOnly Property IsGroupByRowsCollectionSummaryFooter() As Boolean
		Get
			' Unlike IsGroupByRowSummaries, this is a bit test, so other areas in matchAny do
			' not change the result.
			Return ( 0 <> ( 64 And CInt(Me.matchAny) ) )
		End Get
	End Property


	#End Region ' IsGroupBySummariesContext

	Friend ReadOnly Property DisplayArea() As SummaryDisplayAreas
		Get
			Return Me.m_displayArea
		End Get
	End Property

	Friend ReadOnly Property IsDisplayAreaTop() As Boolean
		Get
			' DisplayArea is compared exactly, so a combined value counts as neither top nor
			' bottom.
			Return SummaryDisplayAreas.Top = Me.DisplayArea OrElse _
				SummaryDisplayAreas.TopFixed = Me.DisplayArea
		End Get
	End Property


	Friend ReadOnly Property IsDisplayAreaBottom() As Boolean
		Get
			Return SummaryDisplayAreas.Bottom = Me.DisplayArea OrElse _
				SummaryDisplayAreas.BottomFixed = Me.DisplayArea
		End Get
	End Property

	''' <summary>
	''' Checks if this context is a match for a given SummarySettings object.
	''' </summary>
	''' <param name="summary"></param>
	Friend Function DoesSummaryMatch( summary As SummarySettings ) As Boolean
		Dim actuals As SummaryDisplayAreas = summary.SummaryDisplayAreaResolved

		' Area checks run before the hidden check. A hidden summary never matches, whatever
		' its areas.
		If 0 <> Me.matchAny AndAlso 0 = ( Me.matchAny And actuals ) Then
			Return False
		Else
			' A matchAll of None passes every summary.
			If Me.matchAll <> ( Me.matchAll And actuals ) Then
				Return False
			Else
				If summary.HiddenResolvedHelper Then
					Return False
				Else
					If 0 <> ( Me.matchNone And actuals ) Then
						Return False
					Else
						Return True
					End If
				End If
			End If
		End If
	End Function


	''' <summary>
	''' Checks if this context is a match for a given SummaryValue object.
	''' </summary>
	''' <param name="summaryValue"></param>
	Friend Function DoesSummaryMatch( summaryValue As SummaryValue ) As Boolean
		' summaryValue is dereferenced, so Nothing raises NullReferenceException.
		Return Me.DoesSummaryMatch( summaryValue.SummarySettings )
	End Function

	#End Region ' Methods

	#Region "Predefined Static Summary Area Context Accessors"

	#Region "AllExceptGroupbySummaries"
	''' <summary>
	''' Each shared accessor builds a new instance on every call.
	''' </summary>
	Friend Shared ReadOnly Property AllExceptGroupbySummaries() As SummaryDisplayAreaContext
		Get
			Return New SummaryDisplayAreaContext( SummaryDisplayAreas.Top Or SummaryDisplayAreas.TopFixed Or SummaryDisplayAreas.Bottom Or SummaryDisplayAreas.BottomFixed )
		End Get
	End Property
	#End Region ' AllExceptGroupbySummaries

	#Region "OnlyBottomSummarys"
	Friend Shared ReadOnly Property BottomScrollingSummariesContext() As SummaryDisplayAreaContext
		Get
			Return New SummaryDisplayAreaContext( SummaryDisplayAreas.Bottom )
		End Get
	End Property
	#End Region ' OnlyBottomSummaries

	#Region "NoneSummaries"
	''' <summary>
	''' Because matchAny, matchAll and matchNone are all None, every summary that is not hidden
	''' matches this context.
	''' </summary>
	Friend Shared ReadOnly Property NoneSummariesContext() As SummaryDisplayAreaContext
		Get
			Return New SummaryDisplayAreaContext( SummaryDisplayAreas.None )
		End Get
	End Property
	#End Region ' NoneSummaries

	#Region "All Summaries"

	Friend Shared ReadOnly Property AllSummariesContext() As SummaryDisplayAreaContext
		Get
			Return New SummaryDisplayAreaContext( SummaryDisplayAreas.Top Or _
												SummaryDisplayAreas.TopFixed Or _
												SummaryDisplayAreas.Bottom Or _
												SummaryDisplayAreas.BottomFixed Or _
												SummaryDisplayAreas.InGroupByRows Or _
												SummaryDisplayAreas.GroupByRowsFooter )
		End Get
	End Property

	#End Region ' All Summaries

	#Region "InGroupByRows Summaries"

	Friend Shared ReadOnly Property InGroupByRowsSummariesContext() As SummaryDisplayAreaContext
		Get
			Return New SummaryDisplayAreaContext( SummaryDisplayAreas.InGroupByRows )
		End Get
	End Property

	#End Region ' InGroupByRows Summaries


	Friend ReadOnly Property GroupByRowContext() As UltraGridGroupByRow
		Get
			Return Me.m_groupByRowContext
		End Get
	End Property

	''' <summary>
	''' The only way to attach a group-by row. Contexts built any other way return Nothing from
	''' GroupByRowContext.
	''' </summary>
	Friend Shared Function GetInGroupByRowsSummariesContext( groupByRowContext As UltraGridGroupByRow ) As SummaryDisplayAreaContext
		Dim context As New SummaryDisplayAreaContext( SummaryDisplayAreas.InGroupByRows )
		context.m_groupByRowContext = groupByRowContext

		Return context
	End Function

	#End Region ' Predefined Static Summary Area Context Accessors

End Class 'SummaryDisplayAreaContext
