Imports Infragistics.Shared
Imports Infragistics.Shared.Serialization
Imports System.Runtime.Serialization
Imports System.Security.Permissions
Imports System.Reflection
Imports System.Runtime.CompilerServices
Imports Infragistics.Win.CalcEngine
Imports Infragistics.Win.Layout
Imports System.ComponentModel
Imports System.Drawing.Design
Imports System.ComponentModel.Design
Imports System.ComponentModel.Design.Serialization
Imports System.Runtime.InteropServices
Imports System.Text.RegularExpressions
Imports System.Text

Partial Public Class UltraGridColumn

#Region "Private Vars"

	Private _propertyDescriptor As PropertyDescriptor
	Private _index As Integer
	Private _level As Integer
	Private _format As String
	Private _formatInfo As IFormatProvider
	Private _autoEdit As Boolean
	Private _group As UltraGridGroup

#End Region

#Region "Width"

	<LocalizedCategory("LC_Appearance"), LocalizedDescription("LD_AppearanceCache_P_Width")> _
	Public Property Width() As Integer
		Get
			' Outside row-layout mode a synchronized width wins over everything, including an
			' explicit Width.
			If Me.Band Is Nothing OrElse Not Me.Band.UseRowLayoutResolved Then
				If Me.synchronizedWidth > 0 Then
					Return Me.synchronizedWidth
				End If
			End If

			' A value below 1 means no width was set. The fallbacks are band ColWidth, then
			' the cell default in card view or in row layout with headers inline, otherwise
			' the wider of label + 4 and the cell default. Example: label 60, cell default 50
			' gives 64.
			If Me._width < 1 AndAlso Not Me._band Is Nothing Then
				If Me.Band.ColWidthResolved > 0 Then
					Return Me.Band.ColWidthResolved
				End If

				If Me.Band.CardView OrElse (Me.Band.UseRowLayoutResolved AndAlso Not Me.Band.AreColumnHeadersInSeparateLayoutArea) Then
					Return Me.CellWidthDefault
				End If

				Return Math.Max(Me.CardLabelSize.Width + 4, Me.CellWidthDefault)
			End If

			Return Me._width
		End Get
		Set(ByVal value As Integer)
			If value < 0 Then
				Throw New System.ArgumentOutOfRangeException(Infragistics.Shared.SR.GetString("LE_ArgumentOutOfRangeException_67"), value, Infragistics.Shared.SR.GetString("LE_ArgumentOutOfRangeException_310"))
			End If

			' Chaptered columns ignore width assignments. No exception is raised and no
			' notification is sent.
			If Me.IsChaptered Then
				Return
			End If

			' Once the column belongs to a band with a layout, all width changes go through
			' SetWidth. The direct field write below applies only to a detached column.
			If Not Me.Band Is Nothing AndAlso Not Me.Band.Layout Is Nothing Then
				Me.SetWidth(value, False, True, True, True, True)
				Return
			End If

			If Me._width <> value Then
				Me._width = value
				Me.NotifyPropChange(PropertyIds.Width, Nothing)
			End If
		End Set
	End Property

	Protected Function ShouldSerializeWidth() As Boolean
		' Zero is the unset marker, so a width that resolves from defaults is never
		' serialized.
		Return Me._width > 0
	End Function

	<EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)> _
	Public Sub ResetWidth()
		' Resets the field without a change notification.
		Me._width = 0
	End Sub

	<Browsable(False), LocalizedDescription("LD_AppearanceCache_P_Extent"), DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
	Public ReadOnly Property Extent() As Integer
		Get
			Return Me.Width
		End Get
	End Property

#End Region

#Region "Private Methods"

