#Region "Imports"

Imports Infragistics.Win

#End Region

   ''' <summary>
   ''' UIElement object which represents a single separator line in the RowColRegion.
   ''' </summary>
   ''' <remarks>
   ''' <p class="note"><b>Important Note:</b> This element is created by an instance of the RowColRegionIntersectionUIElement.
   ''' This element is also readonly. If it is returned by the Elements.GetElementFromPoint method you 
   ''' can access it only for information purposes.</p>
   ''' <seealso cref="RowColRegionIntersectionUIElement"/>
   ''' <seealso cref="UltraGridUIElement"/>
   ''' </remarks>
Public Class FixedCellSeparatorUIElement

       Inherits Infragistics.Win.UIElement

       Public Sub New(ByVal parent As Infragistics.Win.UIElement)
           MyBase.New(parent)
       End Sub

       ''' <summary>
       ''' The band becomes the primary context that InitAppearance reads to resolve the separator
       ''' color.
       ''' </summary>
       Friend Sub Initialize(ByVal band As UltraGridBand)
           Me.PrimaryContext = band
       End Sub

       ''' <summary>
       ''' Initializes the appearance for the FixedCellSeparatorUIElement element.
       ''' </summary>
       ''' <param name="appearance">Reference to an AppearanceData object to be updated.</param>
       ''' <param name="requestedProps">AppearancePropFlags that specify which appearance data should be resolved.</param>
       ''' <remarks>
       ''' <p class="body">This method is overriden from UIElement. It checks requestedProps for the Backcolor flag and if it is set the method uses the FixedCellSeparatorColor of the associated band to resolve the backcolor. The flag is cleared before returning.</p>
       ''' <seealso cref="Infragistics.Win.AppearanceData"></seealso>
       ''' <seealso cref="Infragistics.Win.AppearancePropFlags"></seealso>
       ''' </remarks>
       Protected Overrides Sub InitAppearance(ByRef appearance As Infragistics.Win.AppearanceData, ByRef requestedProps As Infragistics.Win.AppearancePropFlags)

           ' Acts only when BackColor is requested. The flag is then cleared so later resolution
           ' does not overwrite the separator color.
           If AppearancePropFlags.BackColor = _
               (requestedProps And AppearancePropFlags.BackColor) Then

               Dim band As UltraGridBand = _
                   CType(Me.GetContext(GetType(UltraGridBand), True), UltraGridBand)

               requestedProps = requestedProps And Not AppearancePropFlags.BackColor

               ' Without a band context, the separator falls back to gray.
               appearance.BackColor = If(Not band Is Nothing, band.FixedCellSeparatorColorResolved, System.Drawing.Color.Gray)
           End If

       End Sub

       Public Overrides ReadOnly Property BorderStyle() As UIElementBorderStyle
           Get
               ' No border, so the separator shows only as its back color.
               Return Infragistics.Win.UIElementBorderStyle.None
           End Get
       End Property

   End Class
