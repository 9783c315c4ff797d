' Defines how a grid column stores, validates and persists its editing, masking, null-handling,
' sizing and sorting settings, and how it converts raw values to the column's data type. Most
' properties follow one pattern: the setter validates the value, stores it only when it differs,
' and raises NotifyPropChange, while a ShouldSerialize/Reset pair compares against and restores a
' fixed default. Several resolved members walk a chain from column to band override to layout
' override and take the first value that is set. Mask text is parsed lazily into a cached
' ParsedMask that MaskInput clears whenever it changes, and comparer or evaluator changes bump the
' band's sort or group-by versions so that cached orderings are rebuilt.
#Region " Imports "

Imports System.ComponentModel
Imports System.Drawing.Design
Imports System.Globalization

Imports Infragistics.Win
Imports Infragistics.Win.UltraWinMaskedEdit

#End Region ' Imports

Partial Public Class UltraGridColumn

#Region "Private Members"

	' Added propertyDescriptor field to the column object to store the
	' matching property descriptor to the value in the Key property.
	' This is to try to cache the property descriptor so we don't search
	' for it by the name every time

	' Added groupByEvaluator which is used when doing sorting. An optimization for sorting
	' down the hierarchy that caches the rows array.
	Private _groupByEvaluator As IGroupByEvaluator






	''' <summary>
	''' Lazily built from MaskInput by the ParsedMask property and set back to Nothing by
	''' ClearCachedParsedMask, so it is only valid while MaskInput is unchanged.
	''' </summary>
	Private _parsedMask As UltraWinMaskedEdit.ParsedMask





	' Since proportionalResize is an option not specified on the selectors,
	' we don't need the defaultable enum values.
	'
	Private _proportionalResize As Boolean

	Private _lockedWidth As Boolean

	''' <summary>
	''' Nothing means "not set on this column" and lets NullTextResolved fall back to the band and
	''' layout overrides; an empty string counts as set.
	''' </summary>
	Private _nullText As String


	Private _useEditorMaskSettings As Boolean

	' Group specific sort comparer of the column
	Private _groupByComparer As System.Collections.IComparer

	' Cache the property descriptor AND data column together for performance

#End Region ' Private Members

#Region "AutoSizeEdit property"

	<Infragistics.Shared.LocalizedCategory("LC_Behavior")> _
	<Infragistics.Shared.LocalizedDescription("LD_AppearanceCache_P_AutoSizeEdit")> _
	Public Property AutoSizeEdit() As DefaultableBoolean
		Get
			Return Me._autoSizeEdit
		End Get
		Set(ByVal value As DefaultableBoolean)
			' Enum.IsDefined is needed because an enum-typed variable accepts any integer value,
			' for example a cast from 99, which would otherwise be stored.
			If Not System.Enum.IsDefined(GetType(DefaultableBoolean), value) Then
				Throw New ArgumentException(Infragistics.Shared.SR.GetString("LE_ArgumentException_74"))
			End If

			' Notification is raised only on a real change, so assigning the current value again
			' causes no property-change traffic.
			If Me._autoSizeEdit <> value Then
				Me._autoSizeEdit = value
				MyBase.NotifyPropChange(PropertyIds.AutoSizeEdit, Nothing)
			End If
		End Set
	End Property

	''' <summary>
	''' Persisted only when it differs from Default; ResetAutoSizeEdit restores that same default
	''' through the property setter, so a reset also notifies listeners.
	''' </summary>
	Protected Function ShouldSerializeAutoSizeEdit() As Boolean
		Return Not (Me._autoSizeEdit = DefaultableBoolean.Default)
	End Function

	<EditorBrowsable(EditorBrowsableState.Advanced)> _
	Public Sub ResetAutoSizeEdit()
		Me.AutoSizeEdit = DefaultableBoolean.Default
	End Sub

#End Region ' AutoSizeEdit property

#Region "ButtonDisplayStyle property"

	<Infragistics.Shared.LocalizedCategory("LC_Appearance")> _
	<Infragistics.Shared.LocalizedDescription("LD_AppearanceCache_P_ButtonDisplayStyle")> _
	Public Property ButtonDisplayStyle() As ButtonDisplayStyle
		Get
			Return Me._buttonDisplayStyle
		End Get
		Set(ByVal value As ButtonDisplayStyle)
			If Not System.Enum.IsDefined(GetType(Infragistics.Win.UltraWinGrid.ButtonDisplayStyle), value) Then
				Throw New ArgumentException(Infragistics.Shared.SR.GetString("LE_ArgumentException_75"))
			End If

			If Me._buttonDisplayStyle <> value Then
				Me._buttonDisplayStyle = value
				MyBase.NotifyPropChange(PropertyIds.ButtonDisplayStyle, Nothing)
			End If
		End Set
	End Property

	Protected Function ShouldSerializeButtonDisplayStyle() As Boolean
		' The default here is OnMouseEnter, not the first enum member, and it must stay in step
		' with ResetButtonDisplayStyle.
		Return Not (Me._buttonDisplayStyle = Infragistics.Win.UltraWinGrid.ButtonDisplayStyle.OnMouseEnter)
	End Function

	<EditorBrowsable(EditorBrowsableState.Advanced)> _
	Public Sub ResetButtonDisplayStyle()
		Me.ButtonDisplayStyle = Infragistics.Win.UltraWinGrid.ButtonDisplayStyle.OnMouseEnter
	End Sub