#Region "VerifyCardLabelSizeCache"

	Private Sub VerifyCardLabelSizeCache()
		Me._band.ValidateColumnCardFontCache()

		' The version comparison is captured before the stored version is overwritten on the
		' next line. A true result means the header height has not changed since the last
		' measurement, so a wrapped label can keep its cached size.
		Dim currentHeaderHeight As Boolean = Not Me.Layout Is Nothing AndAlso Me.verifiedColumnHeaderHeightVersionNumber = Me.Layout.ColumnHeaderHeightVersionNumber

		Me.verifiedColumnHeaderHeightVersionNumber = Me.Layout.ColumnHeaderHeightVersionNumber

		Dim wrapText As Boolean = Not Me.Band Is Nothing AndAlso Me.Band.WrapHeaderTextResolved

		' Without wrapping, the label size depends only on caption and font, so a non-empty
		' cache is reused until something clears it.
		If Not Me.cachedCardLabelSize.IsEmpty AndAlso Not wrapText Then
			Return
		End If


		If currentHeaderHeight AndAlso wrapText AndAlso Not Me.cachedCardLabelSize.IsEmpty Then
			Return
		End If

		If Me.Layout.Grid Is Nothing Then
			Return
		End If

		Dim cardAppData As New AppearanceData()

		Me.Header.ResolveAppearance(cardAppData, CType(65011720L, AppearancePropFlags))

		' Use caption only if available. Otherwise default to "Wg"
		' 
		Dim caption As String = Me.Header.Caption
		If caption Is Nothing OrElse caption.Length < 1 Then
			caption = "Wg"
		End If

		Dim oldCardLabelSize As Size = Me.cachedCardLabelSize

		' With wrapping, the caption is measured against the room left in the header. The
		' start is the synchronized width, then an explicit width, then MaxWidthActual.
		' Example: width 120, adornments 18, non-themed header: 120 - 18 - 2 = 100. Because
		' 100 > 40, a sort indicator takes another SORTIND_WIDTH + 2.
		If wrapText Then
			Dim cardLabelWidth As Integer = Me.synchronizedWidth

			If cardLabelWidth < 1 Then
				If Me.ShouldSerializeWidth Then
					cardLabelWidth = Me.Width
				Else
					cardLabelWidth = Me.MaxWidthActual
				End If
			End If


			If cardLabelWidth > 0 Then
				cardLabelWidth = cardLabelWidth - Me.WidthOfHeaderAdornments

				If Me.Band.HeaderStyleResolved = HeaderStyle.XPThemed Then
					cardLabelWidth = cardLabelWidth - 6
				Else
					cardLabelWidth = cardLabelWidth - 2
				End If

				If Me.Band.RowSelectorHeaderStyleResolved = RowSelectorHeaderStyle.ExtendFirstColumn Then
					cardLabelWidth = cardLabelWidth + Me.Header.RowSelectorExtent
				End If

				' Columns 40 wide or narrower keep their full width for text even when a sort
				' indicator is shown.
				If cardLabelWidth > 40 Then
					If Me.SortIndicator = SortIndicator.Ascending OrElse Me.SortIndicator = SortIndicator.Descending OrElse Me.SortIndicator = SortIndicator.Disabled Then
						cardLabelWidth = cardLabelWidth - SortIndicatorUIElement.SORTIND_WIDTH
						' add a little more padding
						cardLabelWidth = cardLabelWidth - 2
					End If
				End If

			End If

			' A non-positive width after the subtractions falls back to an unconstrained
			' measurement instead of a zero or negative wrap width.
			If cardLabelWidth > 0 Then
				cachedCardLabelSize = Me.Layout.CalculateFontSize(cardAppData, caption, cardLabelWidth)
			Else
				cachedCardLabelSize = Me.Layout.CalculateFontSize(cardAppData, caption)
			End If

			If Not currentHeaderHeight AndAlso Not Me.Layout Is Nothing Then
				Me.verifiedColumnHeaderHeightVersionNumber = Me.Layout.ColumnHeaderHeightVersionNumber
			End If
		Else
			cachedCardLabelSize = Me.Layout.CalculateFontSize(cardAppData, caption)
		End If

		If Me.Band.HeaderStyleResolved = HeaderStyle.XPThemed Then
			cachedCardLabelSize.Width += 7
		End If

		' add space for the sort indicator if needed
		cachedCardLabelSize.Width += SortIndicatorUIElement.SORTIND_WIDTH


		' If all we did is changed the width, then don't 
		' dirty anything, the width only affects the bands
		' wrapheaderheightdefault property which will be
		' automatically set during the wrap header UI element 
		' position children process if the header text wrapping
		' is enabled
		'
		If oldCardLabelSize.Height <> Me.cachedCardLabelSize.Height AndAlso Not Me.Layout Is Nothing Then
			Me.Layout.DirtyGridElement(True)
		End If

		Return

	End Sub

#End Region
#End Region

