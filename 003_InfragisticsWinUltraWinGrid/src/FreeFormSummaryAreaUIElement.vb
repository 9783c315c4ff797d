#Region "Imports"
Option Strict On

Imports Infragistics.Win
Imports System.Drawing
#End Region ' Imports

#Region "FreeFormSummaryAreaUIElement UI Element Class"

''' <summary>
''' A child element of the SummaryDisplayArea. This element manages a the freeform summaries.
''' </summary>
Public Class FreeFormSummaryAreaUIElement
	Inherits UIElement

	''' <summary>
	''' Constructor for the element class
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

#Region "SummaryDisplayAreaContext"

	Friend ReadOnly Property SummaryDisplayAreaContext() As SummaryDisplayAreaContext
		Get
			return CType(MyBase.GetContext( GetType( SummaryDisplayAreaContext ) ), SummaryDisplayAreaContext)
		End Get
	End Property

#End Region ' SummaryDisplayAreaContext

	''' <summary>
	''' Allows control over the appearance given to the display element.
	''' </summary>
	''' <remarks>
	''' <para class="body">When the user overrides this method in a derived class, the overriding version  
	''' should in turn call this base class method on the derived instance.</para>
	''' </remarks>
	protected Overrides Sub InitAppearance( ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags )
       End Sub

	''' <summary>
	''' returns UIElementBorderStyle.None
	''' </summary>
	Public Overrides ReadOnly Property BorderStyle() As Infragistics.Win.UIElementBorderStyle
		Get
			' no border
			Return UIElementBorderStyle.None
		End Get
	End Property

	''' <summary>
	''' overridden DrawBackColor does not draw a back color.
	''' </summary>
	''' <param name="drawParams"></param>
	Protected Overrides Sub DrawBackColor(ByRef drawParams As Infragistics.Win.UIElementDrawParams)
	End Sub

	''' <summary>
	''' 	Creates the child summary value elements.
	''' </summary>
	Protected Overrides Sub PositionChildElements()
		' Old children are detached first so existing line elements can be taken out for
		' reuse; anything left in oldElements at the end was not reused.
		Dim oldElements As UIElementsCollection = Me.childElementsCollection
		Me.childElementsCollection = Nothing

		Dim rows As RowsCollection = Me.Rows
		' Each early return leaves this area with no child elements.
		If rows Is Nothing Then
			Return
		End If

		With rows.Band
			If Not .HasSummaries Then
				Return
			End If

			Dim summaries As SummarySettingsCollection = .Summaries
			Dim summaryValues As SummaryValuesCollection = rows.SummaryValues
			If summaryValues Is Nothing Then
				Return
			End If

			Dim showCaption As Boolean = .SummaryFooterCaptionVisibleResolved

			Dim hasFixedSummaries As Boolean = summaries.HasFixedSummaries( Me.SummaryDisplayAreaContext )

			' Loop through the levels and create a summary line for each level.
			Dim rectToConsume As Rectangle = Me.RectInsideBorders

			Dim level As Integer = 0

			' Levels are read in order from 0. The first level whose height is 0 or less ends
			' the loop, so no levels after a gap are shown.
			Do

				Dim summaryLineHeight As Integer = summaryValues.GetFreeFormSummaryLineHeight( Me.SummaryDisplayAreaContext, level )

				' If the summary line height is <= 0 then we're done. Exit the do loop.
				If summaryLineHeight <= 0 Then
					Exit Do
				End If

				' Try to find/create the summary value element.
				Dim summaryLineElem As FreeFormSummaryLineUIElement = CType( UIElement.ExtractExistingElement( oldElements, GetType( FreeFormSummaryLineUIElement ), True ), FreeFormSummaryLineUIElement )

				' Reuse is matched by element type only, so a reused line gets its level again
				' through Initialize.
				If summaryLineElem Is Nothing Then
					summaryLineElem = New FreeFormSummaryLineUIElement( Me, level )
				Else
					summaryLineElem.Initialize( level )
				End If

				' Calculate the rectangle for the line.
				Dim summaryLineRect As Rectangle = rectToConsume
				summaryLineRect.Height = summaryLineHeight
				If 0 <> level Then
					' With merged borders, each line after the first moves up one border
					' thickness and grows by it. Example: thickness 1 and heights 20 and 20
					' from Y=0 give the second line Y=19 and Height=21.
					If .Layout.CanMergeAdjacentBorders(.BorderStyleSummaryValueResolved) Then
						Dim borderThickness As Integer = .Layout.GetBorderThickness(.BorderStyleSummaryValueResolved)
						summaryLineRect.Y -= borderThickness
						summaryLineRect.Height += borderThickness
					End If
				End If

				' If the value height for the next level is <= 0 then we're looking
				' at the last value in the band so consume the rest of the rectangle.
				Dim needsAdjustment As Boolean = (summaryValues.GetFreeFormSummaryLineHeight( Me.SummaryDisplayAreaContext, level + 1 ) <= 0)

				' The last line takes the rest of the area. Its height is measured from the
				' shifted top, so the overlap is kept.
				If needsAdjustment Then

					' Don't subtract border thickness here. Already added it just above. 
					summaryLineRect.Height = ( rectToConsume.Bottom - summaryLineRect.Top )
				End If

				' Height must be set before Y because it uses the old Bottom.
				rectToConsume.Height = rectToConsume.Bottom - summaryLineRect.Bottom
				rectToConsume.Y = summaryLineRect.Bottom

				' Set that rectangle for the row.
				summaryLineElem.Rect = summaryLineRect

				' Add the element to our list of child elements.
				Me.ChildElements.Add( summaryLineElem )

				level += 1
			Loop
		End With

		' Dispose elements that could not be reused.
		'
		If Not( oldElements Is Nothing ) Then
			oldElements.Clear()
		End If
		oldElements = Nothing

	End Sub

End Class

#End Region ' FreeFormSummaryAreaUIElement UI Element Class