#End Region ' ButtonDisplayStyle property

#Region "Case property"

	<Infragistics.Shared.LocalizedDescription("LD_AppearanceCache_P_Case")> _
	<Infragistics.Shared.LocalizedCategory("LC_Behavior")> _
	<Obsolete("This property has been replaced by the CharacterCasing property")> _
	Public Property [Case]() As [Case]
		Get
			' The obsolete Case value has no field of its own; it is derived from and written to
			' CharacterCasing, so both views always agree.
			Return GridUtils.CharacterCasingToCase(Me._characterCasing)
		End Get
		Set(ByVal value As [Case])
			If Not System.Enum.IsDefined(GetType([Case]), value) Then
				Throw New ArgumentException(Infragistics.Shared.SR.GetString("LE_ArgumentException_76"))
			End If

			Dim casing As System.Windows.Forms.CharacterCasing = GridUtils.CaseToCharacterCasing(value)
			Me.CharacterCasing = casing
		End Set
	End Property

	<Obsolete("Replaced by ShouldSerializeCharacterCasing")> _
	Protected Function ShouldSerializeCase() As Boolean
		' Always False, so only CharacterCasing is persisted and the casing is not written twice
		' under two property names.
		Return False
	End Function

	<EditorBrowsable(EditorBrowsableState.Advanced)> _
	<Obsolete("Replaced by ResetCharacterCasing")> _
	Public Sub ResetCase()
		Me.ResetCharacterCasing()
	End Sub

#End Region ' Case property

#Region "CharacterCasing property"

	<Infragistics.Shared.LocalizedCategory("LC_Behavior")> _
	<Infragistics.Shared.LocalizedDescription("LD_AppearanceCache_P_CharacterCasing")> _
	Public Property CharacterCasing() As System.Windows.Forms.CharacterCasing
		Get
			Return Me._characterCasing
		End Get
		Set(ByVal value As System.Windows.Forms.CharacterCasing)
			If Not System.Enum.IsDefined(GetType(System.Windows.Forms.CharacterCasing), value) Then
				Throw New ArgumentException(Infragistics.Shared.SR.GetString("LE_ArgumentException_99"))
			End If

			If value <> Me._characterCasing Then
				Me._characterCasing = value
				MyBase.NotifyPropChange(PropertyIds.CharacterCasing, Nothing)
			End If
		End Set
	End Property

	Protected Function ShouldSerializeCharacterCasing() As Boolean
		' Normal is the default casing, and it is also the value that ResetCharacterCasing and
		' ResetCase restore.
		Return Not (Me._characterCasing = System.Windows.Forms.CharacterCasing.Normal)
	End Function

	<EditorBrowsable(EditorBrowsableState.Advanced)> _
	Public Sub ResetCharacterCasing()
		Me.CharacterCasing = System.Windows.Forms.CharacterCasing.Normal
	End Sub

#End Region ' CharacterCasing property

#Region "ColSpan property"

	<Infragistics.Shared.LocalizedCategory("LC_Behavior")> _
	<Infragistics.Shared.LocalizedDescription("LD_AppearanceCache_P_ColSpan")> _
	Public Property ColSpan() As Short
		Get
			Return Me._colSpan
		End Get
		Set(ByVal value As Short)
			If Me._colSpan <> value Then
				Me._colSpan = value
				MyBase.NotifyPropChange(PropertyIds.ColSpan, Nothing)
			End If
		End Set
	End Property

	Protected Function ShouldSerializeColSpan() As Boolean
		' The default span is 1; no range check is made in the setter, so ShouldSerialize only
		' tests for inequality with 1.
		Return Not (Me._colSpan = 1)
	End Function

	<EditorBrowsable(EditorBrowsableState.Advanced)> _
	Public Sub ResetColSpan()
		Me.ColSpan = 1
	End Sub

#End Region ' ColSpan property

