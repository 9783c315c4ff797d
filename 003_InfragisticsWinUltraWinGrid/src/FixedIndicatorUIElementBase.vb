#Region "Imports"

Imports System.Drawing.Imaging
Imports System.Runtime.InteropServices

#End Region

   ''' <summary>
   ''' UIElement that represents the base class for a fixed indicator element.
   ''' </summary>
   ''' <remarks>
   ''' <p class="body">The base class has been introduced so that both the fixed row and fixed header indicators could derive from it and share its drawing logic. This base class is abstract and has an abstract method that must be implemented by a derived class.</p>
   ''' <seealso cref="ButtonUIElementBase"/>
   ''' <seealso cref="Infragistics.Win.UltraWinGrid.FixedRowIndicatorUIElement"/>
   ''' <seealso cref="Infragistics.Win.UltraWinGrid.FixedHeaderIndicatorUIElement"/>
   ''' </remarks>
Public MustInherit Class FixedIndicatorUIElementBase
	Inherits ButtonUIElementBase

	''' <summary>
	''' Initializes a new <see cref="FixedIndicatorUIElementBase"/>
	''' </summary>
	''' <param name="parent">Parent of the new element.</param>
	Public Sub New(ByVal parent As UIElement)
		MyBase.New(parent)
	End Sub


	' FIXED INDICATOR UIELEMENT BASE METHODS

	''' <summary>
	''' Gets the image used for the indicator.
	''' </summary>
	''' <param name="setTransparencyKey">If true then a transparency key should be set, if false then not.</param>
	''' <param name="layout">The layout to be used to resolve certain UIElement attributes.</param>
	''' <returns>An image if available. If no image can be retrieved then null.</returns>
	Friend MustOverride Function GetButtonImage(<Out()> ByRef setTransparencyKey As Boolean, _
		<Out()> ByRef layout As UltraGridLayout) As Image

	' ELEMENT OVERRIDES

	''' <summary>
	''' The button style of the element.
	''' </summary>
	Public Overrides ReadOnly Property ButtonStyle() As Infragistics.Win.UIElementButtonStyle
		Get
			Return CType(6, UIElementButtonStyle)
		End Get
	End Property

	'ButtonElement drawing
	''' <summary>
	''' Called from UIElement.DrawBackground, this gives themed elements
	''' the chance to draw a themed button instead of the current UIElement
	''' drawing.
	''' </summary>
	''' <param name="drawParams">Structure containing the element attributes, the Graphics object, etc.</param>
	Protected Overrides Function DrawTheme(ByRef drawParams As UIElementDrawParams) As Boolean
		' Always fail - we do all drawing in DrawForeground
		Return False
	End Function

	''' <summary>
	''' Overridden to prevent the backcolor from being drawn.
	''' </summary>
	''' <param name="drawParams">Structure containing the element attributes, the Graphics object, etc.</param>
	Protected Overrides Sub DrawBackColor(ByRef drawParams As UIElementDrawParams)
		' don's draw the background
	End Sub

	''' <summary>
	''' Overridden to prevent the image background from being drawn.
	''' </summary>
	''' <param name="drawParams">Structure containing the element attributes, the Graphics object, etc.</param>
	Protected Overrides Sub DrawImageBackground(ByRef drawParams As UIElementDrawParams)
		' don's draw the background
	End Sub

	''' <summary>
	''' Overridden to prevent the focus from being drawn.
	''' </summary>
	''' <param name="drawParams">Structure containing the element attributes, the Graphics object, etc.</param>
	Protected Overrides Sub DrawFocus(ByRef drawParams As UIElementDrawParams)
		' don't draw focus
	End Sub

	''' <summary>
	''' Overridden to draw the image.
	''' </summary>
	''' <param name="drawParams">Structure containing the element attributes, the Graphics object, etc.</param>
	''' <remarks>
	''' <p class="body">This method will ask its layout to provide an image to draw and it within the element's displayrect (inside the borders)</p>
	''' </remarks>
	Protected Overrides Sub DrawForeground(ByRef drawParams As UIElementDrawParams)
		Dim setTransparencyKey As Boolean
		Dim layout As UltraGridLayout

		' setTransparencyKey and layout are set by the derived class. If there is no image or
		' no layout, nothing is drawn.
		Dim buttonImage As Image = Me.GetButtonImage(setTransparencyKey, layout)

		If buttonImage Is Nothing OrElse layout Is Nothing Then
			Return
		End If

		Dim imageRect As Rectangle = Me.Rect
		Dim borderThickness As Integer = layout.GetBorderThickness(UIElementBorderStyle.RaisedSoft)
		' Inset by the RaisedSoft border thickness on every side. For example, a thickness of
		' 1 shrinks an 11x11 rect to 9x9.
		imageRect.Inflate(-borderThickness, -borderThickness)
		' Only images that are not customized (not serialized) are recolored to the fore
		' color. Custom images are drawn unchanged.
		If setTransparencyKey Then
			Dim attributes As ImageAttributes = New ImageAttributes
			Dim appData As Infragistics.Win.AppearanceData = drawParams.AppearanceData

			Dim currentForeColor As Color = appData.ForeColor
			' White is the transparency key below. Without this nudge to 254, pixels remapped
			' to a white fore color would turn transparent and vanish.
			If 255 = currentForeColor.R AndAlso 255 = currentForeColor.G AndAlso 255 = currentForeColor.B Then
				' Do this only if the forecolor is white.
				appData.ForeColor = Color.FromArgb(currentForeColor.A, 254, 255, 255)
			End If

			' Black pixels take the fore color, and 64,64,64 pixels take a 64-step shade of
			' it.
			Dim imageMap As ColorMap() = New ColorMap() {New ColorMap, New ColorMap}
			imageMap(0).OldColor = Color.FromArgb(0, 0, 0)
			imageMap(0).NewColor = appData.ForeColor

			imageMap(1).OldColor = Color.FromArgb(64, 64, 64)
			imageMap(1).NewColor = UltraGridLayout.GetColorShade(appData.ForeColor, 64)

			attributes.SetRemapTable(imageMap)
			' White pixels of the image are drawn transparent.
			attributes.SetColorKey(Color.FromArgb(255, 255, 255), Color.FromArgb(255, 255, 255))
			drawParams.DrawImage(buttonImage, imageRect, True, attributes, True)
			If (Nothing IsNot attributes) Then
				attributes.Dispose()
			End If

			attributes = Nothing
		Else
			drawParams.DrawImage(buttonImage, imageRect, True, Nothing, True)
		End If
	End Sub

End Class
