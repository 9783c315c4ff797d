Imports System.Runtime.InteropServices

''' <summary>
''' UIElement that represents a fixed row indicator button.
''' </summary>
''' <seealso cref="UltraGridRow.FixedResolved"></seealso>
''' <seealso cref="Infragistics.Win.UltraWinGrid.UltraGridLayout.FixedRowOnImage"></seealso>
''' <seealso cref="Infragistics.Win.UltraWinGrid.UltraGridLayout.FixedRowOffImage"></seealso>
Public Class FixedRowIndicatorUIElement
	Inherits FixedIndicatorUIElementBase

#Region "Private Constants"

	Friend Const FIXED_ROW_INDICATOR_WIDTH As Integer = 11
	Friend Const FIXED_ROW_INDICATOR_PADDING As Integer = 1

#End Region ' Private Constants

#Region "FixedRowIndicatorUIElement Impelementation"

	Public Sub New(ByVal parent As UIElement)
		MyBase.New(parent)
	End Sub

	''' <summary>
	''' Initializes the appearance of the indicator, taking the fore colors from the row selector element.
	''' </summary>
	''' <param name="appData">Reference to an AppearanceData object to be updated.</param>
	''' <param name="flags">AppearancePropFlags that specify which appearance data should be resolved.</param>
	Protected Overrides Sub InitAppearance(ByRef appData As AppearanceData, ByRef flags As AppearancePropFlags)

		' Fore colors come from the row selector and are masked the same way as in the header
		' indicator.
		Dim rowSelectorElement As RowSelectorUIElementBase = CType(Me.GetAncestor(GetType(RowSelectorUIElementBase)), RowSelectorUIElementBase)

		If rowSelectorElement IsNot Nothing Then
			Dim rowSelectorFlags As AppearancePropFlags = AppearancePropFlags.ForeColor Or AppearancePropFlags.ForeColorDisabled
			Dim requestedFlags As AppearancePropFlags = rowSelectorFlags And flags
			Dim originalFlags As AppearancePropFlags = requestedFlags

			rowSelectorElement.InternalInitAppearance(appData, requestedFlags)

			' Clear the flags that the row selector element resolved.
			flags = flags Xor (originalFlags Xor requestedFlags)
		End If

		MyBase.InitAppearance(appData, flags)
	End Sub

	Public ReadOnly Property Row() As UltraGridRow
		Get
			' The row is read from the parent element's context, not this element's.
			Return CType(Me.parentElement.GetContext(GetType(UltraGridRow), True), UltraGridRow)
		End Get
	End Property

#End Region ' FixedRowIndicatorUIElement Impelementation

#Region "FixedIndicatorUIElementBase Overrides"

	Friend Overrides Function GetButtonImage(<Out()> ByRef setTransparencyKey As Boolean, <Out()> ByRef layout As UltraGridLayout) As Image

		Dim ownerRow As UltraGridRow = Me.Row
		layout = If(Not ownerRow Is Nothing, ownerRow.Layout, Nothing)

		Dim retImage As Image = Nothing
		setTransparencyKey = False

		If Not layout Is Nothing Then

			' The image follows the row's FixedResolved value.
			If Not ownerRow.FixedResolved Then
				retImage = layout.FixedRowOffImage
				setTransparencyKey = Not layout.ShouldSerializeFixedRowOffImage()
			Else
				retImage = layout.FixedRowOnImage
				setTransparencyKey = Not layout.ShouldSerializeFixedRowOnImage()
			End If

		End If

		Return retImage
	End Function

	''' <summary>
	''' Toggles the row between fixed and not fixed.
	''' </summary>
	''' <returns>true if no further processing should be performed, false otherwise.</returns>
	Protected Overrides Function [ButtonClick]() As Boolean

		' Check the enabled flag before proceeding.
		'
		If Not Me.Enabled Then
			' A disabled indicator returns False, so the click is not consumed.
			Return False
		End If

		Dim ownerRow As UltraGridRow = Me.Row

		If Not ownerRow Is Nothing AndAlso Not ownerRow.Layout Is Nothing Then

			' Commit the active cell's editor value by calling ExitEditMode
			'
			Dim cell As UltraGridCell = ownerRow.Layout.ActiveCell

			If Not cell Is Nothing Then

				If cell.IsInEditMode Then

					' A True result from ExitEditMode stops the click before the row is
					' toggled.
					If cell.ExitEditMode() Then
						Return True
					End If

				End If
			End If

			' OnFixedRowIndicatorClicked takes care of fixing the row without
			' going over the specified fixed limit.
			'
			ownerRow.OnFixedRowIndicatorClicked()

		End If

		' The click is consumed even without a row or layout.
		Return True
	End Function

#End Region ' FixedIndicatorUIElementBase Overrides

End Class