#Region "Mask mode properties"

	<Infragistics.Shared.LocalizedDescription("LD_AppearanceCache_P_MaskClipMode")> _
	<Infragistics.Shared.LocalizedCategory("LC_Mask")> _
	Public Property MaskClipMode() As UltraWinMaskedEdit.MaskMode
		Get
			Return Me._maskClipMode
		End Get
		Set(ByVal value As UltraWinMaskedEdit.MaskMode)
			If Not System.Enum.IsDefined(GetType(UltraWinMaskedEdit.MaskMode), value) Then
				Throw New ArgumentException(Infragistics.Shared.SR.GetString("LE_ArgumentException_77"))
			End If

			If Me._maskClipMode <> value Then
				Me._maskClipMode = value
				MyBase.NotifyPropChange(PropertyIds.MaskClipMode, Nothing)
			End If
		End Set
	End Property

	Protected Function ShouldSerializeMaskClipMode() As Boolean
		' All three mask modes default to Raw, and each Reset method restores Raw through its
		' setter.
		Return Not (Me._maskClipMode = UltraWinMaskedEdit.MaskMode.Raw)
	End Function

	<EditorBrowsable(EditorBrowsableState.Advanced)> _
	Public Sub ResetMaskClipMode()
		Me.MaskClipMode = UltraWinMaskedEdit.MaskMode.Raw
	End Sub

	<Infragistics.Shared.LocalizedDescription("LD_AppearanceCache_P_MaskDataMode")> _
	<Infragistics.Shared.LocalizedCategory("LC_Mask")> _
	Public Property MaskDataMode() As UltraWinMaskedEdit.MaskMode
		Get
			Return Me._maskDataMode
		End Get
		Set(ByVal value As UltraWinMaskedEdit.MaskMode)
			If Not System.Enum.IsDefined(GetType(UltraWinMaskedEdit.MaskMode), value) Then
				Throw New ArgumentException(Infragistics.Shared.SR.GetString("LE_ArgumentException_78"))
			End If

			If Me._maskDataMode <> value Then
				Me._maskDataMode = value
				MyBase.NotifyPropChange(PropertyIds.MaskDataMode, Nothing)
			End If
		End Set
	End Property

	Protected Function ShouldSerializeMaskDataMode() As Boolean
		Return Not (Me._maskDataMode = UltraWinMaskedEdit.MaskMode.Raw)
	End Function

	<EditorBrowsable(EditorBrowsableState.Advanced)> _
	Public Sub ResetMaskDataMode()
		Me.MaskDataMode = UltraWinMaskedEdit.MaskMode.Raw
	End Sub

	<Infragistics.Shared.LocalizedDescription("LD_AppearanceCache_P_MaskDisplayMode")> _
	<Infragistics.Shared.LocalizedCategory("LC_Mask")> _
	Public Property MaskDisplayMode() As UltraWinMaskedEdit.MaskMode
		Get
			Return Me._maskDisplayMode
		End Get
		Set(ByVal value As UltraWinMaskedEdit.MaskMode)
			If Not System.Enum.IsDefined(GetType(UltraWinMaskedEdit.MaskMode), value) Then
				Throw New ArgumentException(Infragistics.Shared.SR.GetString("LE_ArgumentException_79"))
			End If

			If Me._maskDisplayMode <> value Then
				Me._maskDisplayMode = value
				MyBase.NotifyPropChange(PropertyIds.MaskDisplayMode, Nothing)
			End If
		End Set
	End Property

	Protected Function ShouldSerializeMaskDisplayMode() As Boolean
		Return Not (Me._maskDisplayMode = UltraWinMaskedEdit.MaskMode.Raw)
	End Function

	<EditorBrowsable(EditorBrowsableState.Advanced)> _
	Public Sub ResetMaskDisplayMode()
		Me.MaskDisplayMode = UltraWinMaskedEdit.MaskMode.Raw
	End Sub

#End Region ' Mask mode properties

#Region "UseEditorMaskSettings property"

	<Infragistics.Shared.LocalizedCategory("LC_Behavior")> _
	<Infragistics.Shared.LocalizedDescription("LDR_Column_P_UseEditorMaskSettings")> _
	Public Property UseEditorMaskSettings() As Boolean
		Get
			Return Me._useEditorMaskSettings
		End Get
		Set(ByVal value As Boolean)
			If value <> Me._useEditorMaskSettings Then
				Me._useEditorMaskSettings = value
				MyBase.NotifyPropChange(PropertyIds.UseEditorMaskSettings)
			End If
		End Set
	End Property

	Protected Function ShouldSerializeUseEditorMaskSettings() As Boolean
		' The default is False, so the flag is persisted only when it is True.
		Return Me._useEditorMaskSettings
	End Function

	Public Sub ResetUseEditorMaskSettings()
		Me.UseEditorMaskSettings = False
	End Sub

#End Region ' UseEditorMaskSettings property

#Region "FieldLen property"

	<Infragistics.Shared.LocalizedCategory("LC_Behavior")> _
	<Infragistics.Shared.LocalizedDescription("LD_AppearanceCache_P_FieldLen")> _
	<Obsolete("Use the MaxLength property instead.", False)> _
	<EditorBrowsable(EditorBrowsableState.Never)> _
	<Browsable(False)> _
	<DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
	Public Property FieldLen() As Integer
		Get
			' For an unbound column no data source can supply a length, so the stored MaxLength is
			' the only answer.
			If Not Me.bound Then
				Return Me.MaxLength
			End If

			' On a bound column an explicit max-length constraint takes precedence over the data
			' source's own length.
			If Me.ShouldSerializeFieldLen() Then
				Return Me.MaxLength
			End If

			' Otherwise the length comes from the underlying DataTable column, and 0 is returned
			' when there is none, for example when the binding list is not a DataView.
			Dim column As DataColumn = Me.GetDataColumn()
			If column IsNot Nothing Then
				Return column.MaxLength
			End If

			Return 0
		End Get
		Set(ByVal value As Integer)
			' Negative lengths are rejected here, before the value reaches MaxLength.
			If value < 0 Then
				Throw New ArgumentOutOfRangeException("FieldLen", value, Infragistics.Shared.SR.GetString("LER_ArgumentException_15"))
			End If

			Me.MaxLength = value
		End Set
	End Property

	<EditorBrowsable(EditorBrowsableState.Never)> _
	<Obsolete("Use the ShouldSerializeMaxLength method instead.", False)> _
	Protected Friend Function ShouldSerializeFieldLen() As Boolean
		Return Me.Constraint.HasMaxLength
	End Function

	<EditorBrowsable(EditorBrowsableState.Never)> _
	<Obsolete("Use the ResetMaxLength method instead.", False)> _
	Public Sub ResetFieldLen()
		' Only unbound columns are reset; on a bound column FieldLen is left as it is.
		If Not Me.IsBound Then
			Me.FieldLen = 0
		End If
	End Sub

