' Holds the summary line's level and two context lookups: the rows collection and whether the
' nearest summary footer ancestor uses fixed headers.
#Region "Imports"
Option Strict On

Imports Infragistics.Win
#End Region ' Imports

Partial Public Class FixedSummaryLineUIElement

#Region "FixedSummaryLineUIElement"

#Region "Private Vars"

	''' <summary>
	''' Stays -1 until Initialize stores a non-negative level, which PositionChildElements uses to
	''' pick this line's fixed summaries.
	''' </summary>
	Private level As Integer = - 1

#End Region ' Private Vars

#Region "UltraGrid UI Element Context Accessor Properties"

	Private ReadOnly Property Rows() As RowsCollection
		Get
			Return CType( Me.GetContext( GetType( RowsCollection ), True ), RowsCollection )
		End Get
	End Property

	Private ReadOnly Property UsingFixedHeaders() As Boolean
		Get
               Dim summaryFooterUI As SummaryFooterUIElement = DirectCast(MyBase.Parent.GetAncestor(GetType(SummaryFooterUIElement)), SummaryFooterUIElement)
               ' False when there is no summary footer ancestor, so PositionChildElements skips
               ' the fixed-header clip offset.
               Return Not summaryFooterUI Is Nothing AndAlso summaryFooterUI.usingFixedHeaders
		End Get
	End Property

#End Region ' UltraGrid UI Element Context Accessor Properties

#End Region ' FixedSummaryLineUIElement


End Class