#Region "Properties"

	Private ReadOnly Property WidthOfHeaderAdornments() As Integer
		Get
			Dim adornmentsWidth As Integer = 0

			If Not Me.Header Is Nothing Then
				If Me.Header.AllowSwapping Then
					adornmentsWidth += SwapButtonUIElement.SWAP_DROPDOWN_BUTTON_WIDTH
				End If

				If Me.Header.HasFilterIcons Then
					adornmentsWidth += FilterDropDownButtonUIElement.FILTER_DROPDOWN_BUTTON_WIDTH
				End If

				If Me.Header.AllowRowSummaries Then
					adornmentsWidth += RowSummariesButtonUIElement.ROW_SUMMARIES_BUTTON_WIDTH
				End If

				' The fixed-header indicator adds 11 only when the band uses fixed headers and
				' the indicator is not None. With no header the total is 0.
				If Me.Band.UseFixedHeaders AndAlso FixedHeaderIndicator.None <> Me.Header.FixedHeaderIndicatorResolved Then
					adornmentsWidth += 11
				End If
			End If

			Return adornmentsWidth
		End Get
	End Property

	Friend ReadOnly Property CardLabelSize() As System.Drawing.Size
		Get
			' The cached size includes the XP-theme and sort-indicator padding but not the
			' header adornments. Those are added here on every read, so toggling a filter or
			' swap button needs no cache reset.
			Me.VerifyCardLabelSizeCache()

			Dim labelSize As System.Drawing.Size = Me.cachedCardLabelSize
			labelSize.Width += Me.WidthOfHeaderAdornments
			Return labelSize
		End Get
	End Property

	Friend ReadOnly Property CardCellHeight() As Integer
		Get
			Me.VerifyCardLabelSizeCache()

			' Height = cached card label height + top and bottom cell, border, margin, 
			' and padding heights to produce the height of          
			' a card cell that holds this value

			Dim borderStyleCard As UIElementBorderStyle = Me.Band.BorderStyleCellResolved

			Dim padding As Integer = Me._band.CellPaddingResolved

			Dim margin As Integer = Me._band.CellSpacingResolved


			' Take into account the border style.
			'
			Dim borderThickness As Integer = Me.Band.Layout.GetBorderThickness(borderStyleCard)

			' If the grid is in RowLayoutMode, then the Cell CardView does not 
			' have a fixed height. So we should resolve the appearance and determine
			' the height of the font. 
			If Not Me.Layout Is Nothing AndAlso Me.Band.UseRowLayoutResolved Then
				Dim cellAppData As New AppearanceData()
				Dim cellApp As ResolveAppearanceContext = New ResolveAppearanceContext(GetType(UltraGridCell), CType(65011720L, AppearancePropFlags))
				'Make sure that we resolve it using the Cell font
				cellApp.IsCellOnly = True
				Me.ResolveAppearance(cellAppData, cellApp)

				Dim fontHeight As Integer = Me.Layout.CalculateFontHeight(cellAppData)
				' We will return the fontHeight sum that of the various padding, margin and border settings
				Return fontHeight + 2 * (borderThickness + padding + margin)
			End If

			' Outside row layout the height never drops below the band's
			' CardLabelHeightDefault.
			Return Math.Max(Me._band.CardLabelHeightDefault,
							(Me.cachedCardLabelSize.Height + 2 * (borderThickness + padding + margin)))
		End Get
	End Property

	<Browsable(False)> _
	Public ReadOnly Property IsChaptered() As Boolean
		Get
			Return Me.cachedIsChaptered
		End Get
	End Property

	Friend Sub InternalSetCachedIsChaptered(ByVal val As Boolean)
		Me.cachedIsChaptered = val
	End Sub

	Friend Sub InitPropertyDescriptor(ByVal propertyDescriptor As PropertyDescriptor, ByVal oldBands() As UltraGridBand)

		Me._propertyDescriptor = propertyDescriptor

		' These checks can only set _hidden, never clear it. A column hidden before rebinding
		' stays hidden.
		If Not Me._propertyDescriptor Is Nothing AndAlso _
			Not Me._propertyDescriptor.Attributes Is Nothing AndAlso _
			Me._propertyDescriptor.Attributes.Contains(System.ComponentModel.BrowsableAttribute.No) Then
			Me._hidden = True
		End If

		If Not Me._hidden AndAlso Not Me._propertyDescriptor Is Nothing AndAlso Not Me._propertyDescriptor.IsBrowsable Then
			Me._hidden = True
		End If

		' Arrays implement IList but are treated as plain values. Any other IList property
		' becomes a chaptered column with a child band.
		Me.cachedIsChaptered = Not Me._propertyDescriptor Is Nothing AndAlso GetType(System.Collections.IList).IsAssignableFrom(Me._propertyDescriptor.PropertyType) AndAlso _
			Not GetType(System.Array).IsAssignableFrom(Me._propertyDescriptor.PropertyType)

		Me._shouldCheckForImageCellValue = True

		' Image checking stays on for ValuePropertyDescriptor, Object-typed and Image-typed
		' properties. For any other declared type it is switched off.
		If Not Me._propertyDescriptor Is Nothing AndAlso Not TypeOf Me._propertyDescriptor Is ValuePropertyDescriptor Then

			Dim type As Type = Me._propertyDescriptor.PropertyType
			If GetType(Object) IsNot type AndAlso _
				GetType(System.Drawing.Image) IsNot type AndAlso _
				Not type.IsSubclassOf(GetType(System.Drawing.Image)) Then

				Me._shouldCheckForImageCellValue = False
			End If
		End If

		Me.bound = True

		If Me.IsChaptered Then
			' Use ChapteredColumnType as the data type for chaptered columns.
			' 
			Me._dataType = GetType(ChapteredColumnType)


			Dim childBand As UltraGridBand = If(Not Me._band Is Nothing AndAlso Not Me.Layout Is Nothing, _
				Me.Layout.Bands.GetChildBand(Me), Nothing)

			' If there is a chaptered column that comes from a collection like the
			' DataTables collection, that's not hierarchical, we still need to automatically
			' drilldown if there is room in the MaxBandDepth. Following retrieves the list
			' manager for this column and recursively initializes the child bands.
			'
			Dim maxBandDepth As Integer = If(Not Me.Band.Layout Is Nothing, Me.Band.Layout.MaxBandDepthEnforced, UltraGridBand.MAX_BAND_DEPTH)
			' A child band is created only below the depth limit. Example: with a max depth of
			' 3, columns at levels 0 and 1 get children and level 2 does not.
			If Me.Band.HierarchicalLevel < maxBandDepth - 1 Then
				' initialize the childband and its listmanager only
				' if needed 
				Try
					Dim lm As BindingManagerBase
					Dim dataMember As String

					' The child data member is the band's member path plus this property.
					' Example: "Orders" and "Items" give "Orders.Items". For the root band it
					' is just the property name.
					If Band.DataMember Is Nothing OrElse Me.Band.DataMember.Length < 1 Then
						dataMember = Me._propertyDescriptor.Name
					Else
						dataMember = Band.DataMember & "." & Me._propertyDescriptor.Name
					End If

					lm = Me.Band.Layout.Grid.BindingContext(Band.Layout.Grid.DataSource, dataMember)

					' initialize the child band, this is necessary
					' because we need to fool the bound property
					' to get the correct listmanager
					' 
					Dim tempBand As UltraGridBand = childBand
					' An existing child band is reused. A new one is hidden when the layout's
					' NewBandLoadStyle is Hide.
					If tempBand Is Nothing Then
						tempBand = Me.Band.Layout.Bands.InternalAdd(Me.Band, Me, oldBands)
						If Not Me.Layout Is Nothing AndAlso NewBandLoadStyle.Hide = Me.Layout.NewBandLoadStyleInEffect Then
							tempBand.Hidden = True
						End If
					End If

					tempBand.InitListManager(lm, dataMember, oldBands)

				Catch ex As Exception
					' Ignore and just return if we could not get the list
					' manager.
				End Try

			End If

		Else
			Me._dataType = Me._propertyDescriptor.PropertyType

			Me.DirtyDefaultEditor()

			' The cached DataColumn belongs to the previous descriptor and must be looked up
			' again.
			Me.cachedDataColumn_lastPropDesc = Nothing
			Me.cachedDataColumn = Nothing

		End If

	End Sub

	<Browsable(False), DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden), EditorBrowsable(EditorBrowsableState.Advanced)> _
	Public ReadOnly Property PropertyDescriptor() As PropertyDescriptor
		Get
			Return Me._propertyDescriptor
		End Get
	End Property