#End Region ' FieldLen property

#Region "Data column and conversion"

	Friend Function GetDataColumn() As DataColumn
		' The cache is keyed on the identity of the property descriptor, so a column that was
		' found is reused until the descriptor object is replaced. A failed lookup is not cached,
		' so it is repeated on the next call.
		If Me.cachedDataColumn_lastPropDesc Is Me._propertyDescriptor Then
			Return Me.cachedDataColumn
		End If

		If Me.Band IsNot Nothing AndAlso Me._propertyDescriptor IsNot Nothing Then
			Try
				' A DataColumn can be found only when the band's binding list is a DataView; any
				' other list type yields Nothing.
				Dim view As DataView = TryCast(Me.Band.BindingList, DataView)
				If view IsNot Nothing Then
					Dim table As DataTable = view.Table
					' The lookup matches the descriptor's Name against the table's column names
					' and checks with Contains first, so a missing name returns Nothing instead of
					' indexing into a column that does not exist.
					If table IsNot Nothing AndAlso table.Columns IsNot Nothing AndAlso table.Columns.Contains(Me._propertyDescriptor.Name) Then
						Dim column As DataColumn = table.Columns(Me._propertyDescriptor.Name)
						Me.cachedDataColumn_lastPropDesc = Me._propertyDescriptor
						Me.cachedDataColumn = column
						Return column
					End If
				End If
			Catch
			End Try
		End If

		Return Nothing
	End Function

	Friend ReadOnly Property IsNullable() As Boolean
		Get
			Dim allowNull As Boolean = True

			' An explicit Disallow always wins. Every other Nullable value, such as Automatic,
			' lets the data source decide.
			If Infragistics.Win.UltraWinGrid.Nullable.Disallow = Me.Nullable Then
				Return False
			End If

			' A data-source column that exposes AllowDBNull directly is consulted before any
			' DataTable lookup.
			If TypeOf Me.PropertyDescriptor Is Infragistics.Win.UltraWinDataSource.IUltraDataColumn Then
				Return DirectCast(Me.PropertyDescriptor, Infragistics.Win.UltraWinDataSource.IUltraDataColumn).AllowDBNull
			End If

			' When no DataColumn is found, allowNull keeps its initial True, so columns that are
			' unbound or not backed by a DataView are treated as nullable.
			Dim column As DataColumn = Me.GetDataColumn()
			If column IsNot Nothing Then
				allowNull = column.AllowDBNull
			End If

			Return allowNull
		End Get
	End Property

	Friend Function ConvertValueToDataType(ByVal valueToConvert As Object) As Object
		Dim convertedValue As Object = Nothing

		' DBNull is passed through unchanged on both paths, so null database values are never fed
		' to a converter.
		If TypeOf valueToConvert Is DBNull Then
			convertedValue = valueToConvert
		ElseIf Me.PropertyDescriptor Is Nothing Then
			' Without a property descriptor, only Convert.ChangeType is tried, first with the
			' column's FormatInfo and then with the current culture. For example, "1,5" might
			' convert to 1.5 under a comma-decimal FormatInfo and fail otherwise.
			If valueToConvert IsNot Nothing AndAlso valueToConvert.GetType() Is Me.DataType Then
				convertedValue = valueToConvert
			End If

			' Each later step runs only while convertedValue is still Nothing, so the first
			' successful attempt wins, and a failed attempt is silently skipped.
			If convertedValue Is Nothing Then
				Try
					convertedValue = System.Convert.ChangeType(valueToConvert, Me.DataType, Me.FormatInfo)
				Catch
				End Try
			End If

			If convertedValue Is Nothing Then
				Try
					convertedValue = System.Convert.ChangeType(valueToConvert, Me.DataType)
				Catch
				End Try
			End If
		Else
			' A value that already has the descriptor's type, or a subtype of it, is returned as
			' is.
			If valueToConvert IsNot Nothing AndAlso valueToConvert.GetType() Is Me.PropertyDescriptor.PropertyType Then
				convertedValue = valueToConvert
			ElseIf valueToConvert IsNot Nothing AndAlso Me.PropertyDescriptor.PropertyType IsNot Nothing AndAlso Me.PropertyDescriptor.PropertyType.IsInstanceOfType(valueToConvert) Then
				convertedValue = valueToConvert
			ElseIf TypeOf valueToConvert Is String OrElse Me.DataType Is GetType(String) OrElse (valueToConvert IsNot Nothing AndAlso Me.PropertyDescriptor.Converter.CanConvertFrom(valueToConvert.GetType())) Then
				Try
					convertedValue = Me.PropertyDescriptor.Converter.ConvertFrom(Nothing, TryCast(Me.FormatInfo, CultureInfo), valueToConvert)
				Catch
				End Try
			End If

			' The fallbacks alternate between ChangeType and the converter, with and without
			' culture. If all of them fail the result is Nothing, which callers cannot tell apart
			' from a value that legitimately converts to Nothing.
			If convertedValue Is Nothing Then
				Try
					convertedValue = System.Convert.ChangeType(valueToConvert, Me.DataType, Me.FormatInfo)
				Catch
				End Try
			End If

			If convertedValue Is Nothing Then
				Try
					convertedValue = Me.PropertyDescriptor.Converter.ConvertFrom(valueToConvert)
				Catch
				End Try
			End If

			If convertedValue Is Nothing Then
				Try
					convertedValue = System.Convert.ChangeType(valueToConvert, Me.DataType)
				Catch
				End Try
			End If
		End If

		Return convertedValue
	End Function

