#Region "Imports"
Option Strict On

Imports Infragistics.Shared
Imports Infragistics.Win
Imports System.Drawing
#End Region ' Imports

#Region "FreeFormSummaryLineUIElement UI Element Class"

''' <summary>
''' A child element of the FreeFormSummaryAreaUIElement. This element manages a summary line.
''' </summary>
Public Class FreeFormSummaryLineUIElement
	Inherits UIElement

	''' <summary>
	''' Stays -1 only until the constructor calls Initialize, which never stores a negative
	''' level.
	''' </summary>
	Private level As Integer = -1

	''' <summary>
	''' Constructor for the element class
	''' </summary>
	''' <param name="parent">The parent of VisibleElement. It cannot be Nothing. All elements must have a parent.</param>
	''' <param name="level">level of the summary in the band/summary control.</param>
	''' <remarks>
	'''    <para>A summary level represents a vertical ordering of the summaries in a summary 
	''' display area. If there are three summaries at level 0 then each of those three
	''' summaries will appear in a separate column. Each subsequent level's summaries will
	''' appear on their own separate line under the row above.
	'''    </para>
	''' </remarks>
	Friend Sub New( parent As UIElement, level As Integer )
		MyBase.new( parent )
		Me.Initialize( level )
	End Sub

	''' <summary>
	''' Shared by the constructor and by reuse in the area's layout pass. A negative level
	''' throws ArgumentOutOfRangeException and leaves the stored level unchanged.
	''' </summary>
	Friend Sub Initialize( level As Integer )
		If level < 0 Then
			Throw New ArgumentOutOfRangeException( SR.GetString( "LE_ArgumentOutOfRangeException_148" ), level, SR.GetString( "LE_ArgumentOutOfRangeException_344" ) )
		Else
			Me.level = level
		End If
	End Sub

#Region "UltraGrid UI Element Context Accessor Properties"

	Private ReadOnly Property Rows() As RowsCollection
		Get
			Return CType(Me.GetContext(GetType(RowsCollection), True), RowsCollection)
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
       End Sub

	Friend ReadOnly Property SummaryDisplayAreaContext() As SummaryDisplayAreaContext
		Get
			Return CType(MyBase.GetContext( GetType( SummaryDisplayAreaContext ) ), SummaryDisplayAreaContext)
		End Get
	End Property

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
		' Old children are detached so existing value elements can be reused; those left over
		' at the end are cleared.
		Dim oldElements As UIElementsCollection = Me.childElementsCollection
		Me.childElementsCollection = Nothing

		Dim rows As RowsCollection = Me.Rows
		If rows Is Nothing Then
			' Each early return leaves the line with no child elements.
			Return
		End If


		With rows.Band
               If Not .HasSummaries Then
                   Return
               End If

               Dim summaryValues As SummaryValuesCollection = rows.SummaryValues
               If summaryValues Is Nothing Then
                   Return
               End If


               Dim summaries As SummarySettingsCollection = .Summaries
               Dim list As New ArrayList()
               ' Fills list with the free-form summaries of this line's level that match the
               ' current display area context.
               summaries.GetFreeFormSummariesForLevel(Me.SummaryDisplayAreaContext, level, list)

               ' Create summary value elements for each SummarySettings object in the list
               Dim rectToConsume As Rectangle = Me.RectInsideBorders


               ' Get the layout settings, and remember if we can have shared borders.
               Dim canMergeBorders As Boolean = .Layout.CanMergeAdjacentBorders(.BorderStyleSummaryValueResolved)
               Dim borderThickness As Integer = .Layout.GetBorderThickness(.BorderStyleSummaryValueResolved)

               For i As Integer = 0 To list.Count - 1

                   ' Items that are not SummarySettings, and summaries with no value in this
                   ' collection, get no element.
                   Dim summary As SummarySettings = TryCast(list(i), SummarySettings)
                   If summary IsNot Nothing Then

                       ' Try to find/create the summary value element.
                       Dim summaryValue As SummaryValue = summaryValues.GetSummaryValueFor(summary)
                       If summaryValue IsNot Nothing Then

                           ' Calculate the rectangle to use for the row.
                           Dim componentWidth As Integer = rectToConsume.Width \ 3
                           ' The line is split into three equal columns. Integer division drops
                           ' up to 2 pixels, and these are added to the Right column. Example:
                           ' width 100 gives 33 each with remainder 1, so Left spans 0 to 33,
                           ' Center 33 to 66, and Right 66 to 100 with width 34.
                           Dim remainder As Integer = rectToConsume.Width Mod 3
                           Dim summaryRect As Rectangle = rectToConsume
                           summaryRect.Width = componentWidth

                           ' The rectangle depends only on the position, so several summaries
                           ' with the same position on one level get the same rectangle and
                           ' overlap.
                           Select Case summary.SummaryPosition
                               Case SummaryPosition.Left
                                   ' Do nothing.

                               Case SummaryPosition.Center
                                   ' With merged borders, Center and Right move left by one
                                   ' border thickness and widen by it. Each then shares the
                                   ' border of the column to its left.
                                   summaryRect.X += summaryRect.Width
                                   If canMergeBorders Then
                                       summaryRect.X -= borderThickness
                                       summaryRect.Width += borderThickness
                                   End If

                               Case SummaryPosition.Right
                                   summaryRect.X += 2 * summaryRect.Width
                                   summaryRect.Width += remainder
                                   If canMergeBorders Then
                                       summaryRect.X -= borderThickness
                                       summaryRect.Width += borderThickness
                                   End If

                               Case Else
                                   ' Other positions are not displayed in a free-form line.
                                   Continue For
                           End Select

                           ' We create the SummaryValueUIElement here because when summary display
                           ' area contexts are used, it's possible more than one summary value object
                           ' could be in the same place in the UI.
                           '
                           Dim summaryValueElem As SummaryValueUIElement = CType( UIElement.ExtractExistingElement( oldElements, GetType( SummaryValueUIElement ), True ), SummaryValueUIElement )

                           ' Reuse is matched by type only, so Initialize binds the reused
                           ' element to this summary value.
                           If summaryValueElem Is Nothing Then
                               summaryValueElem = New SummaryValueUIElement( Me, summaryValue )
                           Else
                               summaryValueElem.Initialize( summaryValue )
                           End If
                           summaryValueElem.Rect = summaryRect
                           Me.ChildElements.Add( summaryValueElem )
                       End If
                   End If

               Next i
           End With

           ' Dispose elements that could not be reused.
           If oldElements IsNot Nothing Then
               oldElements.Clear()
           End If
           oldElements = Nothing
       End Sub

End Class

#End Region ' FreeFormSummaryLineUIElement UI Element Class
