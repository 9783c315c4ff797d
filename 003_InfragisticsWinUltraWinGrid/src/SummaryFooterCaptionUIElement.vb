#Region "Imports"

Option Strict On

Imports Infragistics.Win

#End Region

#Region "SummaryFooterCaptionUIElement UI Element Class"

''' <summary>
''' A child element of SummaryDisplayArea that manages the display of Summary Heading
''' </summary>
Public Class SummaryFooterCaptionUIElement
	Inherits UIElement

	''' <summary>
	''' Constructor for a row UI element.
	''' </summary>
	''' <param name="parent">The parent of VisibleElement. It cannot be Nothing. All elements must have a parent.</param>
	Friend Sub New(parent As UIElement)
		MyBase.New(parent)
	End Sub


#Region "UltraGrid UI Element Context Accessor Properties"

	Private ReadOnly Property Rows() As RowsCollection
		Get
			Return CType(Me.GetContext(GetType(RowsCollection), True), RowsCollection)
		End Get
	End Property


	Friend ReadOnly Property SummaryValues() As SummaryValuesCollection
		Get
			Return CType(Me.GetContext(GetType(SummaryValuesCollection), True), SummaryValuesCollection)
		End Get
	End Property

#End Region ' UltraGrid UI Element Context Accessor Properties

	''' <summary>
	''' Allows control over the appearance given to the display element.
	''' </summary>
	''' <remarks>
	''' <para class="body">When the user overrides this method in a derived class, the overriding version  
	''' should in turn call this base class method on the derived instance.</para>
	''' </remarks>
	protected Overrides Sub InitAppearance( ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags )

		' Without a SummaryValues context the caption appearance is not resolved here.
		If Not Me.SummaryValues Is Nothing Then
			Me.SummaryValues.ResolveSummaryFooterCaptionAppearance( appearance, requestedProps )
		End If

	End Sub

	''' <summary>
	''' returns the resolved border style of the band's summary footer caption
	''' </summary>
	Public Overrides ReadOnly Property BorderStyle() As Infragistics.Win.UIElementBorderStyle
		Get
			' Rows.Band is read without a check, so this needs a RowsCollection context.
			Return Me.Rows.Band.BorderStyleSummaryFooterCaptionResolved
		End Get
	End Property

	''' <summary>
	''' 	Causes the element to reposition its children or perform other actions needed to maintain the 'correct' state.
	''' </summary>
	Protected Overrides Sub PositionChildElements()
		' The existing text element is taken out before Clear so it survives the Clear and can
		' be reused.
		Dim textElem As TextUIElement = CType( UIElement.ExtractExistingElement( Me.ChildElements, GetType( TextUIElement ), True ), TextUIElement )

		Me.ChildElements.Clear()

		' With no SummaryValues context the caption text is empty.
		Dim text As String = If( Not Me.SummaryValues Is Nothing, Me.SummaryValues.GetSummaryFooterCaption(), "" )

		If textElem Is Nothing Then
			textElem = New TextUIElement( Me, text )
		Else
			textElem.Text = text
		End If

		textElem.Rect = Me.RectInsideBorders
		Me.ChildElements.Add( textElem )
	End Sub


End Class

#End Region ' SummaryFooterCaptionUIElement UI Element Class