#End Region ' Data column and conversion

#Region "DataType property"

	<MergableProperty(False)> _
	<Infragistics.Shared.LocalizedDescription("LD_AppearanceCache_P_DataType")> _
	<Infragistics.Shared.LocalizedCategory("LC_Data")> _
	<Editor(GetType(ColumnDataTypeUITypeEditor), GetType(UITypeEditor))> _
	Public Property DataType() As System.Type
		Get
			Return Me._dataType
		End Get
		Set(ByVal value As System.Type)
			' A bound column takes its type from the data source, so setting it is rejected; this
			' is also why ShouldSerializeDataType returns False and ResetDataType does nothing
			' when bound.
			If Me.IsBound Then
				Throw New ArgumentException(Infragistics.Shared.SR.GetString("LE_ArgumentException_81"))
			End If

			If value Is Nothing Then
				Throw New ArgumentNullException(Infragistics.Shared.SR.GetString("LE_ArgumentNullException_82"), Infragistics.Shared.SR.GetString("LE_ArgumentNullException_313"))
			End If

			If Me._dataType IsNot value Then
				Me._dataType = value
				' The default editor depends on the data type, so it is marked dirty to be chosen
				' again before listeners are notified.
				Me.DirtyDefaultEditor()
				MyBase.NotifyPropChange(PropertyIds.DataType, Nothing)
			End If
		End Set
	End Property

	Protected Function ShouldSerializeDataType() As Boolean
		If Me.IsBound Then
			Return False
		End If

		' String is the default type of an unbound column.
		Return Not (Me._dataType Is GetType(String))
	End Function

	<EditorBrowsable(EditorBrowsableState.Advanced)> _
	Public Sub ResetDataType()
		If Not Me.IsBound Then
			Me.DataType = GetType(String)
		End If
	End Sub

#End Region ' DataType property

	Friend ReadOnly Property ShouldCheckForImageCellValue() As Boolean
		Get
			Return Me._shouldCheckForImageCellValue
		End Get
	End Property

#Region "ProportionalResize property"

	Friend ReadOnly Property ProportionalResizeResolved() As Boolean
		Get
			' A header-level override, when not Default, decides alone and skips all column-level
			' logic.
			If Me._header IsNot Nothing AndAlso Me._header.proportionalResizeOverride <> DefaultableBoolean.Default Then
				Return DefaultableBoolean.True = Me._header.proportionalResizeOverride
			End If

			' With AutoFitAllColumns on, a column that is not marked proportional still resizes
			' proportionally when no visible column is marked. For example, with three visible
			' columns and none marked, all three return True; once one is marked, the other two
			' return False and the marked one falls through to its own flag.
			If Me.Layout IsNot Nothing AndAlso Me.Layout.AutoFitAllColumns AndAlso Not Me.ProportionalResize Then
				For i As Integer = 0 To Me.Band.Columns.Count - 1
					Dim column As UltraGridColumn = Me.Band.Columns(i)

					If Not column.Hidden Then
						' A column counts as visible only if it is not hidden and its group, if it
						' has one, is not hidden. When groups are displayed, a column with no
						' group is ignored.
						If column.Group Is Nothing OrElse Not column.Group.Hidden Then
							If Not Me.Band.GroupsDisplayed OrElse column.Group IsNot Nothing Then
								If column.ProportionalResize Then
									Return False
								End If
							End If
						End If
					End If
				Next

				Return True
			End If

			Return Me.ProportionalResize
		End Get
	End Property

	<Infragistics.Shared.LocalizedCategory("LC_Behavior")> _
	<Infragistics.Shared.LocalizedDescription("LD_AppearanceCache_P_ProportionalResize")> _
	Public Property ProportionalResize() As Boolean
		Get
			Return Me._proportionalResize
		End Get
		Set(ByVal value As Boolean)
			If Me._proportionalResize <> value Then
				Me._proportionalResize = value
				MyBase.NotifyPropChange(PropertyIds.ProportionalResize, Nothing)
			End If
		End Set
	End Property

	Protected Function ShouldSerializeProportionalResize() As Boolean
		Return Me._proportionalResize
	End Function

	<EditorBrowsable(EditorBrowsableState.Advanced)> _
	Public Sub ResetProportionalResize()
		Me.ProportionalResize = False
	End Sub

#End Region ' ProportionalResize property

#Region "Level"

	Protected Function ShouldSerializeLevel() As Boolean
		' Level 0 is the default and is not persisted. ResetLevel writes the field directly, so a
		' reset raises no property-change notification.
		Return Me._level > 0
	End Function

	<EditorBrowsable(EditorBrowsableState.Advanced)> _
	Public Sub ResetLevel()
		Me._level = 0
	End Sub

#End Region ' Level

#Region "LockedWidth property"

	<Infragistics.Shared.LocalizedCategory("LC_Behavior")> _
	<Infragistics.Shared.LocalizedDescription("LD_AppearanceCache_P_LockedWidth")> _
	Public Property LockedWidth() As Boolean
		Get
			Return Me._lockedWidth
		End Get
		Set(ByVal value As Boolean)
			If Me._lockedWidth <> value Then
				Me._lockedWidth = value
				MyBase.NotifyPropChange(PropertyIds.LockedWidth, Nothing)
			End If
		End Set
	End Property

	Protected Function ShouldSerializeLockedWidth() As Boolean
		' The default is False, so only a locked width is persisted.
		Return Me._lockedWidth
	End Function

	<EditorBrowsable(EditorBrowsableState.Advanced)> _
	Public Sub ResetLockedWidth()
		Me.LockedWidth = False
	End Sub

