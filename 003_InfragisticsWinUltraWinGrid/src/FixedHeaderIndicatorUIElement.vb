Imports System.Runtime.InteropServices

''' <summary>
''' UIElement that represents a fixed header indicator button.
''' </summary>
   ''' <seealso cref="HeaderBase.FixedResolved"></seealso>
   ''' <seealso cref="ColScrollRegion.FixedHeadersLimitResolved"></seealso>
   ''' <seealso cref="HeaderBase.ShowFixed"></seealso>
   ''' <seealso cref="Infragistics.Win.UltraWinGrid.UltraGridColumn.Fixed"></seealso>
   ''' <seealso cref="Infragistics.Win.UltraWinGrid.UltraGridLayout.FixedHeaderOnImage"></seealso>
   ''' <seealso cref="Infragistics.Win.UltraWinGrid.UltraGridLayout.FixedHeaderOffImage"></seealso>
Public Class FixedHeaderIndicatorUIElement
	Inherits FixedIndicatorUIElementBase

#Region "Private Constants"

	Friend Const FIXED_HEADER_INDICATOR_BUTTON_WIDTH As Integer = 11

#End Region ' Private Constants

#Region "Constructor"

	Public Sub New(ByVal parent As UIElement)
		MyBase.New(parent)
	End Sub

#End Region ' Constructor

#Region "Appearance"

	''' <summary>
	''' Initializes the appearance of the indicator, taking the fore colors from the header element.
	''' </summary>
	''' <param name="appData">Reference to an AppearanceData object to be updated.</param>
	''' <param name="flags">AppearancePropFlags that specify which appearance data should be resolved.</param>
	Protected Overrides Sub InitAppearance(ByRef appData As AppearanceData, ByRef flags As AppearancePropFlags)

		' The glyph takes its fore colors from the enclosing header, so it matches the header
		' text.
		Dim headerElement As HeaderUIElement = CType(Me.GetAncestor(GetType(HeaderUIElement)), HeaderUIElement)

		If headerElement IsNot Nothing Then
			Dim headerFlags As AppearancePropFlags = AppearancePropFlags.ForeColor Or AppearancePropFlags.ForeColorDisabled
			' Only ForeColor and ForeColorDisabled, and only the ones the caller actually
			' requested.
			Dim requestedFlags As AppearancePropFlags = headerFlags And flags
			Dim originalFlags As AppearancePropFlags = requestedFlags

			headerElement.InternalInitAppearance(appData, requestedFlags)

			' Clear the flags that the header element resolved.
			flags = flags Xor (originalFlags Xor requestedFlags)
		End If

		' originalFlags Xor requestedFlags isolates the bits the header resolved, and the
		' outer Xor drops them from flags. For example, if ForeColor and BackColor are
		' requested and the header resolves ForeColor, the base sees only BackColor.
		MyBase.InitAppearance(appData, flags)
	End Sub

#End Region ' Appearance

#Region "FixedHeaderIndicatorUIElement Properties"

	''' <summary>
	''' Returns the associated header object. This is a 'getter only' property. 
	''' </summary>
	''' <value>The header that owns the indicator.</value>
	Public ReadOnly Property Header() As HeaderBase
		Get
			Return CType(Me.GetContext(GetType(HeaderBase), True), HeaderBase)
		End Get
	End Property

#End Region ' FixedHeaderIndicatorUIElement Properties

	''' <summary>
	''' Toggles the header between fixed and not fixed.
	''' </summary>
	''' <returns>true if no further processing should be performed, false otherwise.</returns>
	Protected Overrides Function [ButtonClick]() As Boolean

		If Not Me.Enabled Then
			' A disabled indicator returns False, so the click is not consumed.
			Return False
		End If

		Dim ownerHeader As HeaderBase = Me.Header
		' The fixed state is kept per column scroll region, so the click needs the region it
		' happened in.
		Dim scrollRegion As ColScrollRegion = CType(Me.GetContext(GetType(ColScrollRegion)), ColScrollRegion)

		If Not ownerHeader Is Nothing AndAlso Not scrollRegion Is Nothing Then

			' Commit the active cell's editor value by calling ExitEditMode
			'
			If Not ownerHeader.Band.Layout.ActiveCell Is Nothing Then

				If ownerHeader.Band.Layout.ActiveCell.IsInEditMode Then

					' A True result from ExitEditMode stops the click before the header is
					' toggled.
					If ownerHeader.Band.Layout.ActiveCell.ExitEditMode() Then
						Return True
					End If

				End If
			End If

               ' Notify the header that it needs to toggle its fixed resolved state
               '
               ownerHeader.OnFixedHeaderIndicatorClicked(scrollRegion)
		End If

		' The click is consumed even when there is no header or region context.
		Return True
	End Function

#Region "FixedIndicatorUIElementBase Overrides"

	Friend Overrides Function GetButtonImage(<Out()> ByRef setTransparencyKey As Boolean, <Out()> ByRef layout As UltraGridLayout) As Image

		Dim ownerHeader As HeaderBase = Me.Header
		layout = If(Not ownerHeader Is Nothing, ownerHeader.Band.Layout, Nothing)
		' Fixed state is checked against the column scroll region of the enclosing
		' intersection element. Without one, no image is drawn.
		Dim parentRccrColElement As RowColRegionIntersectionUIElement = CType(Me.Parent.GetAncestor(GetType(Infragistics.Win.UltraWinGrid.RowColRegionIntersectionUIElement)), Infragistics.Win.UltraWinGrid.RowColRegionIntersectionUIElement)

		Dim retImage As Image = Nothing
		setTransparencyKey = False

		If Not layout Is Nothing AndAlso Not parentRccrColElement Is Nothing Then

			If Not ownerHeader.Band.IsHeaderFixed(parentRccrColElement.ColScrollRegion, ownerHeader) Then
				retImage = layout.FixedHeaderOffImage
				' Recoloring applies only when the layout image is not serialized, meaning not
				' customized.
				setTransparencyKey = Not layout.ShouldSerializeFixedHeaderOffImage()
			Else
				retImage = layout.FixedHeaderOnImage
				setTransparencyKey = Not layout.ShouldSerializeFixedHeaderOnImage()
			End If

		End If

		Return retImage
	End Function

#End Region ' FixedIndicatorUIElementBase Overrides

End Class