#Region "Level"

	<LocalizedDescription("LD_AppearanceCache_P_Level"), LocalizedCategory("LC_Appearance"), DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
	Public Property Level() As Integer
		Get
			Return Me._level
		End Get
		Set(ByVal value As Integer)
			' Valid levels run from 0 to LevelCount - 1. With a single level only 0 is
			' accepted and nothing changes.
			If value < 0 OrElse value >= Me.Band.LevelCount Then
				Throw New System.ArgumentOutOfRangeException(Infragistics.Shared.SR.GetString("LE_ArgumentOutOfRangeException_69"), value, Infragistics.Shared.SR.GetString("LE_ArgumentOutOfRangeException_311"))
			End If

			If Me._level <> value AndAlso Me.Band.LevelCount > 1 Then
				Me.InternalSetLevel(value, True)
			End If
		End Set
	End Property

#End Region

	<Browsable(False), DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
	Public ReadOnly Property IsFirstVisibleColumnOnLevel() As Boolean
		Get
			Return Me Is Me._band.OrderedColumnHeaders.FirstVisibleHeader.Column
		End Get
	End Property

#Region "Index"

	<LocalizedDescription("LD_AppearanceCache_P_Index"), LocalizedCategory("LC_Default"), MergableProperty(False), DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
	Public ReadOnly Property Index() As Integer
		Get
			' If the cached index is valid then just return it, otherwise re-search for
			' it in the collection
			Try
				' The cached index is trusted only if that slot still holds this column. A
				' stale or out-of-range index falls through to a full search.
				If (Me._index >= 0) AndAlso (Me Is Me._band.columns.listInternal(Me._index)) Then
					Return Me._index
				End If
			Catch
			End Try

			' IndexOf gives -1 for a column not in the collection. That value fails the >= 0
			' check, so the search repeats on each call.
			Me._index = Me._band.Columns.IndexOf(Me)
			Return Me._index

		End Get
	End Property

#End Region

#Region "Format"

	<LocalizedDescription("LD_AppearanceCache_P_Format"), LocalizedCategory("LC_Appearance"), Localizable(True)> _
	Public Property Format() As String
		Get
			Return Me._format
		End Get

		Set(ByVal Value As String)
			If Not String.Equals(Me._format, Value) Then
				Me._format = Value
				Me.NotifyPropChange(PropertyIds.ColumnFormat)
			End If
		End Set
	End Property

	Protected Friend Function ShouldSerializeFormat() As Boolean
		' Nothing means no format. An empty string is still serialized.
		Return Not Me._format Is Nothing
	End Function

	<EditorBrowsable(EditorBrowsableState.Advanced)> _
	Public Sub ResetFormat()
		Me._format = Nothing
	End Sub

#End Region

#Region "FormatInfo"

	<DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden), Browsable(False)> _
	Public Property FormatInfo() As IFormatProvider
		Get
			Return Me._formatInfo
		End Get

		Set(ByVal Value As IFormatProvider)
			' Providers are compared by reference. A change clears the parsed mask so it is
			' rebuilt with the new provider.
			If Not Me._formatInfo Is Value Then
				Me._formatInfo = Value

				Me.ClearCachedParsedMask()

				Me.NotifyPropChange(PropertyIds.ColumnFormat)
			End If
		End Set
	End Property

#End Region


#Region "IsReadOnly"

	<Browsable(False)> _
	Public ReadOnly Property IsReadOnly() As Boolean
		Get

			' Check if the list is read only as well
			If Me.Band.IsBoundListReadOnly AndAlso Me.IsBound Then
				Return True
			End If

			If Not Me.IsBound Then
				Return False
			End If

			Return Me.PropertyDescriptor.IsReadOnly

		End Get
	End Property

#End Region

#Region "Group"

	<DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden), Browsable(False), LocalizedDescription("LD_AppearanceCache_P_Group")> _
	Public Property Group() As UltraGridGroup
		Get
			Return Me._group
		End Get

		Set(ByVal Value As UltraGridGroup)

			' Passing -1 as the index keeps the column's current level.
			If Value Is Me.Group Then
				Return
			End If

			' Do this in the SetGroup method which takes in level and index param.
			' 
			Me.SetGroup(Value, -1, Me._level)
		End Set
	End Property

#End Region