#End Region ' LockedWidth property

#Region "MaskInput property"

	<Infragistics.Shared.LocalizedDescription("LD_AppearanceCache_P_MaskInput")> _
	<Editor(GetType(Infragistics.Win.MaskUITypeEditor), GetType(UITypeEditor))> _
	<Infragistics.Shared.LocalizedCategory("LC_Mask")> _
	<Localizable(True)> _
	<TypeConverter(GetType(Infragistics.Win.MaskTypeConverter))> _
	Public Property MaskInput() As String
		Get
			Return Me.maskInputString
		End Get
		Set(ByVal value As String)
			' Changing the mask invalidates the cached ParsedMask and the default editor, so the
			' next ParsedMask read parses the new text.
			If Not String.Equals(Me.maskInputString, value) Then
				Me.maskInputString = value
				Me.ClearCachedParsedMask()
				Me.DirtyDefaultEditor()
				MyBase.NotifyPropChange(PropertyIds.MaskInput, Nothing)
			End If
		End Set
	End Property

#End Region ' MaskInput property

#Region "MaskLiteralsAppearance property"

	Friend Sub ResolveMaskLiteralsAppearance(ByRef appData As AppearanceData, ByRef propFlags As AppearancePropFlags)
		' The column's own appearance is merged first, then the band override and then the layout
		' override, from most specific to least; propFlags is passed ByRef so that it carries what
		' earlier merges supplied into later ones.
		If Me.HasMaskLiteralsAppearance Then
			Me.MaskLiteralsAppearance.MergeData(appData, propFlags)
		End If

		' Band and Layout are dereferenced without a null check, so this method expects the column
		' to be attached to a band within a layout.
		If Me.Band.HasOverride AndAlso Me.Band.Override.HasMaskLiteralsAppearance Then
			Me.Band.Override.MaskLiteralsAppearance.MergeData(appData, propFlags)
		End If

		If Me.Band.Layout.HasOverride AndAlso Me.Band.Layout.Override.HasMaskLiteralsAppearance Then
			Me.Band.Layout.Override.MaskLiteralsAppearance.MergeData(appData, propFlags)
		End If
	End Sub

	<Infragistics.Shared.LocalizedCategory("LC_Appearance")> _
	<DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
	<Infragistics.Shared.LocalizedDescription("LD_AppearanceCache_P_MaskLiteralsAppearance")> _
	Public Property MaskLiteralsAppearance() As AppearanceBase
		Get
			If Me.maskLiteralsAppearanceHolder Is Nothing Then
				' The holder is created on first access and its sub-object events are routed to
				' the base handler, so edits made inside the appearance raise change notifications
				' on this column.
				Me.maskLiteralsAppearanceHolder = New AppearanceHolder()
				AddHandler Me.maskLiteralsAppearanceHolder.SubObjectPropChanged, MyBase.SubObjectPropChangeHandler
			End If

			' The holder is pointed at the layout's shared Appearances collection on every access,
			' so a column that was created before joining a layout picks the collection up later.
			If Me.Layout IsNot Nothing Then
				Me.maskLiteralsAppearanceHolder.Collection = Me.Layout.Appearances
			End If

			Return Me.maskLiteralsAppearanceHolder.Appearance
		End Get
		Set(ByVal value As AppearanceBase)
			' Assigning the appearance the holder already has is a no-op; otherwise the holder is
			' created or attached as in the getter before the value is stored and listeners are
			' notified.
			If Me.maskLiteralsAppearanceHolder Is Nothing OrElse Not Me.maskLiteralsAppearanceHolder.HasAppearance OrElse value IsNot Me.maskLiteralsAppearanceHolder.Appearance Then
				If Me.maskLiteralsAppearanceHolder Is Nothing Then
					Me.maskLiteralsAppearanceHolder = New AppearanceHolder()
					AddHandler Me.maskLiteralsAppearanceHolder.SubObjectPropChanged, MyBase.SubObjectPropChangeHandler
				End If

				If Me.Layout IsNot Nothing Then
					Me.maskLiteralsAppearanceHolder.Collection = Me.Layout.Appearances
				End If

				Me.maskLiteralsAppearanceHolder.Appearance = value
				MyBase.NotifyPropChange(PropertyIds.MaskLiteralsAppearance)
			End If
		End Set
	End Property

	<Browsable(False)> _
	<DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
	Public ReadOnly Property HasMaskLiteralsAppearance() As Boolean
		Get
			' Reading MaskLiteralsAppearance creates a holder, so this property checks the holder
			' directly and does not create one as a side effect.
			Return Me.maskLiteralsAppearanceHolder IsNot Nothing AndAlso Me.maskLiteralsAppearanceHolder.HasAppearance
		End Get
	End Property

	Protected Function ShouldSerializeMaskLiteralsAppearance() As Boolean
		Return Me.HasMaskLiteralsAppearance AndAlso Me.maskLiteralsAppearanceHolder.ShouldSerialize()
	End Function

	<Obsolete("Use ResetMaskLiteralsAppearance property instead", False)> _
	<EditorBrowsable(EditorBrowsableState.Never)> _
	Public Sub ResetMaskListeralsAppearance()
		' Obsolete alias that forwards to ResetMaskLiteralsAppearance.
		If Me.HasMaskLiteralsAppearance Then
			Me.ResetMaskLiteralsAppearance()
		End If
	End Sub

	<EditorBrowsable(EditorBrowsableState.Advanced)> _
	Public Sub ResetMaskLiteralsAppearance()
		If Me.HasMaskLiteralsAppearance Then
			' The holder stays attached and only its appearance is reset, so the event hookup made
			' when it was created remains in place.
			Me.maskLiteralsAppearanceHolder.Reset()
			MyBase.NotifyPropChange(PropertyIds.MaskLiteralsAppearance)
		End If
	End Sub

