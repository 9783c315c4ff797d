' Rebuilds a grid column from a SerializationInfo bag and declares a few backing fields with their
' starting values. The deserialization constructor first resets the column, drops its band
' reference, then walks the serialized entries once, matching each by name. Some values go through
' property setters so their set logic runs, while others are written straight into backing fields.
' Several names feed the same state (Case and CharacterCasing, FieldLen and MaxLength, MinDate and
' MinValue, MaxDate and MaxValue, DataType and DataType2), so whichever is enumerated later wins.
' There is no Case Else, so any entry name not listed is skipped without error.
#Region " Imports "

Imports System.ComponentModel
Imports Infragistics.Shared
Imports Infragistics.Shared.Serialization
Imports Infragistics.Win.UltraWinMaskedEdit
Imports Infragistics.Win
Imports System.Drawing.Design

Imports System.Runtime.Serialization
Imports System.Security.Permissions

#End Region

Partial Public Class UltraGridColumn

#Region " Private Variables "

	''' <summary>
	''' Column data type, starting as String; the constructor replaces it from DataType or DataType2
	''' entries only while the column is not bound.
	''' </summary>
	Friend _dataType As Type = GetType(String)

	''' <summary>
	''' Prompt character, starting as an underscore; a PromptChar entry overwrites it through the
	''' PromptChar setter.
	''' </summary>
	Friend _promptChar As Char = "_"c

	''' <summary>
	''' Column span, declared as Int16 so it matches the Short that the ColSpan entry is read as.
	''' </summary>
	Friend _colSpan As Int16 = 1

	''' <summary>
	''' No serialized entry in this constructor assigns this field.
	''' </summary>
	Friend _sortIndex As Integer = -1

	''' <summary>
	''' Starts with no flags; the XsdSuppliedConstraints entry passes this field as the current
	''' value and stores the result through the property setter.
	''' </summary>
	Friend _xsdSuppliedConstraints As XsdConstraintFlags = XsdConstraintFlags.None

	''' <summary>
	''' Starts at the Default member; the GroupByMode entry passes this field as the current value
	''' and stores the result through the GroupByMode setter.
	''' </summary>
	Friend _groupByMode As GroupByMode = Infragistics.Win.UltraWinGrid.GroupByMode.Default

#End Region