#Region "IsBound"

	<DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden), Browsable(False)> _
	Public ReadOnly Property IsBound() As Boolean
		Get
			Return Me.bound
		End Get
	End Property

#End Region

	<DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden), LocalizedDescription("LD_AppearanceCache_P_Key"), LocalizedCategory("LC_Default"), MergableProperty(False)> _
	Public Overrides Property Key() As String
		Get
			' A bound column's key is always its property name, whatever was stored through
			' the base Key.
			If Me.IsBound AndAlso Not Me._propertyDescriptor Is Nothing Then
				Return Me._propertyDescriptor.Name
			Else
				Return MyBase.Key
			End If
		End Get

		Set(ByVal value As String)

			' Don't allow changing the key for bound columns.
			' 
			If Me.IsBound AndAlso Not Me._band Is Nothing AndAlso Not Me._band.Layout Is Nothing Then
				' Renaming is refused only for bound columns in display, print or export
				' layouts.
				If Me._band.Layout.IsDisplayLayout OrElse Me._band.Layout.IsPrintLayout OrElse Me._band.Layout.IsExportLayout Then
					Throw New System.NotSupportedException(Infragistics.Shared.SR.GetString("LE_NotSupportedException_71"))
				End If
			End If

			' Should only dirty the formula if we're actually changing the key.
			'
			If Me.Key.Equals(value) Then
				Return
			End If

			' Remove the old key from the calc network since the formula
			' holder does some caching.
			Me.FormulaHolder.RemoveReferenceFromCalcNetwork()

			MyBase.Key = value

			' Add the new key into the calc network since the formula
			' holder does some caching.
			Me.FormulaHolder.AddReferenceToCalcNetwork()

			Me.NotifyPropChange(PropertyIds.Key, Nothing)
		End Set
	End Property

	Friend Sub InternalResetInternedKey()
		MyBase.ResetInternedKey()
	End Sub

	Public Overrides Function ShouldSerializeKey() As Boolean
		' Bound keys come from the data source and are never serialized.
		Return If(Me.bound, False, Me.Key.Length > 0)
	End Function

	<EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)> _
	Public Overrides Sub ResetKey()
		' Resetting is a no-op for bound columns.
		If Not Me.IsBound Then
			MyBase.Key = String.Empty
		End If
	End Sub

	<LocalizedDescription("LD_AppearanceCache_P_CellActivation"), LocalizedCategory("LC_Behavior")> _
	Public Property CellActivation() As Activation
		Get
			Return Me.activation
		End Get
		Set(ByVal Value As Activation)

			' Rejects integers cast to Activation that are not defined members.
			If Not System.Enum.IsDefined(GetType(Activation), Value) Then
				Throw New ArgumentException(Infragistics.Shared.SR.GetString("LE_ArgumentException_32"))
			End If

			' Don't dirty the layout element if we're not actually changing the value.
			'
			If Me.activation <> Value Then
				Me.activation = Value
				Me.NotifyPropChange(PropertyIds.Activation, Nothing)
			End If

		End Set
	End Property

	Protected Function ShouldSerializeCellActivation() As Boolean
		' AllowEdit is the default, so only other values are serialized.
		Return Not (Me.activation = Activation.AllowEdit)
	End Function

	<EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)> _
	Public Sub ResetCellActivation()
		Me.CellActivation = Activation.AllowEdit
	End Sub

	<DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Visible), LocalizedDescription("LD_AppearanceCache_P_CellAppearance"), LocalizedCategory("LC_Appearance")> _
	Public Property CellAppearance() As AppearanceBase
		Get
			If Me.cellAppearanceHolder Is Nothing Then
				Me.cellAppearanceHolder = New AppearanceHolder()
				AddHandler Me.cellAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
			End If

			' The holder is re-pointed at the layout's appearance collection on every read, so
			' it follows a layout that was attached after the holder was created.
			If Not Me.Layout Is Nothing Then
				Me.cellAppearanceHolder.Collection = Me.Layout.Appearances
			End If

			Return Me.cellAppearanceHolder.Appearance
		End Get
		Set(ByVal Value As AppearanceBase)

			' Assigning the appearance already held does nothing. A holder with no appearance
			' is always updated.
			If Me.cellAppearanceHolder Is Nothing OrElse _
				Not Me.cellAppearanceHolder.HasAppearance OrElse _
				Value IsNot Me.cellAppearanceHolder.Appearance Then

				If Me.cellAppearanceHolder Is Nothing Then
					Me.cellAppearanceHolder = New AppearanceHolder()
					AddHandler Me.cellAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
				End If

				If Not Me.Layout Is Nothing Then
					Me.cellAppearanceHolder.Collection = Me.Layout.Appearances
				End If

				Me.cellAppearanceHolder.Appearance = Value

				Me.NotifyPropChange(PropertyIds.CellAppearance)
			End If

		End Set
	End Property

	<LocalizedDescription("LD_AppearanceCache_P_CellButtonAppearance"), LocalizedCategory("LC_Appearance"), DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Visible)> _
	Public Property CellButtonAppearance() As AppearanceBase
		Get
			If Me.cellButtonAppearanceHolder Is Nothing Then
				Me.cellButtonAppearanceHolder = New AppearanceHolder()
				AddHandler Me.cellButtonAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
			End If

			If Not Me.Layout Is Nothing Then
				Me.cellButtonAppearanceHolder.Collection = Me.Layout.Appearances
			End If

			Return Me.cellButtonAppearanceHolder.Appearance
		End Get
		Set(ByVal Value As AppearanceBase)

			If Me.cellButtonAppearanceHolder Is Nothing OrElse _
				Not Me.cellButtonAppearanceHolder.HasAppearance OrElse _
				Value IsNot Me.cellButtonAppearanceHolder.Appearance Then

				If Me.cellButtonAppearanceHolder Is Nothing Then
					Me.cellButtonAppearanceHolder = New AppearanceHolder()
					AddHandler Me.cellButtonAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
				End If

				If Not Me.Layout Is Nothing Then
					Me.cellButtonAppearanceHolder.Collection = Me.Layout.Appearances
				End If

				Me.cellButtonAppearanceHolder.Appearance = Value

				Me.NotifyPropChange(PropertyIds.CellButtonAppearance)
			End If

		End Set
	End Property

	<Browsable(False), DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
	Public ReadOnly Property HasCellAppearance() As Boolean
		Get
			Return Not Me.cellAppearanceHolder Is Nothing AndAlso Me.cellAppearanceHolder.HasAppearance
		End Get
	End Property

	''' <summary>
	''' Returns a boolean indicating if the value should be serialized. 
	''' Runtime Method.
	''' </summary>
	''' <returns>A boolean indicating if the Cell Appearance should be serialized. </returns>
	''' <seealso cref="ResetCellAppearance" />
	Protected Function ShouldSerializeCellAppearance() As Boolean
		Return Me.HasCellAppearance AndAlso Me.cellAppearanceHolder.ShouldSerialize
	End Function

	''' <summary>
	''' Resets the value of the cell appearance.
	''' </summary>
	''' <seealso cref="HasCellAppearance" />
	<EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)> _
	Public Sub ResetCellAppearance()
		If Me.HasCellAppearance Then
			Me.cellAppearanceHolder.Reset()
			Me.NotifyPropChange(PropertyIds.CellAppearance)
		End If
	End Sub

	<Browsable(False), DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
	Public ReadOnly Property HasCellButtonAppearance() As Boolean
		Get
			Return Not Me.cellButtonAppearanceHolder Is Nothing AndAlso _
				   Me.cellButtonAppearanceHolder.HasAppearance
		End Get
	End Property
	Protected Function ShouldSerializeCellButtonAppearance() As Boolean
		Return Me.HasCellButtonAppearance AndAlso Me.cellButtonAppearanceHolder.ShouldSerialize
	End Function

	<EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)> _
	Public Sub ResetCellButtonAppearance()
		If Me.HasCellButtonAppearance Then
			Me.cellButtonAppearanceHolder.Reset()
			Me.NotifyPropChange(PropertyIds.CellButtonAppearance)
		End If
	End Sub