#End Region ' MaskLiteralsAppearance property

	Protected Friend Function ShouldSerializeMaskInput() As Boolean
		' Only Nothing means no mask, so an empty MaskInput string is still persisted even though
		' HasMask treats it as no mask.
		Return Not (Nothing Is Me.maskInputString)
	End Function

	<EditorBrowsable(EditorBrowsableState.Advanced)> _
	Public Sub ResetMaskInput()
		Me.MaskInput = Nothing
	End Sub

#Region "Nullable property"

	<Infragistics.Shared.LocalizedCategory("LC_Data")> _
	<Infragistics.Shared.LocalizedDescription("LD_AppearanceCache_P_Nullable")> _
	Public Property Nullable() As Infragistics.Win.UltraWinGrid.Nullable
		Get
			Return Me._nullable
		End Get
		Set(ByVal value As Infragistics.Win.UltraWinGrid.Nullable)
			If Not System.Enum.IsDefined(GetType(Infragistics.Win.UltraWinGrid.Nullable), value) Then
				Throw New ArgumentException(Infragistics.Shared.SR.GetString("LE_ArgumentException_84"))
			End If

			If Me._nullable <> value Then
				Me._nullable = value

				' An explicit assignment clears the Nullable bit in XsdSuppliedConstraints, so the
				' value is no longer counted as supplied by an XSD constraint.
				If (Me.XsdSuppliedConstraints And XsdConstraintFlags.Nullable) <> 0 Then
					Me.XsdSuppliedConstraints = Me.XsdSuppliedConstraints And Not XsdConstraintFlags.Nullable
				End If

				MyBase.NotifyPropChange(PropertyIds.Nullable, Nothing)
			End If
		End Set
	End Property

	Protected Function ShouldSerializeNullable() As Boolean
		' Automatic is the default, and it defers nullability to the data source as IsNullable
		' shows.
		Return Not (Me._nullable = Infragistics.Win.UltraWinGrid.Nullable.Automatic)
	End Function

	<EditorBrowsable(EditorBrowsableState.Advanced)> _
	Public Sub ResetNullable()
		Me.Nullable = Infragistics.Win.UltraWinGrid.Nullable.Automatic
	End Sub

#End Region ' Nullable property

#Region "NullText property"

	<Browsable(False)> _
	<DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
	Public ReadOnly Property NullTextResolved() As String
		Get
			' The chain runs column, band override, layout override, then String.Empty. For
			' example, a column NullText of Nothing with a band override of "(none)" gives
			' "(none)", while a column NullText of "" gives "" and hides both overrides.
			If Me._nullText IsNot Nothing Then
				Return Me._nullText
			End If

			' A column not attached to a band cannot reach any override, so it resolves to
			' String.Empty.
			If Me._band Is Nothing Then
				Return String.Empty
			End If

			If Me._band.HasOverride AndAlso Me._band.Override.NullText IsNot Nothing Then
				Return Me._band.Override.NullText
			End If

			If Me.Layout Is Nothing Then
				Return String.Empty
			End If

			If Me.Layout.HasOverride AndAlso Me.Layout.Override.NullText IsNot Nothing Then
				Return Me.Layout.Override.NullText
			End If

			Return String.Empty
		End Get
	End Property

	<Localizable(True)> _
	<Infragistics.Shared.LocalizedDescription("LD_AppearanceCache_P_NullText")> _
	<Infragistics.Shared.LocalizedCategory("LC_Display")> _
	Public Property NullText() As String
		Get
			Return Me._nullText
		End Get
		Set(ByVal value As String)
			If Not String.Equals(Me._nullText, value) Then
				Me._nullText = value
				MyBase.NotifyPropChange(PropertyIds.NullText)
			End If
		End Set
	End Property

	Protected Function ShouldSerializeNullText() As Boolean
		Return Not (Me._nullText Is Nothing)
	End Function

	Public Sub ResetNullText()
		Me.NullText = Nothing
	End Sub

#End Region ' NullText property

