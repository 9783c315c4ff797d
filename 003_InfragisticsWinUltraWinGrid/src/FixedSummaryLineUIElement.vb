#Region "Imports"
Option Strict On

Imports Infragistics.Shared
Imports Infragistics.Win
Imports Infragistics.Win.Layout
Imports System.Drawing
#End Region ' Imports

''' <summary>
''' A child element of the FixedSummaryAreaUIElement. This element manages a summary line.
''' </summary>
Partial Public Class FixedSummaryLineUIElement
	Inherits UIElement

#Region "FixedSummaryLineUIElement"


#Region "Constructor"


	''' <param name="parent">The parent of VisibleElement. It cannot be Nothing. All elements must have a parent.</param>
	Friend Sub New( parent As UIElement, level As Integer )
		MyBase.New( parent )
		Me.Initialize( level )
	End Sub


	Friend Sub Initialize( level As Integer )
		If level < 0 Then
			Throw New ArgumentOutOfRangeException( SR.GetString("LE_ArgumentOutOfRangeException_148"), level, SR.GetString("LE_ArgumentOutOfRangeException_344") )
		Else
			Me.level = level
		End If
	End Sub

#End Region ' Constructor

#Region "UltraGridColumn Accessor Properties, Paint Methods"

	''' <summary>
	''' Retrieves the rectangle origin extent and width for the given column. Used for fixed summaries.
	''' </summary>
	Friend Sub GetSummaryLocation(column As UltraGridColumn, ByRef x As Integer, ByRef width As Integer)
		' Both outputs start at -1. The caller skips any summary whose width stays negative.
		Dim ScrollColumn As ColScrollRegion = CType(Me.GetContext(GetType(ColScrollRegion), True), ColScrollRegion)
		x = -1
		width = -1

		' calculate origin and width from the header.
		If Not column.Group Is Nothing AndAlso Not column.Group.Header Is Nothing Then
			Dim groupHeader As HeaderBase = column.Group.Header
			Dim groupHeaderHeight, groupHeaderOrigin As Integer
			groupHeader.GetDimensions( PositionDimensions.InsidePreRowSelectors, DimOriginBase.OnScreen, groupHeaderOrigin, groupHeaderHeight, ScrollColumn )

			Dim scrollRegionRect As New Rectangle( 0, 0, 0, 0 )

			scrollRegionRect.X = groupHeader.GetOnScreenOrigin( ScrollColumn, True )

			Dim headerRect As New Rectangle( 0, 0, 0, 0 )
			Dim headerAnnotationRect As New Rectangle( 0, 0, 0, 0 )
			column.CalculateHeaderRect( headerRect, headerAnnotationRect )

			' For a column in a group, the origin is the group header's on-screen origin plus
			' the column's header offset inside the group plus RelativeOrigin. Example: a
			' group origin of 200, a header X of 10 and a RelativeOrigin of 0 give x=210.
			x = groupHeaderOrigin + headerRect.X + column.RelativeOrigin
			width = headerRect.Width

		Else
			column.Header.GetDimensions( PositionDimensions.InsidePreRowSelectors, DimOriginBase.OnScreen, x, width, ScrollColumn )
		End If

		' The last column, or in displayed groups the last item of the last group's level, is
		' widened to reach this line's right edge. It is never narrowed. Example: x=300,
		' width=80 and a right edge of 420 give width=120.
		If column.Layout.AutoFitExtendLastColumn Then
			If ( Not column.Group Is Nothing AndAlso column.Band.GroupsDisplayed _
					AndAlso column.Group.LastItem AndAlso column.LastItemInLevel ) OrElse column.LastItem Then
				' if extending the last column, do it.

				' Make sure to use the adjusted inside borders rect.
				Dim adjustedRect As Rectangle = Me.RectInsideBorders

				If x + width < adjustedRect.Right Then
					width = adjustedRect.Right - x
				End If
			End If
		End If
	End Sub

	''' <summary>
	''' Returns a reused or new element bound to summaryValue. The caller sets its Rect and adds
	''' it to the children.
	''' </summary>
	Friend Function InternalGetSummaryValueUIElement( oldElements As UIElementsCollection, summaryValue As SummaryValue ) As SummaryValueUIElement
		Dim summaryValueElem As SummaryValueUIElement = CType( UIElement.ExtractExistingElement( oldElements, GetType( SummaryValueUIElement ), True ), SummaryValueUIElement )

		If summaryValueElem Is Nothing Then
			summaryValueElem = New SummaryValueUIElement( Me, summaryValue )
		Else
			summaryValueElem.Initialize( summaryValue )
		End If

		Return summaryValueElem
	End Function

#End Region ' UltraGridColumn Accessor Properties, Paint Methods

#Region "SummaryDisplayAreaContext"

	Friend ReadOnly Property SummaryDisplayAreaContext() As SummaryDisplayAreaContext
		Get
			Return CType( MyBase.GetContext( GetType( SummaryDisplayAreaContext ) ), SummaryDisplayAreaContext )
		End Get
	End Property

#End Region ' SummaryDisplayAreaContext

#Region "Overriden Properties and Methods"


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
		' Old children are detached so value elements can be reused; anything left over is
		' cleared at the end.
		Dim oldElements As UIElementsCollection = Me.childElementsCollection
		Me.childElementsCollection = Nothing

		Dim rows As RowsCollection = Me.Rows
		If rows Is Nothing Then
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
               Dim sumDisplayAreaContext As SummaryDisplayAreaContext = Me.SummaryDisplayAreaContext
               summaries.GetFixedSummariesForLevel(sumDisplayAreaContext, level, list)

               ' Create summary value elements for each SummarySettings object in the list
               Dim rectToConsume As Rectangle = Me.RectInsideBorders
               Dim clientRect As Rectangle = rectToConsume

               ' Get the layout settings, and remember if we can have shared borders.
               Dim canMergeBorders As Boolean = .Layout.CanMergeAdjacentBorders(.BorderStyleSummaryValueResolved)
               Dim borderThickness As Integer = .Layout.GetBorderThickness(.BorderStyleSummaryValueResolved)

               ' Int32.MinValue means the group-by row sets no clip. Math.Max below then leaves
               ' clipLeft unchanged.
               Dim clipRight As Integer = Int32.MinValue

               ' When the summaries are displayed in a group-by row, use the
               ' clip position of the group-by row's summary footer.
               '
               If sumDisplayAreaContext.IsGroupByRowSummaries Then
                   ' If no GroupByRowUIElement ancestor exists, no group-by row clip applies.
                   Dim groupByRowElem As GroupByRowUIElement = DirectCast( Me.GetAncestor( GetType( GroupByRowUIElement ) ), GroupByRowUIElement )

                   If Not ( groupByRowElem Is Nothing ) Then
                       clipRight = groupByRowElem.groupByRowSummaryFooter_ClipLeft
                   End If
               End If

               ' If we are using row layout, get a layout manager so we can layout the summaries.
               Dim layoutManager As LayoutManagerBase = If(.UseRowLayoutResolved, .GetSummaryLayoutManager(sumDisplayAreaContext), Nothing)

               ' Under row layout the layout manager places the summaries and receives
               ' oldElements for reuse. None of the column-based placement below runs.
               If layoutManager IsNot Nothing Then
                   layoutManager.LayoutContainer(New LayoutContainerSummaryArea(Me, oldElements, clipRight), Nothing)
               Else

                   Dim scrollRegion As ColScrollRegion = DirectCast( MyBase.GetContext( GetType( ColScrollRegion ) ), ColScrollRegion )

                   ' This may not have been adjusted for the fixed header cell separator, so adjust it here.
                   Dim clipLeft As Integer = MyBase.Rect.X

                   ' Consider fixed headers while laying out summaries.
                   If scrollRegion IsNot Nothing AndAlso Me.UsingFixedHeaders AndAlso .HasFixedHeaders(scrollRegion) Then
                       ' With fixed headers, scrolling summaries are clipped at the right edge of
                       ' the row selectors plus the fixed headers. Example: Rect.X=0, a row
                       ' selector extent of 15 and a fixed extent of 120 give clipLeft=135.
                       clipLeft += .RowSelectorExtent + .GetFixedHeadersExtent(scrollRegion)

                       ' When the fixed summary footer for group by rows is left aligned with the group by row, it should have
                       ' the same indentation as the row.
                       If UltraGridSummaryRow.ShouldLeftAlignGroupByRowsFooter(sumDisplayAreaContext, rows) Then
                           ' A left-aligned group-by footer is indented like its rows, so the
                           ' clip moves right by the same indent.
                           clipLeft += .CalcGroupBySummariesIndent(rows)
                       End If
                   End If


                   ' Set when any scrolling summary is cut at clipLeft. In a group-by row
                   ' context, the fixed cell separator is added only then.
                   Dim flushRight As Boolean = False

                   ' The larger of the fixed-header clip and the group-by row clip wins.
                   clipLeft = Math.Max(clipLeft, clipRight)

                   ' Loop thru and create summary value ui elems.
                   For i As Integer = 0 To (list.Count - 1)

                       Dim summary As SummarySettings = TryCast(list(i), SummarySettings)
                       If summary IsNot Nothing Then

                           ' Try to find/create the summary value element.
                           Dim summaryValue As SummaryValue = summaryValues.GetSummaryValueFor( summary )
                           If summaryValue IsNot Nothing Then

                               ' Get the column the summary is positioned under.
                               Dim column As UltraGridColumn = summary.SummaryPositionColumnResolved
                               ' Summaries with no resolved column get no element.
                               If column IsNot Nothing Then
                                   Dim reqdWidth As Integer
                                   Dim reqdOrigin As Integer
                                   ' calculate the reqd orign and width of the summary value
                                   ' based on the column extents.
                                   '
                                   GetSummaryLocation(column, reqdOrigin, reqdWidth)
                                   If reqdWidth >= 0 Then

                                       Dim adjustment As Integer = 0

                                       ' If the summary value has been scrolled "into view" then 
                                       ' clip it's leading edge.
                                       If reqdOrigin < clientRect.X Then
                                           ' A summary starting left of the line is trimmed to
                                           ' begin at clientRect.X. With fixed headers, a trim of
                                           ' more than 2 pixels is undone and the summary keeps
                                           ' its full extent. Example: an origin of -5 and a
                                           ' client X of 0 give an adjustment of 5.
                                           adjustment = clientRect.X - reqdOrigin

                                           If .UseFixedHeadersResolved(scrollRegion) AndAlso adjustment > 2 Then
                                               adjustment = 0
                                           End If
                                       End If

                                       reqdOrigin = reqdOrigin + adjustment
                                       reqdWidth = reqdWidth - adjustment
                                       Dim summaryRect As Rectangle = New Rectangle( reqdOrigin, clientRect.Y, reqdWidth, clientRect.Height )

                                       ' A summary that is not fixed is only created if it is not
                                       ' entirely to the left of the clip position.
                                       '
                                       Dim isFixedSummary As Boolean = .IsHeaderFixed(scrollRegion, column.Header)
                                       ' Summaries under fixed columns are always created. Others
                                       ' are created only if their right edge reaches clipLeft.
                                       If isFixedSummary OrElse summaryRect.Right >= clipLeft Then

                                           ' A non-fixed summary that starts left of the clip position
                                           ' only shows the part to the right of it.
                                           Dim clipSelfRect As Rectangle = Rectangle.Empty
                                           ' The clip rect keeps only the part right of clipLeft;
                                           ' Empty means no clipping. Example: X=100, width=80
                                           ' and clipLeft=135 give a clip with X=135 and
                                           ' width=45.
                                           If Not isFixedSummary AndAlso summaryRect.X < clipLeft Then
                                               clipSelfRect = summaryRect
                                               clipSelfRect.X = clipLeft
                                               clipSelfRect.Width = summaryRect.Right - clipSelfRect.X
                                               flushRight = True
                                           End If

                                           Dim summaryValueElem As SummaryValueUIElement = InternalGetSummaryValueUIElement(oldElements, summaryValue)

                                           ' Expand the summary value rect by the border width (if the borders
                                           ' are being merged).
                                           '
                                           If canMergeBorders Then
                                               ' With merged borders, each summary not at the
                                               ' line's left edge grows left by one border
                                               ' thickness over its neighbour's border. This branch
                                               ' does no clamping to clientRect.
                                               If summaryRect.X > MyBase.Rect.X Then
                                                   summaryRect.X -= borderThickness
                                                   summaryRect.Width += borderThickness
                                               End If
                                           Else
                                               ' Without merging, the right side is trimmed to
                                               ' clientRect first, and then X is moved up to
                                               ' clientRect.Left.
                                               If summaryRect.Right > clientRect.Right Then
                                                   summaryRect.Width = clientRect.Right - summaryRect.Left
                                               End If

                                               ' Also make sure the we're not starting before the start
                                               ' of the summary footer.
                                               If summaryRect.Left < clientRect.Left Then
                                                   summaryRect.Width -= clientRect.Left - summaryRect.Left
                                                   summaryRect.X = clientRect.Left
                                               End If
                                           End If

                                           summaryValueElem.Rect = summaryRect

                                           ' Set on every pass so a reused element never keeps a
                                           ' clip from an earlier layout.
                                           summaryValueElem.InternalSetClipSelfRegion(clipSelfRect)

                                           Me.ChildElements.Add(summaryValueElem)
                                       End If
                                   End If
                               End If
                           End If
                       End If
                   Next i

                   ' The separator is added only when clipLeft lies strictly inside this line. In
                   ' a group-by row, it is added only if some summary was clipped.
                   If clipLeft > MyBase.Rect.X AndAlso clipLeft < MyBase.Rect.Right _
                           AndAlso (flushRight OrElse Not sumDisplayAreaContext.IsGroupByRowSummaries) Then
                       RowCellAreaUIElementBase.AddFixedCellSeparatorUIElement(Me, rows.Band, oldElements, clipLeft)
                   End If

               End If
           End With

           ' Dispose elements that could not be reused.
           If oldElements IsNot Nothing Then
               oldElements.Clear()
           End If
           oldElements = Nothing
       End Sub

#End Region ' Overriden Properties and Methods

#End Region ' FixedSummaryLineUIElement


End Class