#Region "ValueList"

	' Dirty the default editor, the corresponding cell's editor and the
	' column's cell elem's UI elements since the cell elem's UI elems
	' depend upon an editor.
	'

	<DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden), LocalizedCategory("LC_Behavior"), LocalizedDescription("LD_AppearanceCache_P_ValueList"), TypeConverter(GetType(Infragistics.Win.IValueListTypeConverter)), Editor(GetType(Infragistics.Win.ValueListEditor), GetType(UITypeEditor))> _
	Public Property ValueList() As IValueList
		Get
			Dim list As IValueList
			list = Me.Constraint.Enumeration
			If list Is Nothing Then
				' A stored internal ID or control name is resolved lazily on first read and
				' written back through the setter, so listeners are attached as for a normal
				' assignment.
				If (Me.valueListId <> 0) AndAlso Not Me._band Is Nothing AndAlso Not Me._band.Layout Is Nothing Then
					list = Me._band.Layout.ValueLists.GetValueListFromInternalID(Me.valueListId)

					' Set the resolved list as the list for this column.
					'
					Me.ValueList = list

					Me.DirtyDefaultEditor()
				ElseIf Not Me.valueListControlName Is Nothing Then
					' Resolve the control into a value list here and then set it in
					' the enumeration.
					'
					list = Me.FindDropDownFromName(Me.valueListControlName)

					Me.ValueList = list

					Me.DirtyDefaultEditor()
				End If

				' Since we resolved the value list control name in this call, reset out the
				' valueListControlName field so that future VL changes don't override the
				' enumeration that we set above.
				'
				Me.valueListId = 0
				Me.valueListControlName = Nothing
			ElseIf TypeOf list Is Control AndAlso DirectCast(list, Control).IsDisposed AndAlso Not Me.inValueListSet Then
				Me.ValueList = Nothing
				Return Nothing
			End If

			Return list
		End Get
		Set(ByVal Value As IValueList)
			If Me.Constraint.Enumeration Is Value Then
				Return
			End If

			Dim tmp As Boolean = Me.inValueListSet
			Me.inValueListSet = True
			Try
				' VL inherits the appearances from the layout. So if the VL appearances
				' are null or disposed, then call InitAppearances on the VL. Otherwise
				' verify that the appearances being assigned belong to the same layout
				' the grid this column belongs to is associated with.
				'
				Dim vl As Infragistics.Win.ValueList
				If Not Value Is Nothing AndAlso TypeOf Value Is Infragistics.Win.ValueList Then
					vl = DirectCast(Value, Infragistics.Win.ValueList)
					If Not Me.Layout Is Nothing Then
						' A ValueList must share this layout's appearance collection. Missing
						' or disposed appearances are initialized from the layout; a list
						' bound to another layout's collection is rejected.
						If Nothing Is vl.Appearances OrElse DirectCast(vl.Appearances, Infragistics.Shared.DisposableObject).Disposed Then
							vl.InitAppearances(Me.Band.Layout.Appearances)
						ElseIf Not vl.Appearances Is Me._band.Layout.Appearances Then
							' Sharing a same valuelist among multiple layouts is prohibited, so throw an exception 
							' instead of dirtying the list and assigning the new appearance collection.
							' 
							Throw New ArgumentException(Infragistics.Shared.SR.GetString("LE_ArgumentException_72"), Infragistics.Shared.SR.GetString("LE_ArgumentException_312"))
						End If
					End If
				End If

				' If the column is in cell edit mode then exit edit mode. Setting the valuelist
				' otherwise would effect the column's editor which will screw up the edit.
				' 
				If Not Me.Layout Is Nothing AndAlso Not Me.Layout.ActiveCell Is Nothing AndAlso Me.Layout.ActiveCell.IsInEditMode AndAlso Me Is Me.Layout.ActiveCell.Column Then
					Me.Layout.ActiveCell.ExitEditMode(False, True)
				End If

				' Stop listening to VL property changes on the enumeration being replaced
				' and start listening to the value being assigned.
				' 
				Dim newValList As Infragistics.Win.ValueList = TryCast(Value, Infragistics.Win.ValueList)
				' Unsubscribing from the old list means only the current list can raise
				' changes into this column.
				If Not Me.Constraint.Enumeration Is Nothing AndAlso TypeOf Me.Constraint.Enumeration Is Infragistics.Win.ValueList Then
					RemoveHandler DirectCast(Me.Constraint.Enumeration, Infragistics.Win.ValueList).SubObjectPropChanged, Me.SubObjectPropChangeHandler
				End If

				Me.Constraint.Enumeration = Value
				' Clearing the XSD flag marks the enumeration as set explicitly rather than
				' supplied by a schema.
				If (Me.XsdSuppliedConstraints And XsdConstraintFlags.Enumeration) <> 0 Then
					Me.XsdSuppliedConstraints = Me.XsdSuppliedConstraints And (Not XsdConstraintFlags.Enumeration)
				End If

				If Not newValList Is Nothing Then
					AddHandler newValList.SubObjectPropChanged, Me.SubObjectPropChangeHandler
				End If

				DirtyDefaultEditor()
				Me.NotifyPropChange(PropertyIds.ValueList, Nothing)
			Finally
				' The previous flag is restored rather than cleared, so nested assignments
				' keep the outer set's guard.
				Me.inValueListSet = tmp

			End Try
		End Set
	End Property

	''' <summary>
	''' Returns a boolean indicating if the valuelist should be serialized.
	''' Runtime Method.
	''' </summary>
	''' <returns>A boolean indicating if the valuelist should be serialized.</returns>
	''' <seealso cref="ValueList" />
	''' <seealso cref="ResetValueList" />
	Protected Function ShouldSerializeValueList() As Boolean
		Return Me.HasValueList
	End Function

	''' <summary>
	''' Resets the valuelist to nothing.
	''' </summary>
	''' <seealso cref="HasValueList" />
	''' <seealso cref="ValueList" />
	<EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)> _
	Public Sub ResetValueList()
		Me.ValueList = Nothing
		Me.valueListId = 0
		Me.valueListControlName = Nothing

		' If we are reseting the value list, then we need to reset the editor
		' which was being dictated by the valuelist for .Net editors.
		' 
		Me.DirtyDefaultEditor()
	End Sub

	Friend ReadOnly Property HasValueList() As Boolean
		Get
			' Pending IDs and control names count as a value list, so unresolved references
			' are still serialized.
			Return Me.Constraint.HasEnumeration OrElse Me.valueListId <> 0 OrElse Me.valueListControlName IsNot Nothing
		End Get
	End Property