#Region "Constructor"

	' Serialization constructor required when implementing the ISerializable interface.
	'
	Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)

		' Reset runs before any entry is read, so every setting absent from the stream keeps its
		' reset value and entries only override what they name.
		Me.Reset()

		' The band is not deserialized.
		'
		Me._band = Nothing

		' When deserializing, use the property setters where the code within the
		' set block needs to run; otherwise set the underlying variables directly.
		' 
		Dim enumerator As System.Runtime.Serialization.SerializationInfoEnumerator = info.GetEnumerator()

		' Entries are handled in the order the SerializationInfo yields them, which matters
		' wherever two names write the same state or one check reads state another entry sets.
		While enumerator.MoveNext()

			' Each case passes DeserializeProperty the entry, the type to read and a third
			' argument that is usually the column's current value, or Nothing for holders, then
			' casts the result.
			Dim entry As SerializationEntry = enumerator.Current
			Select Case entry.Name

				Case "SortIndicator"
					' Written to the field directly, so no setter logic runs for the sort
					' indicator.
					_sortIndicator = CType(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(SortIndicator), _sortIndicator), SortIndicator)
					Exit Select
				Case "CellAppearanceHolder"
					' Appearance holders pass Nothing as the third argument instead of an existing
					' holder and are assigned to their fields without a setter.
					cellAppearanceHolder = CType(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(AppearanceHolder), Nothing), AppearanceHolder)
					Exit Select
				Case "CellButtonAppearanceHolder"
					cellButtonAppearanceHolder = CType(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(AppearanceHolder), Nothing), AppearanceHolder)
					Exit Select
				Case "Format" ' nullable<string>
					_format = CType(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(String), _format), String)
					Exit Select
				Case "CellActivation"
					Me.CellActivation = CType(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(Activation), Me.CellActivation), Activation)
					Exit Select
				Case "AutoEdit"
					Me.AutoEdit = CType(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(Boolean), Me.AutoEdit), Boolean)
					Exit Select
				Case "AutoSizeEdit"
					Me.AutoSizeEdit = CType(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(DefaultableBoolean), Me.AutoSizeEdit), Infragistics.Win.DefaultableBoolean)
					Exit Select
				Case "ButtonDisplayStyle"
					Me.ButtonDisplayStyle = CType(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(ButtonDisplayStyle), Me.ButtonDisplayStyle), ButtonDisplayStyle)
					Exit Select
				Case "Case"
					' The entry is read as the [Case] enum, with the current casing converted to
					' [Case] for the third argument, and the result is converted back, so both
					' this entry and CharacterCasing end up in _characterCasing.
					Dim deserializedCase As [Case] = CType(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType([Case]), GridUtils.CharacterCasingToCase(_characterCasing)), [Case])
					_characterCasing = GridUtils.CaseToCharacterCasing(deserializedCase)
					Exit Select
				Case "CharacterCasing"
					_characterCasing = CType(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(System.Windows.Forms.CharacterCasing), _characterCasing), System.Windows.Forms.CharacterCasing)
					Exit Select
				Case "CellMultiLine"
					Me.CellMultiLine = CType(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(DefaultableBoolean), Me.CellMultiLine), Infragistics.Win.DefaultableBoolean)
					Exit Select
				Case "ColSpan"
					' Read as Short to match the Int16 field, then stored through the ColSpan
					' setter.
					Me.ColSpan = CType(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(Short), Me.ColSpan), Short)
					Exit Select
				Case "DataType"
					Dim dataTypeString As String = CType(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(String), Nothing), String)
					' The check uses IsBound as it stands when this entry is reached, so an
					' IsBound entry enumerated afterwards does not undo an assignment already made
					' here.
					If dataTypeString IsNot Nothing AndAlso IsBound = False Then
						' Type.GetType with only a name returns Nothing, without throwing, when
						' the name cannot be resolved.
						_dataType = System.Type.GetType(dataTypeString)

						' Data types serialized by an older version may not resolve
						' as strong named types.
						'
						If _dataType Is Nothing Then
							' Only these three System.Drawing names, matched exactly, get a
							' fallback; any other unresolved name leaves _dataType as Nothing
							' rather than the String it started with.
							If "System.Drawing.Color" = dataTypeString Then
								_dataType = GetType(System.Drawing.Color)
							ElseIf "System.Drawing.Image" = dataTypeString Then
								_dataType = GetType(System.Drawing.Image)
							ElseIf "System.Drawing.Bitmap" = dataTypeString Then
								_dataType = GetType(System.Drawing.Bitmap)
							End If
						End If
					End If
					Exit Select

				Case "DataType2"
					' This entry carries a Type object rather than a name, and the current
					' _dataType is passed as the third argument.
					Dim dataType2 As System.Type = CType(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(System.Type), _dataType), System.Type)
					' A Nothing result or a bound column leaves the previous data type in place.
					If Not dataType2 Is Nothing AndAlso IsBound = False Then
						_dataType = dataType2
					End If
					Exit Select
				Case "FieldLen"
					' FieldLen and MaxLength both go through the MaxLength setter, so whichever
					' comes later sets the final length.
					Me.MaxLength = CType(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(System.Int32), Me.MaxLength), Int32)
					Exit Select
				Case "MaxLength"
					Me.MaxLength = CType(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(System.Int32), Me.MaxLength), Int32)
					Exit Select
				Case "Header" ' ColumnHeader
					' The header object is assigned straight to the field; no setter runs for it.
					_header = CType(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(ColumnHeader), Nothing), ColumnHeader)
					Exit Select
				Case "Hidden"
					Me.Hidden = CType(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(Boolean), Me.Hidden), Boolean)
					Exit Select
				Case "HiddenWhenGroupBy"
					Me.HiddenWhenGroupBy = CType(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(DefaultableBoolean), Me.HiddenWhenGroupBy), Infragistics.Win.DefaultableBoolean)
					Exit Select
				Case "Key"
					Me.Key = CType(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(String), Me.Key), String)
					Exit Select
				Case "Level"
					' Level is written to the field directly.
					_level = CType(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(Int32), _level), Int32)
					Exit Select

				Case "LockedWidth"
					Me.LockedWidth = CType(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(Boolean), Me.LockedWidth), Boolean)
					Exit Select
				Case "MaskClipMode"
					Me.MaskClipMode = CType(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(Infragistics.Win.UltraWinMaskedEdit.MaskMode), Me.MaskClipMode), Infragistics.Win.UltraWinMaskedEdit.MaskMode)
					Exit Select

				Case "MaskDataMode"
					Me.MaskDataMode = CType(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(Infragistics.Win.UltraWinMaskedEdit.MaskMode), Me.MaskDataMode), Infragistics.Win.UltraWinMaskedEdit.MaskMode)
					Exit Select

				Case "MaskDisplayMode"
					Me.MaskDisplayMode = CType(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(Infragistics.Win.UltraWinMaskedEdit.MaskMode), Me.MaskDisplayMode), Infragistics.Win.UltraWinMaskedEdit.MaskMode)
					Exit Select

				Case "MaskInput" ' nullable<string>
					Me.MaskInput = CType(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(String), Me.MaskInput), String)
					Exit Select
				Case "MaxDate"
					' DeserializeObjectProperty takes only the entry, with no target type or
					' current value; MaxDate and the later MaxValue case both land in the MaxValue
					' setter.
					Me.MaxValue = Infragistics.Shared.Serialization.Utils.DeserializeObjectProperty(entry)
					Exit Select
				Case "MinWidth" ' int
					Me.MinWidth = CType(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(Int32), Me.MinWidth), Int32)
					Exit Select
				Case "MaxWidth" ' int
					Me.MaxWidth = CType(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(Int32), Me.MaxWidth), Int32)
					Exit Select
				Case "MinDate" ' object
					' MinDate and the MinValue case both go through the MinValue setter, so the
					' later entry wins.
					Me.MinValue = Infragistics.Shared.Serialization.Utils.DeserializeObjectProperty(entry)
					Exit Select
				Case "Nullable"
					Me.Nullable = CType(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(Nullable), Me.Nullable), Nullable)
					Exit Select
				Case "PromptChar" ' char
					Me.PromptChar = CType(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(Char), Me.PromptChar), Char)
					Exit Select
				Case "PadChar"
					Me.PadChar = CType(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(Char), Me.PadChar), Char)
					Exit Select
				Case "ProportionalResize"
					Me.ProportionalResize = CType(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(Boolean), Me.ProportionalResize), Boolean)
					Exit Select
				Case "Style"
					Me.Style = CType(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(ColumnStyle), Me.Style), ColumnStyle)
					Exit Select
				Case "TabStop"
					' TabStop bypasses any setter and writes the field.
					_tabStop = CType(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(Boolean), Me._tabStop), Boolean)
					Exit Select
				Case "Tag" ' object
					' The Tag entry is handed to the base class rather than decoded here.
					MyBase.DeserializeTag(entry)
					Exit Select
				Case "ValueList"
					' The value list object goes through the ValueList setter, with Nothing as the
					' third argument.
					Me.ValueList = CType(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(Infragistics.Win.ValueList), Nothing), Infragistics.Win.ValueList)
					Exit Select
				Case "ValueListControl"
					' Only the control name and list id are stored; no lookup of a control or list
					' takes place in this constructor.
					valueListControlName = CType(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(String), valueListControlName), String)
					Exit Select
				Case "ValueListId"
					valueListId = CType(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(Integer), valueListId), Integer)
					Exit Select
				Case "VertScrollBar"
					Me.VertScrollBar = CType(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(Boolean), Me.VertScrollBar), Boolean)
					Exit Select
				Case "Width"
					Me.Width = CType(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(Int32), Me.Width), Int32)
					Exit Select

				Case "AllowGroupBy"
					_allowGroupBy = CType(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(DefaultableBoolean), _allowGroupBy), Infragistics.Win.DefaultableBoolean)
					Exit Select

				Case "UnboundRelativePosition"
					_unboundRelativePosition = CType(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(Int32), _unboundRelativePosition), Int32)
					Exit Select

				Case "IsBound"
					' Sets the bound flag that the DataType and DataType2 cases test through
					' IsBound.
					bound = CType(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(Boolean), bound), Boolean)
					Exit Select

					' MaskLiteralsAppearance.
					'
				Case "MaskListeralsAppearanceHolder"
					' The entry name must match the key exactly as spelled in this case; any other
					' spelling falls through and is skipped.
					maskLiteralsAppearanceHolder = CType(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(AppearanceHolder), Nothing), AppearanceHolder)
					Exit Select

				Case "MinValue"
					Me.MinValue = Infragistics.Shared.Serialization.Utils.DeserializeObjectProperty(entry)
					Exit Select

				Case "MaxValue"
					Me.MaxValue = Infragistics.Shared.Serialization.Utils.DeserializeObjectProperty(entry)
					Exit Select


				Case "AllowRowFiltering"
					_allowRowFiltering = CType(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(DefaultableBoolean), _allowRowFiltering), Infragistics.Win.DefaultableBoolean)
					Exit Select

				Case "AllowRowSummaries"
					_allowRowSummaries = CType(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(AllowRowSummaries), _allowRowSummaries), Infragistics.Win.UltraWinGrid.AllowRowSummaries)
					Exit Select

				Case "EditorControlName"
					' Only the editor control's name is kept here, as a string.
					editorControlName = CType(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(String), editorControlName), String)
					Exit Select

				Case "RowLayoutColumnInfo"
					' The row layout info object is assigned to the field with Nothing as the
					' third argument.
					_rowLayoutColumnInfo = CType(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(RowLayoutColumnInfo), Nothing), Infragistics.Win.UltraWinGrid.RowLayoutColumnInfo)
					Exit Select

				Case "AutoSizeMode"
					_autoSizeMode = CType(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(ColumnAutoSizeMode), _autoSizeMode), Infragistics.Win.UltraWinGrid.ColumnAutoSizeMode)
					Exit Select

				Case "NullText"
					_nullText = CType(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(String), _nullText), String)
					Exit Select

				Case "CellDisplayStyle"
					_cellDisplayStyle = CType(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(CellDisplayStyle), _cellDisplayStyle), Infragistics.Win.UltraWinGrid.CellDisplayStyle)
					Exit Select

				Case "DefaultCellValue"
					' The DefaultCellValue entry is stored in defaultAddRowCellValue, read as an
					' untyped object.
					defaultAddRowCellValue = Infragistics.Shared.Serialization.Utils.DeserializeObjectProperty(entry)
					Exit Select

				Case "UseEditorMaskSettings"
					_useEditorMaskSettings = CType(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(Boolean), _useEditorMaskSettings), Boolean)
					Exit Select

				Case "ShowInkButton"
					' Uses the setter but passes the backing field, not the property, as the
					' current value.
					Me.ShowInkButton = CType(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(ShowInkButton), _showInkButton), Infragistics.Win.UltraWinGrid.ShowInkButton)
					Exit Select

				Case "ShowCalculatingText"
					' Same pattern as ShowInkButton: setter for the store, backing field as the
					' third argument.
					Me.ShowCalculatingText = CType(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(DefaultableBoolean), _showCalculatingText), DefaultableBoolean)
					Exit Select

				Case "FormulaErrorAppearance"
					formulaErrorAppearanceHolder = CType(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(AppearanceHolder), Nothing), AppearanceHolder)
					Exit Select
				Case "Formula"
					' Goes through the Formula setter so its set logic runs on the restored text.
					Me.Formula = CType(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(String), Me.Formula), String)
					Exit Select
				Case "FormulaErrorValue"
					' The formula error value is restored as an untyped object straight into its
					' field.
					_formulaErrorValue = Infragistics.Shared.Serialization.Utils.DeserializeObjectProperty(entry)
					Exit Select

				Case "MergedCellContentArea"
					' The merged cell settings in the following cases are written to their fields,
					' each passing its own field as the third argument.
					_mergedCellContentArea = CType(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(MergedCellContentArea), _mergedCellContentArea), MergedCellContentArea)
					Exit Select

				Case "MergedCellStyle"
					_mergedCellStyle = CType(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(MergedCellStyle), _mergedCellStyle), MergedCellStyle)
					Exit Select

				Case "MergedCellEvaluationType"
					_mergedCellEvaluationType = CType(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(MergedCellEvaluationType), _mergedCellEvaluationType), MergedCellEvaluationType)
					Exit Select

				Case "MergedCellAppearance"
					mergedCellAppearanceHolder = CType(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(AppearanceHolder), Nothing), AppearanceHolder)
					Exit Select

				Case "SupportDataErrorInfo"
					_supportDataErrorInfo = CType(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(DefaultableBoolean), _supportDataErrorInfo), DefaultableBoolean)
					Exit Select

				Case "FilterEvaluationTrigger"
					' The filter settings in this group go directly into backing fields, each
					' passing its current field value as the third argument.
					_filterEvaluationTrigger = CType(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(FilterEvaluationTrigger), _filterEvaluationTrigger), FilterEvaluationTrigger)
					Exit Select

				Case "FilterOperandStyle"
					_filterOperandStyle = CType(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(FilterOperandStyle), _filterOperandStyle), FilterOperandStyle)
					Exit Select

				Case "FilterOperatorDefaultValue"
					_filterOperatorDefaultValue = CType(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(FilterOperatorDefaultValue), _filterOperatorDefaultValue), FilterOperatorDefaultValue)
					Exit Select

				Case "FilterOperatorDropDownItems"
					_filterOperatorDropDownItems = CType(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(FilterOperatorDropDownItems), _filterOperatorDropDownItems), FilterOperatorDropDownItems)
					Exit Select

				Case "FilterOperatorLocation"
					_filterOperatorLocation = CType(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(FilterOperatorLocation), _filterOperatorLocation), FilterOperatorLocation)
					Exit Select

				Case "FilterCellAppearance"
					filterCellAppearanceHolder = CType(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(AppearanceHolder), Nothing), AppearanceHolder)
					Exit Select

				Case "FilterOperatorAppearance"
					filterOperatorAppearanceHolder = CType(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(AppearanceHolder), Nothing), AppearanceHolder)
					Exit Select

				Case "FilterComparisonType"
					_filterComparisonType = CType(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(FilterComparisonType), _filterComparisonType), FilterComparisonType)
					Exit Select

				Case "FilterClearButtonVisible"
					_filterClearButtonVisible = CType(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(DefaultableBoolean), Me._filterClearButtonVisible), DefaultableBoolean)
					Exit Select

				Case "MinLength"
					' Unlike the other cases, -1 is passed as the third argument instead of the
					' current MinLength.
					Me.MinLength = CType(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(System.Int32), -1), System.Int32)
					Exit Select

				Case "MaxValueExclusive"
					' The exclusive bounds are untyped objects, set through their property
					' setters.
					Me.MaxValueExclusive = Infragistics.Shared.Serialization.Utils.DeserializeObjectProperty(entry)
					Exit Select

				Case "MinValueExclusive"
					Me.MinValueExclusive = Infragistics.Shared.Serialization.Utils.DeserializeObjectProperty(entry)
					Exit Select

				Case "RegexPattern" ' nullable<string>
					' TryCast yields Nothing for a result that is not a String instead of
					' throwing, as CType would for an unrelated reference type.
					Me.RegexPattern = TryCast(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(System.String), Nothing), String)
					Exit Select

				Case "XsdSuppliedConstraints"
					Me.XsdSuppliedConstraints = CType(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(XsdConstraintFlags), _xsdSuppliedConstraints), XsdConstraintFlags)
					Exit Select

				Case "GroupByMode"
					Me.GroupByMode = CType(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(GroupByMode), _groupByMode), GroupByMode)
					Exit Select

				Case "SortComparisonType"
					' Visual Basic cases never fall through, so this last case behaves the same
					' without an Exit Select.
					Me.SortComparisonType = CType(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(SortComparisonType), _sortComparisonType), Infragistics.Win.UltraWinGrid.SortComparisonType)

			End Select
		End While

	End Sub

#End Region

End Class
