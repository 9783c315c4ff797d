#Region "Imports"
Option Strict On

Imports Infragistics.Shared
Imports Infragistics.Win
Imports System.Drawing
#End Region ' Imports

#Region "SummaryValueUIElement UI Element Class"

''' <summary>
''' A child element of the FixedSummaryLineUIElement. This element manages the display of a Summary Value 
''' </summary>
Public Class SummaryValueUIElement
	Inherits UIElement

	''' <summary>
	''' Constructor for a row UI element.
	''' </summary>
	''' <param name="parent">The parent of VisibleElement. It cannot be Nothing. All elements must have a parent.</param>
	''' <param name="summaryValue">the SummaryValue object that we need to display</param>
	Friend Sub New(parent As UIElement, summaryValue As SummaryValue)
		MyBase.New(parent)
		Me.Initialize(summaryValue)
	End Sub

	''' <summary>
	''' Shared by the constructor and by reuse. Nothing throws ArgumentNullException and keeps
	''' the previous binding.
	''' </summary>
	Friend Sub Initialize(summaryValue As SummaryValue)
		If summaryValue Is Nothing Then
			Throw New ArgumentNullException( SR.GetString( "LE_ArgumentNullException_345" ), SR.GetString( "LE_ArgumentNullException_346" ) )
		Else
			Me.m_summaryValue = summaryValue
			Me.PrimaryContext = summaryValue
			' A reused element starts unclipped. The owning line sets a new clip after
			' positioning it.
			Me.clipSelfRect = Rectangle.Empty
		End If
	End Sub

	''' <summary>
	''' SummaryValue object that we need to display.
	''' </summary>
	Public ReadOnly Property SummaryValue() As SummaryValue
		Get
			Return Me.m_summaryValue
		End Get
	End Property

	Private m_summaryValue As SummaryValue = Nothing

#Region "UltraGrid UI Element Context Accessor Properties"

	Private ReadOnly Property Rows() As RowsCollection
		Get
			Return CType(Me.GetContext(GetType(RowsCollection), True), RowsCollection)
		End Get
	End Property


	Friend ReadOnly Property SummaryDisplayAreaContext() As SummaryDisplayAreaContext
		Get
			Return CType(MyBase.GetContext( GetType( SummaryDisplayAreaContext ) ), SummaryDisplayAreaContext)
		End Get
	End Property

#End Region	' UltraGrid UI Element Context Accessor Properties

	Private clipSelfRect As Rectangle = Rectangle.Empty

	''' <summary>
	''' Internal.Do not use. Used to clip this UI element by setting the clipping region. 
	''' </summary>
	''' <param name="clipSelfRect">Rectangle to clip the UI element to.</param>
	Friend Sub InternalSetClipSelfRegion( clipSelfRect As Rectangle )

		Me.clipSelfRect = clipSelfRect
	End Sub
	
	''' <summary>
	''' Allows control over the appearance given to the display element.
	''' </summary>
	''' <remarks>
	''' <para class="body">When the user overrides this method in a derived class, the overriding version  
	''' should in turn call this base class method on the derived instance.</para>
	''' </remarks>
	protected Overrides Sub InitAppearance( ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags )
		If Not Me.SummaryValue Is Nothing Then
			Me.SummaryValue.ResolveAppearance( appearance, requestedProps, Me.SummaryDisplayAreaContext )
		End If
	End Sub

	''' <summary>
	''' returns the resolved border style of the summary value
	''' </summary>
	Public Overrides ReadOnly Property BorderStyle() As Infragistics.Win.UIElementBorderStyle
		Get
			' m_summaryValue is read without a check. It is always set once the constructor
			' has run Initialize.
			Return Me.m_summaryValue.BorderStyleResolved
		End Get
	End Property


	''' <summary>
	''' 	Causes the element to reposition its children or perform other actions needed to maintain the 'correct' state.
	''' </summary>
	Protected Overrides Sub PositionChildElements()
		' Are we looking at a multiline summary or not?
		Dim multiLine As Boolean = Me.m_summaryValue.SummarySettings.Lines > 1
		' Text never wraps. It is multi-line only when the summary has more than one line.
		Dim wrapText As Boolean = False

		' The existing text element is taken out before Clear so it survives the Clear and is
		' reused.
		Dim textElem As TextUIElement = CType( UIElement.ExtractExistingElement( Me.ChildElements, GetType( TextUIElement ), True ), TextUIElement )

		Me.ChildElements.Clear()

		If textElem Is Nothing Then
			textElem = New TextUIElement(Me, Me.m_summaryValue.SummaryText)
		Else
			textElem.Text = Me.m_summaryValue.SummaryText
		End If

		textElem.MultiLine = multiLine
		textElem.WrapText = wrapText

		textElem.Rect = Me.RectInsideBorders
		Me.ChildElements.Add(textElem)
	End Sub

	''' <summary>
	''' overridden ClipSelf implementation. Returns true if the clipSelfRect passed into the
	''' InternalSetClipSelfRegion was not Empty
	''' </summary>
	Protected Overrides ReadOnly Property ClipSelf() As Boolean
		Get
			' Empty means no clip. ClipSelf, Region, Contains and Offset all depend on this.
			Return Not Me.clipSelfRect.IsEmpty
		End Get
	End Property


	''' <summary>
	''' Returns the clipping region for the element
	''' </summary>
	Public Overrides ReadOnly Property Region() As System.Drawing.Region
		Get
			' If we have a clippoing rect then that is the region.
			'
			If Not Me.clipSelfRect.IsEmpty Then
				' The region is the clip rect alone; it is not intersected with Rect.
				Return New System.Drawing.Region( Me.clipSelfRect )
			End If

			Return MyBase.Region
		End Get
	End Property

	''' <summary>
	''' Returns true if the specified point is within the bounds of the element.
	''' </summary>
	''' <returns>True if the point is inside the element.</returns>
	Public Overrides Function Contains( point As Point, ignoreClipping As Boolean ) As Boolean
		' If a clip rect has been set, only points inside it are within the element.
		'
		If Not Me.clipSelfRect.IsEmpty AndAlso Not Me.clipSelfRect.Contains( point ) Then
			' Points outside the clip rect miss the element even when ignoreClipping is true,
			' so hit testing follows the visible part.
			Return False
		End If

		Return MyBase.Contains( point, ignoreClipping )
	End Function


	''' <summary>
	''' Provides the element with the ability to supply one or more contexts for which it has knowledge.
	''' </summary>
	''' <param name="type">The registered type for which an instance is being queried.</param>
	''' <param name="checkParentElementContexts">Specifies whether the parent is queried in cases where the context represents a mapping of a UI Element derived class to a registered type.</param>
	''' <returns>An instance of an object for which knowledge is being requested or null if no knowledge about the requested type is available.</returns>
	''' <remarks>
	''' <p class="body">For B classed UI Elements, the host control is inherently known and identified by the registered UIROLE_CONTROL type. An A classed UI Element must explicitly provide a mapping to be associated with a registered type by overriding this method and returning an instance that represents that type. An example of this is the A classed header element's mapping for UIROLE_COLUMN via the column object it represents. This enables objects that B classed UI Elements are dependent upon as well as objects that A classed UI Elements supply to be accessed via the 'heirarchy' search implemented by the 'GetContext' call. This frees these elements from needing knowledge of the relationships that these objects have with the UI Element. The UI Elements asks for the context it needs and does not know or care how to get it. The methods implemented by the UI Elements for what they need and how it can be acquired are based upon a naming convention which allow the ControlUIElementBase to use them without having explicit knowledge of what position they hold in the ancestry.  
	''' </p>
	''' <p class="body">
	''' One of these methods will be called for each registered type in the context ancestry.
	''' This can return objects that need not be associated with the specific UI Element. By supplying an instance for the UIROLE_CELL role, the UI Element will not have to be an A classed UI Element for an object to be retrieved for this type, however providing a UI Element derived class mapping via this method does not have any meaning for B classed UI Elements and will be ignored. A classed UI Elements should also follow the rule that if there is a naming convention method for the data being retrieved there is no need to supply an instance representative of the data.</p>
	''' </remarks>
	Public Overrides Function GetContext( type As Type, checkParentElementContexts As Boolean ) As Object
		' The summary value needs to provide the SummarySettings to its descendents
		' so that the scrolltip can use the SummarySettings object. Currently
		' the ScrollTipInfo is passed into the datatextappearanceholder, and
		' in its initappearance method it asks for the SummarySettings if its
		' RoleRequiresScrollTip method returns true, and earlier in the ScrollTipInfo.VerifyScrollTipCreator
		' method has been called which checks the SummarySettings.ScrollTip* properties.
		'
		If GetType( SummarySettings ) Is type AndAlso Not Me.SummaryValue Is Nothing Then
			Return Me.SummaryValue.SummarySettings
		End If

		Return MyBase.GetContext( type, checkParentElementContexts )
	End Function

	''' <summary>
	''' Reset on mouse leave, so the tip appears at most once per visit of the mouse.
	''' </summary>
	Private hasAlreadyShownTheToolTipSinceMouseEnter As Boolean = False

	''' <summary>Ends the mouse hovering</summary>
	Protected Overrides Sub OnMouseLeave()

		Me.hasAlreadyShownTheToolTipSinceMouseEnter = False
		MyBase.OnMouseLeave()
	End Sub

	''' <summary>
	''' Indicates whether the OnMouseHover should be called for this element.
	''' </summary>
	Protected Overrides ReadOnly Property WantsMouseHoverNotification() As Boolean
		Get
			Return True
		End Get
	End Property

	''' <summary>
	''' Called when the user has spent enough time over the element
	''' </summary>
	Protected Overrides Sub OnMouseHover()
		' Each early return below also skips MyBase.OnMouseHover. Only a hover that shows a
		' tip calls it.
		If Me.hasAlreadyShownTheToolTipSinceMouseEnter Then
			Return
		End If

		Dim grid As UltraGrid = TryCast(Me.m_summaryValue.Layout.Grid, UltraGrid)
		If grid Is Nothing Then
			Return
		End If

		' If the grid has captured the focus (such as the user scrolling with 
		' the scrollbar) we don't want to show the tooltips.
		'
		If grid.Capture Then
			Return
		End If

		' Tips are shown only when the band's cell tip style resolves to Show.
		If TipStyle.Show <> Me.m_summaryValue.Band.TipStyleCellResolved Then
			Return
		End If

		Dim text As String = Me.m_summaryValue.ToolTipTextResolved
		' With Nothing or empty text, no tip is shown and the flag stays False, so the next
		' hover checks again.
		If text Is Nothing OrElse 0 = text.Length Then
			Return
		End If

		Dim tToolTip As ToolTip = grid.TooltipTool
		If tToolTip Is Nothing Then
			Return
		End If

		' Hiding first lets a tip still visible for another element be replaced by this one.
		tToolTip.Hide()

		tToolTip.ToolTipText = text
		' Rect is turned into screen coordinates through the grid so the tip is placed over
		' this element.
		tToolTip.Show(grid.RectangleToScreen(Me.Rect), 0, True, True, True, Rectangle.Empty, False, False)

		' Once we've shown the tooltip, don't show it until the mouse leaves
		' and comes back.
		'
           Me.hasAlreadyShownTheToolTipSinceMouseEnter = True
		MyBase.OnMouseHover()

	End Sub

	Public Overrides Sub Offset(deltaX As Integer, deltaY As Integer, recursive As Boolean)
		' The clip rect moves with the element. Empty is left unchanged, because offsetting it
		' would make it non-empty and clip an unclipped element.
		If Not Me.clipSelfRect.IsEmpty Then
			Me.clipSelfRect.Offset(deltaX, deltaY)
		End If

		MyBase.Offset(deltaX, deltaY, recursive)
	End Sub

End Class

#End Region ' SummaryValueUIElement UI Element Class