#End Region

#Region "AutoEdit"

	<LocalizedCategory("LC_Behavior"), LocalizedDescription("LD_AppearanceCache_P_AutoEdit")> _
	Public Property AutoEdit() As Boolean
		Get
			Return Me._autoEdit
		End Get
		Set(ByVal value As Boolean)
			If Me._autoEdit <> value Then
				Me._autoEdit = value
				Me.NotifyPropChange(PropertyIds.AutoEdit, Nothing)
			End If
		End Set
	End Property

	Protected Function ShouldSerializeAutoEdit() As Boolean
		Dim defaultValue As Boolean = True
		' True is the default, so only False is serialized.
		Return Not (Me._autoEdit = defaultValue)
	End Function

	<EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)> _
	Public Sub ResetAutoEdit()
		Me._autoEdit = True
	End Sub

#End Region

#End Region

#Region "Max/MinDate"

	' Re-implemented the MaxDate and MinDate properties in terms of the
	' MaxValue and MinValue properties.
	' 
#Region "MaxDate and MinDate obsolete."

	<EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)> _
	Public Sub ResetMinDate()
		Me.ResetMinValue()
	End Sub

	<EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)> _
	Public Sub ResetMaxDate()
		Me.ResetMaxValue()
	End Sub

	<System.Obsolete("Use MinValue property instead", False), Browsable(False), DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden), EditorBrowsable(EditorBrowsableState.Never)> _
	Public Property MinDate() As System.DateTime
		Get
			' First set up the minDate and maxDate variable with the obsolete
			' properties. 

			Dim defaultMinDate As DateTime
			Dim defaultMaxDate As DateTime
			Me.SetMinDateMaxDateDefault(defaultMinDate, defaultMaxDate)

			' Then check to see if the MinValue is a DateTime object. If it 
			' is then return its value. 
			'
			If TypeOf Me.MinValue Is DateTime Then
				Return DirectCast(Me.MinValue, DateTime)
			End If
			' Any non-DateTime MinValue, including Nothing, reads as the default minimum date.
			Return defaultMinDate
		End Get
		Set(ByVal Value As DateTime)
			If Not Value.Equals(Me.MinValue) Then
				' Setting a MinDate later than MaxDate throws. MaxDate may be the default from
				' SetMinDateMaxDateDefault when MaxValue is not a DateTime.
				If Value.CompareTo(Me.MaxDate) > 0 Then
					Throw New System.ArgumentOutOfRangeException(Infragistics.Shared.SR.GetString("LER_Exception_311"), Value, Infragistics.Shared.SR.GetString("LER_Exception_331"))
				Else
					Me.MinValue = Value
				End If
			End If

		End Set
	End Property

	<System.Obsolete("Use MaxValue property instead", False), Browsable(False), DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden), EditorBrowsable(EditorBrowsableState.Never)> _
	Public Property MaxDate() As System.DateTime
		Get
			' First set up the minDate and maxDate variable with the obsolete
			' properties. 
			'
			Dim defaultMinDate As DateTime
			Dim defaultMaxDate As DateTime
			Me.SetMinDateMaxDateDefault(defaultMinDate, defaultMaxDate)

			' Then check to see if the MaxValue is a DateTime object. If it 
			' is then return its value. 
			'
			If TypeOf Me.MaxValue Is DateTime Then
				Return DirectCast(Me.MaxValue, DateTime)
			End If
			Return defaultMaxDate
		End Get
		Set(ByVal Value As DateTime)
			' Add a check for value being less than the min date.
			'
			If Not Value.Equals(Me.MaxValue) Then
				' Setting a MaxDate earlier than MinDate throws, using the same defaulting as
				' MinDate.
				If Value.CompareTo(Me.MinDate) < 0 Then
					Throw New System.ArgumentOutOfRangeException(Infragistics.Shared.SR.GetString("LER_Exception_311"), Value, Infragistics.Shared.SR.GetString("LER_Exception_332"))
				Else
					Me.MaxValue = Value
				End If
			End If
		End Set
	End Property

	' MinDate and MaxDate read as the widest dates when MinValue or MaxValue holds no DateTime.
	Private Sub SetMinDateMaxDateDefault(ByRef minDate As DateTime, ByRef maxDate As DateTime)
		minDate = DateTime.MinValue
		maxDate = DateTime.MaxValue
	End Sub

