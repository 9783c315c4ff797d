#Region "Using directives"
#End Region

''' <summary>
''' The top level UI element for the UltraCombo control.
''' </summary>
''' <remarks>
''' <p class="body"></p>
''' </remarks>
Public Class UltraComboUIElement
	Inherits ControlUIElementBase

	''' <summary>
	''' The constructor for the UltraComboUIElement class. 
	''' </summary>
	''' <param name="combo"></param>
	Friend Sub New(ByVal combo As UltraCombo)
		MyBase.New((CType(combo, System.Windows.Forms.Control)), CType(combo, IUltraControl))

		Me.PrimaryContext = combo

	End Sub

	''' <summary>
	''' A reference to the grid control.
	''' </summary>
	Public ReadOnly Property Combo() As UltraCombo
		Get
			' The cast always succeeds, because the only constructor takes an UltraCombo and
			' passes it as the control.
			Return CType(MyBase.Control, UltraCombo)
		End Get
	End Property

	''' <summary>
	''' Initializes the AppearanceData object.
	''' </summary>
	''' <param name="appearance">The AppearanceData struct to be initialized.</param>
	''' <param name="requestedProps">See <see cref="Infragistics.Win.AppearancePropFlags"/>, set on input to specify the requested information.</param>
	''' <remarks>
	''' <p class="body">The flags specified in the requestedProps parameter indicate which appearance properties should be resolved on input. On return, requestedProps contains a bitmask of the unresolved properties.</p>
	''' </remarks>
	''' <seealso cref="Infragistics.Win.AppearanceData"/>
	''' <seealso cref="Infragistics.Win.AppearancePropFlags"/>
	''' <seealso cref="Infragistics.Win.UIElement.HotTrackAppearance"/>
	''' <seealso cref="Infragistics.Win.UIElement.CalcActualHotTrackAppearance"/>
	Protected Overrides Sub InitAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
		' Resolution is left to the combo, and requestedProps comes back holding only the
		' flags it could not resolve.
		Me.Combo.ResolveAppearance(appearance, requestedProps)
	End Sub

	''' <summary>
	''' Overridden. Returns the border style of this element.
	''' </summary>
	Public Overrides ReadOnly Property BorderStyle() As UIElementBorderStyle
		Get
			' No border is drawn by this element, even though BorderSides reports all sides.
			Return UIElementBorderStyle.None
		End Get
	End Property

	Protected Overrides Sub OnMouseEnter()

		' MD 8/8/02
		' Reset the hottracking of the child elements. In the new appearance, the
		' dropdown button appearance may be colored differently.
		Me.DirtyChildElements()

		MyBase.OnMouseEnter()
	End Sub

	Protected Overrides Sub OnMouseLeave()

		' MD 8/8/02
		' Reset the hottracking of the child elements. In the new appearance, the
		' dropdown button appearance may be colored differently.
		Me.DirtyChildElements()

		MyBase.OnMouseLeave()
	End Sub

	Public Overrides ReadOnly Property BorderSides() As System.Windows.Forms.Border3DSide
		Get

			Return Border3DSide.All

		End Get
	End Property

	Protected Overrides ReadOnly Property ClipChildren() As Boolean
		Get
			Return True
		End Get
	End Property

	Protected Overrides Sub PositionChildElements()

		' Get existing editor element so we can reuse it
		'
		Dim existingElement As EmbeddableUIElementBase = CType(UIElement.ExtractExistingElement(MyBase.ChildElements, CType(Me.Combo.InternalEditor, EmbeddableEditorBase).GetEmbeddableElementType(), True), EmbeddableUIElementBase)

		' Clearing has to come after the extraction above, or the existing editor element
		' could not be handed back for reuse.
		MyBase.ChildElements.Clear()

		' Call the editor's GetTextEditorElement to get the editor element
		' 
		' SSP 3/8/05 - NAS 5.2 Cell Level Read/Write
		'
		Dim embeddableElement As EmbeddableUIElementBase = DirectCast( _
			Combo.InternalEditor, EmbeddableEditorBase).GetEmbeddableElement( _
			Me, Combo.EditorOwner, Combo, True, False, True, existingElement)

		' If the editor returns no element, the combo is left with no child elements at all.
		If Not embeddableElement Is Nothing Then
			' The editor element fills the whole area inside this element's borders.
			embeddableElement.Rect = Me.RectInsideBorders
			MyBase.ChildElements.Add(embeddableElement)
		End If

	End Sub

	Protected Overrides Function OnPreMouseDown(ByRef msgInfo As MouseMessageInfo) As Boolean

		' Returning False leaves the mouse down unhandled at this stage.
		Return False

	End Function

	''' <summary>
	''' The mouse cursor that should be used when the mouse is over this UI element.
	''' </summary>
	Public Overrides ReadOnly Property Cursor() As System.Windows.Forms.Cursor
		Get

			Dim appData As AppearanceData = New AppearanceData()
			' Only the cursor flag is requested, so no other appearance value is resolved
			' here.
			Me.Combo.ResolveAppearance(appData, AppearancePropFlags.Cursor)

			If Not appData.Cursor Is Nothing Then
				Return appData.Cursor
			End If

			' This is used when the combo's appearance resolves no cursor.
			Return MyBase.Cursor

		End Get
	End Property

	''' <summary>
	''' Retrieves the KeyActionMapping collection that contains key to action mappings.
	''' </summary>
       Protected Overrides ReadOnly Property KeyActionMappings() As KeyActionMappingsBase
           Get
               ' Key mappings, state and actions all come from the combo, so keyboard behavior is
               ' defined there and not in this element.
               Return Me.Combo.KeyActionMappings
           End Get
       End Property

	''' <summary>
	''' Used to get the current state of the control. This state is passed to the PerformKeyAction method.
	''' </summary>
       Protected Overrides ReadOnly Property CurrentState() As Long
           Get
               Return Me.Combo.CurrentState
           End Get
       End Property

	''' <summary>
	''' Overridable keyboard handling method.
	''' </summary>
	''' <param name="actionCode">Typically an action enum constant that identifies the keyboard action to be performed.</param>
	''' <param name="shiftKeyDown">Indicates whether the Shift key was down when the key was pressed.</param>
	''' <param name="ctlKeyDown">Indicates whether the Ctrl key was down when the key was pressed.</param>
       ''' <returns>Return true if the action was handled by the object.</returns>
       Protected Overrides Function PerformKeyAction(ByVal actionCode As System.Enum, ByVal shiftKeyDown As Boolean, ByVal ctlKeyDown As Boolean) As Boolean
           Return Me.Combo.PerformKeyAction(actionCode, shiftKeyDown, ctlKeyDown)
       End Function


   End Class