#Region "Mask parsing"

	Friend ReadOnly Property HasMask() As Boolean
		Get
			' Both Nothing and an empty string count as no mask, so ParsedMask never tries to
			' parse empty text.
			Return Me.MaskInput IsNot Nothing AndAlso Me.MaskInput.Length > 0
		End Get
	End Property

	Friend ReadOnly Property ParsedMask() As UltraWinMaskedEdit.ParsedMask
		Get
			If Me.HasMask Then
				' The mask is parsed once and cached; MaskInput's setter clears the cache so that
				' a new mask is reparsed.
				If Me._parsedMask Is Nothing Then
					Me._parsedMask = New UltraWinMaskedEdit.ParsedMask(Me.MaskInput)
				End If

				Return Me._parsedMask
			End If

			Return Nothing
		End Get
	End Property

	Friend Sub ClearCachedParsedMask()
		Me._parsedMask = Nothing
	End Sub

	Friend Function FormatWithMaskMode(ByVal text As String, ByVal maskMode As UltraWinMaskedEdit.MaskMode) As String
		' Masking is skipped when multi-line cells resolve to True, and also when no mask is set;
		' in both cases the text is returned unchanged.
		If DefaultableBoolean.True <> Me.CellMultiLineResolved AndAlso Me.HasMask AndAlso Me.ParsedMask IsNot Nothing AndAlso Me._parsedMask IsNot Nothing Then
			Dim matchedCount As Integer = 0
			' ApplyMask reports through matchedCount how many input characters it matched, using
			' the column's prompt and pad characters.
			Dim maskedText As String = Me.ParsedMask.ApplyMask(text, maskMode, Me.PromptChar, Me.PadChar, matchedCount)

			' The masked result is used only when every input character matched. For example, if
			' matchedCount is 2 for a 3-character text, the original text is returned instead of a
			' partly masked one.
			If matchedCount = text.Length Then
				Return maskedText
			End If
		End If

		Return text
	End Function

#End Region ' Mask parsing

#Region "PromptChar and PadChar properties"

	<Infragistics.Shared.LocalizedDescription("LD_AppearanceCache_P_PromptChar")> _
	<Infragistics.Shared.LocalizedCategory("LC_Mask")> _
	Public Property PromptChar() As Char
		Get
			Return Me._promptChar
		End Get
		Set(ByVal value As Char)
			If Me._promptChar <> value Then
				' A NUL character is stored as a space, so the prompt character is never ChrW(0).
				If value = ChrW(0) Then
					value = " "c
				End If

				Me._promptChar = value
				MyBase.NotifyPropChange(PropertyIds.PromptChar, Nothing)
			End If
		End Set
	End Property

	<Infragistics.Shared.LocalizedDescription("LD_AppearanceCache_P_PadChar")> _
	<Infragistics.Shared.LocalizedCategory("LC_Mask")> _
	Public Property PadChar() As Char
		Get
			Return Me._padChar
		End Get
		Set(ByVal value As Char)
			If Me._padChar <> value Then
				' As with PromptChar, a NUL pad character is stored as a space.
				If value = ChrW(0) Then
					value = " "c
				End If

				Me._padChar = value
				MyBase.NotifyPropChange(PropertyIds.PadChar, Nothing)
			End If
		End Set
	End Property

	Protected Function ShouldSerializePromptChar() As Boolean
		' The defaults are "_" for the prompt character and a space for the pad character, and the
		' matching Reset methods restore them.
		Return Not (Me._promptChar = "_"c)
	End Function

	<EditorBrowsable(EditorBrowsableState.Advanced)> _
	Public Sub ResetPromptChar()
		Me.PromptChar = "_"c
	End Sub

	Protected Function ShouldSerializePadChar() As Boolean
		Return Not (Me._padChar = " "c)
	End Function

	<EditorBrowsable(EditorBrowsableState.Advanced)> _
	Public Sub ResetPadChar()
		Me.PadChar = " "c
	End Sub

#End Region ' PromptChar and PadChar properties

#Region "Sorting and grouping"

	<Browsable(False)> _
	<DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
	Public Property GroupByEvaluator() As IGroupByEvaluator
		Get
			Return Me._groupByEvaluator
		End Get
		Set(ByVal value As IGroupByEvaluator)
			If Me._groupByEvaluator IsNot value Then
				Me._groupByEvaluator = value
			End If

			' Whenever this column is a group-by column, both the band's group-by hierarchy
			' version and its sort version are bumped on every assignment, including one that
			' assigns the evaluator already held, so the cached groupings and orderings are
			' rebuilt.
			If Me.IsGroupByColumn Then
				Me._band.BumpGroupByHierarchyVersion()
				Me._band.SortedColumns.BumpSortVersion()
			End If
		End Set
	End Property

	<DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
	<Browsable(False)> _
	Public Property GroupByComparer() As System.Collections.IComparer
		Get
			Return Me._groupByComparer
		End Get
		Set(ByVal value As System.Collections.IComparer)
			If Me._groupByComparer IsNot value Then
				Me._groupByComparer = value

				' The sort version is bumped only on a real change and only when this column is
				' grouped and the band already has sorted columns.
				If Me.Band IsNot Nothing AndAlso Me.IsGroupByColumn AndAlso Me.Band.HasSortedColumns Then
					Me.Band.SortedColumns.BumpSortVersion()
				End If
			End If
		End Set
	End Property

	<Browsable(False)> _
	<DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
	Public Property SortComparer() As System.Collections.IComparer
		Get
			Return Me.comparer
		End Get
		Set(ByVal value As System.Collections.IComparer)
			If Me.comparer IsNot value Then
				Me.comparer = value
			End If

			' The sort version is bumped on every assignment, even an unchanged one, when the
			' column's Key is among the band's sorted columns, so cached sort results are
			' discarded.
			If Me._band.SortedColumns.Exists(Me.Key) Then
				Me._band.SortedColumns.BumpSortVersion()
			End If
		End Set
	End Property

#End Region ' Sorting and grouping

End Class