#End Region

	' ----------------------------------------------------------------------------- 
	<LocalizableAttribute(True), LocalizedCategory("LC_Behavior"), TypeConverter(GetType(PrimitiveTypeConverter)), LocalizedDescription("LD_AppearanceCache_P_MinValue"), Editor(GetType(PrimitiveTypeUITypeEditor), GetType(UITypeEditor))> _
	Public Property MinValue() As Object
		Get
			Return Me.Constraint.MinInclusive
		End Get
		Set(ByVal Value As Object)
			Me.Constraint.MinInclusive = Value
			' Clearing the XSD flag marks the minimum as set explicitly. No change
			' notification is raised here.
			If (Me.XsdSuppliedConstraints And XsdConstraintFlags.MinInclusive) <> 0 Then
				Me.XsdSuppliedConstraints = Me.XsdSuppliedConstraints And (Not XsdConstraintFlags.MinInclusive)
			End If
		End Set
	End Property
	Protected Friend Function ShouldSerializeMinValue() As Boolean
		Return Infragistics.Shared.Serialization.Utils.IsSafelySerializable(Me.MinValue)
	End Function
	<EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)> _
	Public Sub ResetMinValue()
		Me.MinValue = Nothing
	End Sub
	' ----------------------------------------------------------------------------- 
	<LocalizableAttribute(True), LocalizedCategory("LC_Behavior"), TypeConverter(GetType(PrimitiveTypeConverter)), LocalizedDescription("LD_AppearanceCache_P_MaxValue"), Editor(GetType(PrimitiveTypeUITypeEditor), GetType(UITypeEditor))> _
	Public Property MaxValue() As Object
		Get
			Return Me.Constraint.MaxInclusive
		End Get
		Set(ByVal Value As Object)
			Me.Constraint.MaxInclusive = Value
			' Clearing the XSD flag marks the maximum as set explicitly. No change
			' notification is raised here.
			If (Me.XsdSuppliedConstraints And XsdConstraintFlags.MaxInclusive) <> 0 Then
				Me.XsdSuppliedConstraints = Me.XsdSuppliedConstraints And (Not XsdConstraintFlags.MaxInclusive)
			End If
		End Set
	End Property
	<EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)> _
	Public Sub ResetMaxValue()
		Me.MaxValue = Nothing
	End Sub
	Protected Friend Function ShouldSerializeMaxValue() As Boolean
		Return Infragistics.Shared.Serialization.Utils.IsSafelySerializable(Me.MaxValue)
	End Function

#End Region

End Class
