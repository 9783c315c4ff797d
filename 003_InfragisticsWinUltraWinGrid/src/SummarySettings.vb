' Describes one summary of a grid band: what it computes (a built-in aggregate over a source
' column, a custom calculator, or a formula), which column it is anchored to, which areas show it,
' and its appearances and format text. Setters that change the computed value bump a private
' calculation version and notify the calc manager, and setters generally raise a property-change
' notification through the base class. Column references are persisted as SerializedColumnID
' values plus a band key and index, and OnDeserializationComplete turns them back into live
' columns once the owning collection and layout exist. Formula text lives in a lazily created
' FormulaHolder that ties the summary into the calc network. Nested classes supply design-time
' code generation and a column picker.
#Region "Namespace imports"

Imports Infragistics.Win.CalcEngine
Imports System.ComponentModel
Imports Infragistics.Shared
Imports Infragistics.Shared.Serialization
Imports Infragistics.Win
Imports System.Runtime.InteropServices
Imports System.Runtime.Serialization
Imports System.Text

#End Region ' Namespace imports

#Region "SummarySettings Class"

''' <summary>
''' Class that represents a summary.
''' </summary>
''' <remarks>
''' <seealso cref="UltraGridBand.Summaries"/>
''' </remarks>
''' 
<Serializable()> _
<TypeConverter(GetType(SummarySettings.SummarySettingsConverter))> _
Public Class SummarySettings
    Inherits KeyedSubObjectBase
    Implements ISerializable, IFormulaProvider

    ''' <summary>
    ''' Selects the calculation. Formula needs no source column and Custom needs a calculator, rules
    ''' that Initialize enforces on entry and IsValid checks later.
    ''' </summary>
    Private _summaryType As SummaryType

    ''' <summary>
    ''' Owning collection. Band, Layout and the calc-manager lookups all go through it, so until
    ''' Initialize sets it they resolve to Nothing.
    ''' </summary>
    Private _parentCollection As SummarySettingsCollection = Nothing

    ''' <summary>
    ''' Created lazily by the Appearance getter or setter, so HasAppearance can answer without
    ''' allocating a holder.
    ''' </summary>
    Private appearanceHolder As AppearanceHolder = Nothing
    ''' <summary>
    ''' Created lazily by GroupBySummaryValueAppearance in the same way as the main appearance
    ''' holder.
    ''' </summary>
    Private groupBySummaryValueAppearanceHolder As AppearanceHolder = Nothing

    ''' <summary>
    ''' Live source column, set by Initialize, the SourceColumn setter or OnDeserializationComplete;
    ''' the first two require it to lie in the owning band or one of its descendants.
    ''' </summary>
    Private _sourceColumn As UltraGridColumn = Nothing

    Private _customSummaryCalculator As ICustomSummaryCalculator = Nothing
    ''' <summary>
    ''' Nothing or empty means no custom format, and DisplayFormatResolved then builds a default of
    ''' the form "&lt;type name&gt; = {0}".
    ''' </summary>
    Private _displayFormat As String = Nothing
    ''' <summary>
    ''' The field default anchors the summary to a column; the parameterless constructor replaces it
    ''' with Left.
    ''' </summary>
    Private _summaryPosition As SummaryPosition = Infragistics.Win.UltraWinGrid.SummaryPosition.UseSummaryPositionColumn
    Private _summaryPositionColumn As UltraGridColumn = Nothing
    ''' <summary>
    ''' Kept between 1 and 9 by the Lines setter; 1 is the default and is left out of serialization.
    ''' </summary>
    Private _lines As Integer = 1

    ''' <summary>
    ''' Only ever incremented, by BumpSummaryCalculationsVersion, and exposed read-only through
    ''' SummaryCalculationsVersion.
    ''' </summary>
    Private _summaryCalculationsVersion As Integer = 0

    ' following 2 variables are to hold serialized positions of the source 
    ' column and summary position column. These would be resolved when the
    ' UltraGrid is deserialized in the OnEndInit method. 
    ' 
    Private serializedSourceColumnId As SerializedColumnID = Nothing
    Private serializedSummaryPositionColumnId As SerializedColumnID = Nothing
    ''' <summary>
    ''' Band key of the source column as it was constructed or loaded; OnDeserializationComplete
    ''' looks the band up by this key first.
    ''' </summary>
    Private serializedSourceColumnBandKey As String = Nothing
    ''' <summary>
    ''' Fallback band position used only when the key lookup fails; -1 means none was recorded and
    ''' the fallback is skipped.
    ''' </summary>
    Private serializedSourceColumnBandIndex As Integer = -1

    ' Holds the formula related info, not serialized.
    '
    Private _formulaHolder As FormulaHolder = Nothing

    ''' <summary>
    ''' Default defers to the band override and then the layout override in
    ''' ShowCalculatingTextResolved.
    ''' </summary>
    Private _showCalculatingText As DefaultableBoolean = DefaultableBoolean.Default

    ''' <summary>
    ''' SummaryDisplayArea determines which area(s) the summaries are displayed in
    ''' </summary>
    Private _summaryDisplayArea As SummaryDisplayAreas = SummaryDisplayAreas.Default

    ''' <summary>
    ''' [For Internal use only. Intended for J++ usage in IDE only - users should use the default constructor] 
    ''' Creates a new instance of <see cref="SummarySettings"/>.  SummarySettings represent the summary information for a column or ultraGridColumn.
    ''' </summary>
    ''' <param name="key">Key of the summary</param>
    ''' <param name="summaryType">Summary type. Cannot be Summary (implying a formula-based summary).</param>
    ''' <param name="formula">Formula</param>
    ''' <param name="sourceColumnKey">Key of the source column (used in non-formula/summary computations).</param>
    ''' <param name="sourceColumnRelativeIndex">Comes into play if source column key is not specified or is empty.</param>
    ''' <param name="isSourceColumnBound">Flag used in concert with the relative index.</param>
    ''' <param name="sourceColumnBandKey">Band of the source column.</param>
    ''' <param name="sourceColumnBandIndex">Index of the band of the source column (used as a backup in case the band key lookup fails).</param>
    ''' <overloads>Various overloads.</overloads>
    <EditorBrowsable(EditorBrowsableState.Never)> _
    Public Sub New(ByVal key As String, _
                   ByVal summaryType As SummaryType, _
                   ByVal formula As String, _
                   ByVal sourceColumnKey As String, _
                   ByVal sourceColumnRelativeIndex As Integer, _
                   ByVal isSourceColumnBound As Boolean, _
                   ByVal sourceColumnBandKey As String, _
                   ByVal sourceColumnBandIndex As Integer, _
                   ByVal summaryPosition As SummaryPosition, _
                   ByVal summaryPositionColumnKey As String, _
                   ByVal summaryPositionColumnRelativeIndex As Integer, _
                   ByVal isSummaryPositionColumnBound As Boolean)

        ' Only the key goes to the base; every other argument is kept as unresolved data, because
        ' no band exists yet to turn keys into columns.
        MyBase.New(key)

        Me._summaryType = summaryType

        ' set formula before source column otherwise it wont exist to bump
        '
        Me.Formula = formula

        ' create a serialized column id if the source column key and relative 
        ' index are valid
        '
        Me.serializedSourceColumnId = If _
                ( _
                    (sourceColumnKey IsNot Nothing AndAlso sourceColumnKey.Length > 0) OrElse sourceColumnRelativeIndex >= 0, _
                    New SerializedColumnID(sourceColumnRelativeIndex, isSourceColumnBound, sourceColumnKey), _
                    Nothing _
                )

        ' The band key and index are stored even when no source ID was built, but
        ' OnDeserializationComplete uses them only when both the band key and the ID are present.
        Me.serializedSourceColumnBandIndex = sourceColumnBandIndex
        Me.serializedSourceColumnBandKey = sourceColumnBandKey
        Me._summaryPosition = summaryPosition

        ' create a serialized column id if the summary position column key and 
        ' relative index are valid
        '
        Me.serializedSummaryPositionColumnId = If _
                ( _
                    (summaryPositionColumnKey IsNot Nothing AndAlso summaryPositionColumnKey.Length > 0) OrElse summaryPositionColumnRelativeIndex >= 0, _
                    New SerializedColumnID(summaryPositionColumnRelativeIndex, isSummaryPositionColumnBound, summaryPositionColumnKey), _
                    Nothing _
                )
    End Sub

    ''' <summary>
    ''' Creates a new instance of <see cref="SummarySettings"/>.  SummarySettings represent the summary information for a column or ultraGridColumn.
    ''' </summary>
    <EditorBrowsable(EditorBrowsableState.Never)> _
    Public Sub New()
        ' Default the summary type to Formula
        ' 
        Me._summaryType = SummaryType.Formula

        ' Left rather than UseSummaryPositionColumn, so a summary built this way is free-form, and
        ' ShouldSerializeSummaryPosition reports the position as non-default.
        Me._summaryPosition = Infragistics.Win.UltraWinGrid.SummaryPosition.Left
    End Sub

    ' Moved from inside New to support inline initialization
    ' of summary collection
    '
    Friend Sub New(ByVal key As String, _
                   ByVal parentCollection As SummarySettingsCollection, _
                   ByVal summaryType As SummaryType, _
                   ByVal customSummaryCalculator As ICustomSummaryCalculator, _
                   ByVal sourceColumn As UltraGridColumn, _
                   ByVal summaryPosition As SummaryPosition, _
                   ByVal summaryPositionColumn As UltraGridColumn, _
                   ByVal formula As String)
        MyBase.New(key)

        ' All argument checks live in Initialize, which throws before any field is written.
        Me.Initialize(parentCollection, summaryType, customSummaryCalculator, sourceColumn, summaryPosition, summaryPositionColumn, formula)
    End Sub

    ''' <summary>
    ''' Deserialization constructor. Used for de-serializing the object.
    ''' </summary>
    Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        ' Walks the entries actually present instead of asking for known names, so absent entries
        ' keep their field defaults and unrecognised names are skipped.
        For Each entry As SerializationEntry In info
            Select Case entry.Name
                Case "Tag"
                    DeserializeTag(entry)
                Case "Key"
                    Me.Key = DirectCast(Utils.DeserializeProperty(entry, GetType(System.String), Me.Key), String)
                Case "Hidden"
                    ' Applied through HiddenNoWarns, which rewrites _summaryDisplayArea; a
                    ' SummaryDisplayArea entry read later in the loop overwrites whatever this
                    ' produced.
                    Me.HiddenNoWarns = DirectCast(Utils.DeserializeProperty(entry, GetType(System.Boolean), Me.HiddenNoWarns), Boolean)
                Case "DisplayFormat"
                    Me._displayFormat = DirectCast(Utils.DeserializeProperty(entry, GetType(System.String), Me._displayFormat), String)
                Case "Lines"
                    Me._lines = DirectCast(Utils.DeserializeProperty(entry, GetType(System.Int32), Me._lines), Integer)
                Case "SummaryPosition"
                    Me._summaryPosition = DirectCast(Utils.DeserializeProperty(entry, GetType(SummaryPosition), Me._summaryPosition), SummaryPosition)
                Case "AppearanceHolder"
                    Me.appearanceHolder = DirectCast(Utils.DeserializeProperty(entry, GetType(Infragistics.Win.AppearanceHolder), Nothing), Infragistics.Win.AppearanceHolder)
                Case "SummaryType"
                    Me._summaryType = DirectCast(Utils.DeserializeProperty(entry, GetType(SummaryType), Me._summaryType), SummaryType)
                Case "SourceColumn"
                    ' Columns come back only as IDs; they are matched against live columns later,
                    ' in OnDeserializationComplete.
                    Me.serializedSourceColumnId = DirectCast(Utils.DeserializeProperty(entry, GetType(SerializedColumnID), Nothing), SerializedColumnID)
                Case "SummaryPositionColumn"
                    Me.serializedSummaryPositionColumnId = DirectCast(Utils.DeserializeProperty(entry, GetType(SerializedColumnID), Nothing), SerializedColumnID)
                Case "SourceColumnBandKey"
                    Me.serializedSourceColumnBandKey = DirectCast(Utils.DeserializeProperty(entry, GetType(System.String), Me.serializedSourceColumnBandKey), String)
                Case "SourceColumnBandIndex"
                    Me.serializedSourceColumnBandIndex = DirectCast(Utils.DeserializeProperty(entry, GetType(System.Int32), Me.serializedSourceColumnBandIndex), Integer)
                Case "DisplayInGroupBy"
                    ' A missing value falls back to True; like Hidden, the flag ends up folded
                    ' into _summaryDisplayArea.
                    Me.DisplayInGroupByNoWarns = DirectCast(Utils.DeserializeProperty(entry, GetType(System.Boolean), True), Boolean)
                Case "Formula"
                    ' Routed through the Formula property so the text is trimmed and stored in the
                    ' FormulaHolder; with no parent collection yet, Band is Nothing and no change
                    ' is announced.
                    Me.Formula = DirectCast(Utils.DeserializeProperty(entry, GetType(System.String), Me.Formula), String)
                Case "ShowCalculatingText"
                    Me._showCalculatingText = DirectCast(Utils.DeserializeProperty(entry, GetType(DefaultableBoolean), Me._showCalculatingText), DefaultableBoolean)
                Case "SummaryDisplayArea"
                    Me._summaryDisplayArea = DirectCast(Utils.DeserializeProperty(entry, GetType(SummaryDisplayAreas), Me._summaryDisplayArea), SummaryDisplayAreas)

            End Select
        Next

    End Sub

    ''' <summary>
    ''' Attaches the collection and nothing else; OnDeserializationComplete calls this before
    ''' resolving the stored column IDs itself.
    ''' </summary>
    Friend Sub Initialize(ByVal parentCollection As SummarySettingsCollection)
        Me._parentCollection = parentCollection
    End Sub

    Friend Sub Initialize(ByVal parentCollection As SummarySettingsCollection, _
                          ByVal summaryType As SummaryType, _
                          ByVal customSummaryCalculator As ICustomSummaryCalculator, _
                          ByVal sourceColumn As UltraGridColumn, _
                          ByVal summaryPosition As SummaryPosition, _
                          ByVal summaryPositionColumn As UltraGridColumn, _
                          ByVal formula As String)
        ' Every check runs before any field is assigned, so a failed call leaves the instance as
        ' it was.
        If (parentCollection Is Nothing) Then
            Throw New ArgumentNullException(SR.GetString("LE_ArgumentNullException_43"), SR.GetString("LE_ArgumentNullException_347"))
        End If

        If Not System.Enum.IsDefined(GetType(SummaryType), summaryType) Then
            Throw New System.ComponentModel.InvalidEnumArgumentException(SR.GetString("LE_ArgumentException_348"), CInt(summaryType), GetType(SummaryType))
        End If

        If Not System.Enum.IsDefined(GetType(SummaryPosition), summaryPosition) Then
            Throw New System.ComponentModel.InvalidEnumArgumentException(SR.GetString("LE_ArgumentException_349"), CInt(summaryPosition), GetType(SummaryPosition))
        End If

        ' Custom requires a calculator; the other types accept Nothing here.
        If SummaryType.Custom = summaryType AndAlso customSummaryCalculator Is Nothing Then
            Throw New ArgumentException(SR.GetString("LE_ArgumentException_350"), SR.GetString("LE_ArgumentException_351"))
        End If

        ' Only Formula summaries may omit a source column, since every other type aggregates that
        ' column's values.
        If sourceColumn Is Nothing AndAlso SummaryType.Formula <> summaryType Then
            Throw New ArgumentNullException(SR.GetString("LE_ArgumentNullException_352"), SR.GetString("LE_ArgumentNullException_103"))
        End If

        ' The source column must be in the collection's band or a descendant band; when the
        ' collection has no band yet, this check is skipped.
        If sourceColumn IsNot Nothing AndAlso _
            parentCollection.Band IsNot Nothing AndAlso _
            sourceColumn.Band IsNot parentCollection.Band AndAlso _
            Not sourceColumn.Band.IsDescendantOfBand(parentCollection.Band) Then
            Throw New ArgumentNullException(SR.GetString("LE_ArgumentNullException_352"), SR.GetString("LE_ArgumentNullException_353"))
        End If

        ' Fields are assigned directly, so no per-property notifications or version bumps happen;
        ' Formula alone goes through its setter so it is stored in the FormulaHolder.
        Me._parentCollection = parentCollection

        Me._summaryType = summaryType
        Me._customSummaryCalculator = customSummaryCalculator
        Me._sourceColumn = sourceColumn
        Me._summaryPosition = summaryPosition
        Me._summaryPositionColumn = summaryPositionColumn
        Me.Formula = formula

    End Sub

#Region "ISerializable Implementation"

    ''' <summary>
    ''' ISerializable interface.
    ''' </summary>
    ''' <param name="info">SerializationInfo instance.</param>
    ''' <param name="context">StreamingContext instance.</param>
    Private Sub GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext) Implements ISerializable.GetObjectData
        ' we need to add a serialize for the tag
        '
        MyBase.SerializeTag(info)

        ' Use the ShouldSerialize methods and serialize only if necessary.
        ' Although deserialization method for the below properties is similar,
        ' all are being deserialized if present in the serialization info,
        '
        If Me.ShouldSerializeKey() Then
            Utils.SerializeProperty(info, "Key", Me.Key)
        End If

        If Me.ShouldSerializeDisplayFormat() Then
            Utils.SerializeProperty(info, "DisplayFormat", Me.DisplayFormat)
        End If

        If Me.ShouldSerializeLines() Then
            Utils.SerializeProperty(info, "Lines", Me.Lines)
        End If

        If Me.ShouldSerializeSummaryPosition() Then
            Utils.SerializeProperty(info, "SummaryPosition", Me.SummaryPosition)
        End If

        If Me.ShouldSerializeAppearance() Then
            Utils.SerializeProperty(info, "AppearanceHolder", Me.appearanceHolder)
        End If

        If Me.ShouldSerializeFormula() Then
            Utils.SerializeProperty(info, "Formula", Me.Formula)
        End If

        If Me.ShouldSerializeShowCalculatingText() Then
            Utils.SerializeObjectProperty(info, "ShowCalculatingText", Me.ShowCalculatingText)
        End If

        If ShouldSerializeSummaryDisplayArea() Then
            Utils.SerializeObjectProperty(info, "SummaryDisplayArea", SummaryDisplayArea)
        End If

        ' Written every time, regardless of value.
        Utils.SerializeProperty(info, "SummaryType", Me.SummaryType)

        ' if we use the column (bandkey, columnkey combination) that loaded 
        ' to persist the column object, we may have already serialized the 
        ' source column and the source column band key and shouldnt bother
        ' serializing it again.
        '
        Dim serializedSourceColumn As Boolean = False

        ' Stored IDs from construction or loading take precedence over the live column; both the
        ' ID and the band key must be present for this path.
        If Not Me.serializedSourceColumnId Is Nothing AndAlso _
            Not Me.serializedSourceColumnBandKey Is Nothing Then
            Utils.SerializeProperty(info, "SourceColumn", Me.serializedSourceColumnId)
            Utils.SerializeProperty(info, "SourceColumnBandKey", Me.serializedSourceColumnBandKey)
            serializedSourceColumn = True
        End If

        ' The live column supplies the ID only when no stored one was written. The band index is
        ' recorded whenever the band can produce an ID, giving OnDeserializationComplete a
        ' fallback when the band key is not found.
        If Not Me.SourceColumn Is Nothing AndAlso _
            Not Me.SourceColumn.Band Is Nothing AndAlso _
            Not Me.SourceColumn.Band.Key Is Nothing Then

            Dim serializedCol As SerializedColumnID = SourceColumn.Band.GetSerializedColumnId(SourceColumn)

            If Not serializedCol Is Nothing Then
                If Not serializedSourceColumn Then
                    Utils.SerializeProperty(info, "SourceColumn", serializedCol)
                    Utils.SerializeProperty(info, "SourceColumnBandKey", SourceColumn.Band.Key)
                End If
                Utils.SerializeProperty(info, "SourceColumnBandIndex", SourceColumn.Band.Index)
            End If
        End If

        ' if we use the column (bandkey, columnkey combination) that loaded 
        ' to persist the column object, we may have already serialized the 
        ' source column and the source column band key and shouldnt bother
        ' serializing it again.
        '
        If Not Me.serializedSummaryPositionColumnId Is Nothing Then
            ' Same preference as the source column: a stored ID first, otherwise one computed from
            ' the live column.
            Utils.SerializeProperty(info, "SummaryPositionColumn", Me.serializedSummaryPositionColumnId)

        ElseIf Me.ShouldSerializeSummaryPositionColumn() Then
            Debug.Assert(Me.SummaryPositionColumn.Band Is Me.Band, "Summary Position Column Target Band is not the same as our collections band")

            ' Written only when the column really belongs to this summary's band and that band
            ' exists; otherwise nothing is persisted for the position column.
            If Me.SummaryPositionColumn.Band Is Me.Band AndAlso _
                Not Me.Band Is Nothing Then
                Dim serializedCol As SerializedColumnID = Me.Band.GetSerializedColumnId(Me.SummaryPositionColumn)

                If Not serializedCol Is Nothing Then
                    Utils.SerializeProperty(info, "SummaryPositionColumn", serializedCol)
                End If
            End If
        End If

    End Sub

#End Region 'ISerializable Implementation

#Region "Base Class Overrides"

    ''' <summary>
    ''' Returns the string representation for this summary.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return String.Empty
    End Function

#End Region ' Base Class Overrides

#Region "Properties"

#Region "Key"

    ''' <summary>
    ''' Returns or sets the unique key used to identify this summary.
    ''' </summary>
    ''' <remarks>
    ''' <p class="note"><b>Note:</b> the <see cref="UltraGrid"/> uses the Key in built-in formulas to reference the summary by 
    ''' using the syntax "[summary key]".</p>
    ''' </remarks>
    <LocalizedCategory("LC_Default")> _
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    <MergableProperty(False)> _
    Public Overrides Property Key() As String
        Get
            Return MyBase.Key
        End Get
        Set(ByVal Value As String)
            ' An unchanged key returns early, avoiding a needless trip out of and back into the
            ' calc network.
            If String.Equals(Value, Me.Key) Then
                Return
            End If

            ' The formula reference is taken out of the calc network while the old key is still in
            ' effect and put back once the new key is set; the remarks above note that formulas
            ' refer to summaries by key.
            Me.FormulaHolder.RemoveReferenceFromCalcNetwork()

            MyBase.Key = Value

            Me.FormulaHolder.AddReferenceToCalcNetwork()
        End Set
    End Property

#End Region ' Key

#Region "Band"
    ''' <summary>
    ''' Returns the <see cref="UltraGridBand"/> with which this instance is associated.
    ''' </summary>
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    <Browsable(False)> _
    Public ReadOnly Property Band() As UltraGridBand
        Get
            ' Nothing until a parent collection is attached, as is the case during deserialization
            ' and after the parameterless constructor.
            If Me.ParentCollection Is Nothing Then
                Return Nothing
            End If

            Return Me.ParentCollection.Band
        End Get
    End Property
#End Region

#Region "SummaryType"

    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public Property SummaryType() As SummaryType
        Get
            Return Me._summaryType
        End Get
        Set(ByVal value As SummaryType)
            ' Equal values return before validation, so only a new value is range-checked.
            If Me._summaryType = value Then
                Return
            End If

            If Not System.Enum.IsDefined(GetType(SummaryType), value) Then
                Throw New System.ComponentModel.InvalidEnumArgumentException(SR.GetString("LE_ArgumentException_348"), CInt(value), GetType(SummaryType))
            End If

            Me._summaryType = value
            ' The type changes the computed value, so the calculation version is bumped before
            ' listeners hear of the change.
            Me.BumpSummaryCalculationsVersion()

            Me.NotifyPropChange(PropertyIds.SummaryType, Nothing)
        End Set
    End Property

#End Region ' SummaryType

#Region "CustomSummaryCalculator"

    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    <Browsable(False)> _
    Public Property CustomSummaryCalculator() As ICustomSummaryCalculator
        Get
            Return Me._customSummaryCalculator
        End Get
        Set(ByVal Value As ICustomSummaryCalculator)
            If Me._customSummaryCalculator Is Value Then
                Return
            End If

            Me._customSummaryCalculator = Value
            ' Only a Custom summary uses the calculator, so swapping it on another type leaves the
            ' calculation version alone, though the change is still announced.
            If SummaryType.Custom = Me.SummaryType Then
                Me.BumpSummaryCalculationsVersion()
            End If
            Me.NotifyPropChange(PropertyIds.CustomSummaryCalculator, Nothing)
        End Set
    End Property

#End Region ' CustomSummaryCalculator

#Region "SourceColumn"

    <Editor(GetType(SummarySettings.ColumnsListUITypeEditor), GetType(System.Drawing.Design.UITypeEditor))> _
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public Property SourceColumn() As UltraGridColumn
        Get
            Return Me._sourceColumn
        End Get
        Set(ByVal Value As UltraGridColumn)
            If Me._sourceColumn Is Value Then
                Return
            End If

            ' Same band rule as Initialize; it is skipped when Band is Nothing, so a detached
            ' instance accepts any column.
            If Not Value Is Nothing AndAlso _
                Not Me.Band Is Nothing AndAlso _
                Not Value.Band Is Me.Band AndAlso _
                Not Value.Band.IsDescendantOfBand(Me.Band) Then
                Throw New ArgumentNullException(SR.GetString("LE_ArgumentNullException_352"), SR.GetString("LE_ArgumentNullException_353"))
            End If

            Me._sourceColumn = Value
            ' Changing the source column changes the computed value, hence the version bump.
            Me.BumpSummaryCalculationsVersion()
            Me.NotifyPropChange(PropertyIds.SourceColumn, Nothing)
        End Set
    End Property

#End Region ' SourceColumn

#Region "DisplayFormat"

    <RefreshProperties(RefreshProperties.All)> _
    Public Property DisplayFormat() As String
        Get
            Return Me._displayFormat
        End Get
        Set(ByVal Value As String)
            ' Format text affects only how the value is shown, so no calculation bump is made.
            If Not String.Equals(Me._displayFormat, Value) Then
                Me._displayFormat = Value

                Me.NotifyPropChange(PropertyIds.DisplayFormat, Nothing)
            End If
        End Set
    End Property

#End Region ' DisplayFormat

#Region "Lines"

    Public Property Lines() As Integer
        Get
            Return Me._lines
        End Get
        Set(ByVal Value As Integer)
            ' Accepts 1 through 9: both 0 and 10 throw before the equality check.
            If Value < 1 OrElse _
                Value >= 10 Then
                Throw New System.ArgumentOutOfRangeException(SR.GetString("LE_ArgumentOutOfRangeException_354"), Value, SR.GetString("LE_ArgumentOutOfRangeException_355"))
            End If

            If Me._lines <> Value Then
                Me._lines = Value

                Me.NotifyPropChange(PropertyIds.Lines)
            End If
        End Set
    End Property

#End Region ' Lines

#Region "DisplayInGroupBy"

    ''' <summary>
    ''' Indicates if summaries are to be displayed in 
    ''' grouped by row. 
    ''' </summary>
    ''' <remarks><p class="note"><b>Note:</b> this property has been deprecated in
    ''' favor of the <see cref="SummaryDisplayArea"/>
    ''' </p></remarks>
    <Obsolete("Hidden and DisplayInGroupBy properties have been obsoleted. Please use the SummaryDisplayArea property instead.")> _
    <EditorBrowsable(EditorBrowsableState.Never)> _
    <Browsable(False)> _
    Public Property DisplayInGroupBy() As Boolean
        Get
            ' Backed entirely by the display-area flags; there is no separate field for this
            ' property.
            Return Me.DisplayInGroupByNoWarns
        End Get
        Set(ByVal value As Boolean)
            If value = Me.DisplayInGroupByNoWarns Then
                Return
            End If

            Me.DisplayInGroupByNoWarns = value

            Me.NotifyPropChange(PropertyIds.DisplayInGroupBy, Nothing)
        End Set
    End Property

    Private Property DisplayInGroupByNoWarns() As Boolean
        Get
            ' True when InGroupByRows is among the resolved areas. Example: Default resolving to
            ' InGroupByRows Or Bottom gives True.
            Return (SummaryDisplayAreas.None <> (SummaryDisplayAreas.InGroupByRows And Me.SummaryDisplayAreaResolved))
        End Get
        Set(ByVal value As Boolean)
            If value = Me.DisplayInGroupByNoWarns Then
                Return
            End If

            ' Flips InGroupByRows in the resolved value and stores the result explicitly. Example:
            ' resolved InGroupByRows Or Bottom, set to False, stores Bottom, after which band and
            ' layout overrides no longer apply. The early return ensures Xor moves the bit in the
            ' requested direction.
            Me._summaryDisplayArea = Me.SummaryDisplayAreaResolved Xor SummaryDisplayAreas.InGroupByRows
        End Set
    End Property

#End Region ' DisplayInGroupBy

#Region "SummaryPosition"

    ''' <summary>
    ''' Indicates where summaries will be positioned
    ''' </summary>
    ''' <remarks><seealso cref="SummaryPosition"/></remarks>
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public Property SummaryPosition() As SummaryPosition
        Get
            Return Me._summaryPosition
        End Get
        Set(ByVal Value As SummaryPosition)
            ' Validation runs only for a new value; position affects layout, not the computed
            ' value, so there is no version bump.
            If Me._summaryPosition <> Value Then
                If Not System.Enum.IsDefined(GetType(SummaryPosition), Value) Then
                    Throw New System.ComponentModel.InvalidEnumArgumentException(SR.GetString("LE_ArgumentException_349"), CInt(Value), GetType(SummaryPosition))
                End If

                Me._summaryPosition = Value

                Me.NotifyPropChange(PropertyIds.SummaryPosition, Nothing)
            End If
        End Set
    End Property

#End Region ' SummaryPosition

#Region "SummaryPositionColumn"

    ''' <summary>
    ''' Returns or sets the column to which a <see cref="SummarySettings"/> is anchored.
    ''' </summary>
    ''' <remarks><seealso cref=" SummaryPosition"/></remarks>
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
           <Editor(GetType(SummarySettings.ColumnsListUITypeEditor), GetType(System.Drawing.Design.UITypeEditor))> _
    Public Property SummaryPositionColumn() As UltraGridColumn
        Get
            Return Me._summaryPositionColumn
        End Get
        Set(ByVal Value As UltraGridColumn)
            If Me._summaryPositionColumn Is Value Then
                Return
            End If

            ' A non-Nothing column must be in this band's own Columns, so columns of descendant
            ' bands are refused here, unlike with SourceColumn.
            If Not Value Is Nothing AndAlso Not Me.Band.Columns.Contains(Value) Then
                Throw New System.ArgumentException(SR.GetString("LE_ArgumentException_356"), SR.GetString("LE_ArgumentException_357"))
            End If

            Me._summaryPositionColumn = Value
            Me.NotifyPropChange(PropertyIds.SummaryPositionColumn, Nothing)
        End Set
    End Property

#End Region ' SummaryPositionColumn

#Region "Hidden"

    ''' <summary>
    ''' Determines if the Summary is hidden.
    ''' </summary>
    ''' <remarks><p class="note"><b>Note:</b> this property has been deprecated in
    ''' favor of the <see cref="SummaryDisplayArea"/>
    ''' </p></remarks>
    <Browsable(False)> _
    <EditorBrowsable(EditorBrowsableState.Never)> _
    <Obsolete("Hidden and DisplayInGroupBy properties have been obsoleted. Please use the SummaryDisplayArea property instead.")> _
    Public Property Hidden() As Boolean
        Get
            Return Me.HiddenNoWarns
        End Get
        Set(ByVal value As Boolean)
            If value = Me.HiddenNoWarns Then
                Return
            End If

            Me.HiddenNoWarns = value

            Me.NotifyPropChange(PropertyIds.Hidden, Nothing)
        End Set
    End Property

    Private Property HiddenNoWarns() As Boolean
        Get
            ' Hidden means Bottom is missing from the resolved areas, so a summary shown only in
            ' group-by rows counts as hidden.
            Return (SummaryDisplayAreas.None = (SummaryDisplayAreas.Bottom And Me.SummaryDisplayAreaResolved))
        End Get
        Set(ByVal value As Boolean)
            If value = Me.HiddenNoWarns Then
                Return
            End If

            ' Example: resolved InGroupByRows Or Bottom, set to True, has Bottom cleared by Xor
            ' and stores InGroupByRows. The early return ensures Xor moves the bit the requested
            ' way.
            Me._summaryDisplayArea = Me.SummaryDisplayAreaResolved Xor SummaryDisplayAreas.Bottom
        End Set
    End Property

#End Region ' Hidden

#Region "Appearance"

    ''' <summary>
    ''' The appearance associated with this SummarySettings object.
    ''' </summary>
    ''' <remarks>
    ''' If no AppearanceData object has been assigned, a default AppearanceDate object is returned.
    ''' </remarks>
    ''' 

    <LocalizedCategory("LC_Appearance")> _
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Content)> _
    Public Property Appearance() As AppearanceBase
        Get
            ' Creates the holder on first access and hooks the base change handler, so edits to
            ' the appearance reach OnSubObjectPropChanged.
            If Me.appearanceHolder Is Nothing Then
                Me.appearanceHolder = New AppearanceHolder()
                AddHandler Me.appearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
            End If

            ' Re-points the holder at the layout's shared appearances collection on each read,
            ' since the band or layout may have been attached after the holder was created.
            If Not Me.Band Is Nothing AndAlso _
                Not Me.Band.Layout Is Nothing Then
                Me.appearanceHolder.Collection = Me.Band.Layout.Appearances
            End If

            Return Me.appearanceHolder.Appearance
        End Get

        Set(ByVal Value As AppearanceBase)
            ' Skips work only when an existing holder already holds this same appearance.
            If Me.appearanceHolder Is Nothing OrElse _
                Not Me.appearanceHolder.HasAppearance OrElse _
                Value IsNot Me.appearanceHolder.Appearance Then
                If Me.appearanceHolder Is Nothing Then
                    Me.appearanceHolder = New AppearanceHolder()
                    AddHandler Me.appearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                End If

                If Not Me.Band Is Nothing AndAlso _
                    Not Me.Band.Layout Is Nothing Then
                    Me.appearanceHolder.Collection = Me.Band.Layout.Appearances
                End If

                Me.appearanceHolder.Appearance = Value
                Me.NotifyPropChange(PropertyIds.Appearance)
            End If
        End Set
    End Property

#End Region ' Appearance

#Region "HasAppearance"

    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
         <Browsable(False)> _
    Public ReadOnly Property HasAppearance() As Boolean
        Get
            ' Never creates a holder, unlike reading Appearance.
            Return Not Me.appearanceHolder Is Nothing AndAlso _
            Me.appearanceHolder.HasAppearance
        End Get
    End Property

#End Region ' HasAppearance

#Region "GroupBySummaryValueAppearance"

    <LocalizedDescription("LD_UltraGridOverride_P_GroupByRowAppearance")> _
      <LocalizedCategory("LC_Appearance")> _
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Content)> _
    Public Property GroupBySummaryValueAppearance() As AppearanceBase
        Get
            If Me.groupBySummaryValueAppearanceHolder Is Nothing Then
                Me.groupBySummaryValueAppearanceHolder = New AppearanceHolder()
                AddHandler Me.groupBySummaryValueAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
            End If

            ' Layout resolves through Band, so this follows the same attach-on-access pattern as
            ' Appearance.
            If Not Me.Layout Is Nothing Then
                Me.groupBySummaryValueAppearanceHolder.Collection = Me.Layout.Appearances
            End If

            Return Me.groupBySummaryValueAppearanceHolder.Appearance
        End Get

        Set(ByVal Value As AppearanceBase)
            If Me.groupBySummaryValueAppearanceHolder Is Nothing OrElse _
                Not Me.groupBySummaryValueAppearanceHolder.HasAppearance OrElse _
                Value IsNot Me.groupBySummaryValueAppearanceHolder.Appearance Then
                If Me.groupBySummaryValueAppearanceHolder Is Nothing Then
                    Me.groupBySummaryValueAppearanceHolder = New AppearanceHolder()
                    AddHandler Me.groupBySummaryValueAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                End If

                If Not Me.Layout Is Nothing Then
                    Me.groupBySummaryValueAppearanceHolder.Collection = Me.Layout.Appearances
                End If

                Me.groupBySummaryValueAppearanceHolder.Appearance = Value
                Me.NotifyPropChange(PropertyIds.GroupBySummaryValueAppearance)
            End If
        End Set
    End Property

#End Region ' GroupBySummaryValueAppearance

#Region "HasGroupBySummaryValueAppearance"

    <Browsable(False)> _
     <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property HasGroupBySummaryValueAppearance() As Boolean
        Get
            Return Not groupBySummaryValueAppearanceHolder Is Nothing AndAlso _
            groupBySummaryValueAppearanceHolder.HasAppearance
        End Get
    End Property

#End Region ' HasGroupBySummaryValueAppearance

#Region "Formula"

    '<summary>
    ' The Summary Formula. 
    '</summary>
    <MergableProperty(False)> _
    <Editor("Infragistics.Win.UltraWinCalcManager.FormulaBuilder.FormulaUITypeEditor, Infragistics.Win.UltraWinCalcManager.v5.2.FormulaBuilder, Version=5.2.20052.1039, Culture=neutral, PublicKeyToken=7dd5c3163f2cd0cb", GetType(System.Drawing.Design.UITypeEditor))> _
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public Property Formula() As String
        Get
            Return Me.FormulaHolder.Formula
        End Get
        Set(ByVal Value As String)
            ' Text is trimmed before comparing, so "  Sum() " and "Sum()" count as the same
            ' formula.
            If Not Value Is Nothing Then
                Value = Value.Trim()
            End If

            If String.Equals(Me.FormulaHolder.Formula, Value) Then
                Return
            End If

            ' Lowering the band reference's verified-summaries counter marks its summary
            ' bookkeeping as out of date before the new text is stored.
            If Not Me.Band Is Nothing AndAlso _
                Me.Band.HasCalcReference Then
                Me.Band.CalcReference.verifiedSummariesVersion -= 1
            End If

            Me.FormulaHolder.Formula = Value

            Me.FormulaHolder.ReaddFormulaToCalcNetwork()

            ' Notification is skipped while detached, which covers construction and
            ' deserialization.
            If Not Me.Band Is Nothing Then

                Me.NotifyPropChange(PropertyIds.Formula)
            End If
        End Set
    End Property

#End Region ' Formula

#Region "FormulaValueConverter"
    <Browsable(False)> _
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public Property FormulaValueConverter() As CalcEngine.IFormulaValueConverter
        Get
            Return Me.FormulaHolder.FormulaValueConverter
        End Get
        Set(ByVal Value As CalcEngine.IFormulaValueConverter)
            ' Passed straight to the FormulaHolder, with no equality check or change notification.
            Me.FormulaHolder.FormulaValueConverter = Value
        End Set
    End Property
#End Region 'FormulaValueConverter

#Region "ShowCalculatingText"

    ''' <summary>
    ''' Returns or sets a a value that determines if the ultraGrid will display a calculating message when the formula evaluates.
    ''' </summary>
    ''' <seealso cref="SummarySettings.Formula"/>
    ''' <seealso cref="UltraGridBand.Summaries"/>
 <LocalizedDescription("LDR_SummarySettings_P_ShowCalculatingText")> _
 <LocalizedCategory("LC_Appearance")> _
    Public Property ShowCalculatingText() As DefaultableBoolean
        Get
            Return Me._showCalculatingText
        End Get
        Set(ByVal Value As DefaultableBoolean)
            If Me._showCalculatingText = Value Then
                Return
            End If

            ' Checked after the equality test, so only a new value is validated.
            If Not System.Enum.IsDefined(GetType(DefaultableBoolean), Value) Then
                Throw New System.ComponentModel.InvalidEnumArgumentException("ShowCalculatingText", CInt(Value), GetType(DefaultableBoolean))
            End If

            Me._showCalculatingText = Value

            Me.NotifyPropChange(PropertyIds.ShowCalculatingText)
        End Set
    End Property

#End Region ' ShowCalculatingText

#Region "SummaryDisplayArea"

    ''' <summary>
    ''' Indicates where summaries will be displayed
    ''' </summary>
    ''' <remarks><seealso cref="SummaryPosition"/></remarks>
    <LocalizedDescription("LD_UltraGridOverride_P_SummaryDisplayArea")> _
    <LocalizedCategory("LC_Display")> _
    <Editor(GetType(DefaultableFlagsEnumUITypeEditor), GetType(System.Drawing.Design.UITypeEditor))> _
    Public Property SummaryDisplayArea() As SummaryDisplayAreas
        Get
            Return Me._summaryDisplayArea
        End Get
        Set(ByVal Value As SummaryDisplayAreas)
            ' Stored as given, Default included; resolution against band and layout overrides
            ' happens in SummaryDisplayAreaResolved.
            If Me._summaryDisplayArea = Value Then
                Return
            End If

            Me._summaryDisplayArea = Value

            Me.NotifyPropChange(PropertyIds.SummaryDisplayArea)
        End Set
    End Property

#End Region ' SummaryDisplayArea

#End Region ' Properties

#Region "Public Methods"

#Region "Reset methods"

    ''' <summary>
    ''' Reset the DisplayInGroupBy property to its default value.
    ''' </summary>
    Public Sub ResetDisplayInGroupBy()
        ' True is the default because the fallback display area includes InGroupByRows. Going
        ' through the toggling setter may leave an explicit area stored rather than Default.
        Me.DisplayInGroupByNoWarns = True
    End Sub

    ''' <summary>
    ''' Reset the Hidden property to its default value.
    ''' </summary>
    Public Sub ResetHidden()
        ' False keeps Bottom in the resolved area; as with ResetDisplayInGroupBy, an explicit area
        ' may be stored.
        Me.HiddenNoWarns = False
    End Sub

    ''' <summary>
    ''' Resets the Appearance property to its default value.
    ''' </summary>
    Public Sub ResetAppearance()
        ' Nothing happens when no appearance was ever assigned.
        If Me.HasAppearance Then
            Me.appearanceHolder.Reset()
            Me.NotifyPropChange(PropertyIds.Appearance)
        End If
    End Sub

    ''' <summary>
    ''' Resets the GroupBySummaryValueAppearance property to its default value.
    ''' </summary>
    Public Sub ResetGroupBySummaryValueAppearance()
        If Me.HasGroupBySummaryValueAppearance Then
            Me.groupBySummaryValueAppearanceHolder.Reset()
            Me.NotifyPropChange(PropertyIds.GroupBySummaryValueAppearance)
        End If
    End Sub

    ''' <summary>
    ''' Reset the SummaryPositionColumn property to its default value.
    ''' </summary>
    Public Sub ResetSummaryPositionColumn()
        Me.SummaryPositionColumn = Nothing
    End Sub

    ''' <summary>
    ''' Reset the SummaryPosition property to its default value.
    ''' </summary>
    Public Sub ResetSummaryPosition()
        ' UseSummaryPositionColumn matches the field default and the value
        ' ShouldSerializeSummaryPosition treats as default.
        Me.SummaryPosition = UltraWinGrid.SummaryPosition.UseSummaryPositionColumn
    End Sub

    ''' <summary>
    ''' Reset the DisplayFormat property to its default value.
    ''' </summary>
    Public Sub ResetDisplayFormat()
        Me.DisplayFormat = Nothing
    End Sub

    ''' <summary>
    ''' Reset the Lines property to its default value.
    ''' </summary>
    Public Sub ResetLines()
        Me.Lines = 1
    End Sub

    ''' <summary>
    ''' Reset the Formula property to its default value.
    ''' </summary>
    Public Sub ResetFormula()
        Me.Formula = Nothing
    End Sub

    ''' <summary>
    ''' Reset the ShowCalculatingText property to its default value.
    ''' </summary>
    Public Sub ResetShowCalculatingText()
        Me.ShowCalculatingText = DefaultableBoolean.Default
    End Sub

    ''' <summary>
    ''' Reset the SummaryDisplayArea property to its default value.
    ''' </summary>
    Public Sub ResetSummaryDisplayArea()
        Me.SummaryDisplayArea = SummaryDisplayAreas.Default
    End Sub

#End Region ' Reset methods

    ''' <summary>
    ''' Dirties the verified summaries for a <see cref="UltraGrid"/>
    ''' </summary>
    Public Sub Refresh()
        ' Bumping the version marks the computed value as out of date, and dirtying the grid
        ' element requests a redraw; without a layout, only the bump happens.
        Me.BumpSummaryCalculationsVersion()

        If Not Me.Layout Is Nothing Then
            Me.Layout.DirtyGridElement()
        End If
    End Sub

#Region "ShouldSerialize Methods"

    Protected Friend Function ShouldSerializeDisplayFormat() As Boolean
        ' An empty string counts as unset, the same as Nothing.
        Return Me._displayFormat IsNot Nothing AndAlso Me._displayFormat.Length > 0
    End Function

    Protected Friend Function ShouldSerializeLines() As Boolean
        Return 1 <> Me._lines
    End Function

    Public Function ShouldSerializeHidden() As Boolean
        ' Hidden and DisplayInGroupBy are never persisted separately; their state travels in
        ' SummaryDisplayArea, which GetObjectData writes.
        Return False
    End Function

    Public Function ShouldSerializeAppearance() As Boolean
        ' HasAppearance is tested first so the Appearance getter does not create a holder just to
        ' answer.
        Return Me.HasAppearance AndAlso _
            Me.Appearance.ShouldSerialize()
    End Function

    Public Function ShouldSerializeSummaryPositionColumn() As Boolean
        Return Nothing IsNot Me.SummaryPositionColumn
    End Function

    Public Function ShouldSerializeSummaryPosition() As Boolean
        ' Left, or any other free-form position, counts as non-default.
        Return SummaryPosition.UseSummaryPositionColumn <> Me.SummaryPosition
    End Function

    Protected Function ShouldSerializeDisplayInGroupBy() As Boolean
        Return False
    End Function

    Protected Function ShouldSerializeFormula() As Boolean
        Return Me.Formula IsNot Nothing AndAlso Me.Formula.Length > 0
    End Function

    Protected Function ShouldSerializeShowCalculatingText() As Boolean
        Return Not DefaultableBoolean.Default = Me._showCalculatingText
    End Function

    Protected Function ShouldSerializeSummaryDisplayArea() As Boolean
        Return SummaryDisplayAreas.Default <> Me._summaryDisplayArea
    End Function

#End Region ' ShouldSerialize methods

#End Region ' Public Methods

    ''' <summary>
    ''' Forwards a change from either appearance under the SummarySettings id, with the original
    ''' change as the inner info; changes from other sources are ignored.
    ''' </summary>
    Protected Overrides Sub OnSubObjectPropChanged(ByVal propChange As PropChangeInfo)
        ' if our appearance changed, just forward that up the chain.
        '
        If Me.HasAppearance AndAlso propChange.Source Is Me.Appearance Then
            Me.NotifyPropChange(PropertyIds.SummarySettings, propChange)
        ElseIf Me.HasGroupBySummaryValueAppearance AndAlso propChange.Source Is Me.GroupBySummaryValueAppearance Then
            Me.NotifyPropChange(PropertyIds.SummarySettings, propChange)
        End If
    End Sub

#Region "Friend/Private Properties"

    ''' <summary>
    ''' An explicit position column wins if it is still in this band. Otherwise the source column
    ''' stands in only when it lives in this exact band. Example: a source column in a child band
    ''' and no position column give Nothing, which makes an anchored summary invalid.
    ''' </summary>
    Friend ReadOnly Property SummaryPositionColumnResolved() As UltraGridColumn
        Get
            If Not Me.SummaryPositionColumn Is Nothing AndAlso Me.Band.Columns.Contains(Me.SummaryPositionColumn) Then
                Return Me.SummaryPositionColumn
            End If

            If Not Me.SourceColumn Is Nothing AndAlso Me.Band Is Me.SourceColumn.Band Then
                Return Me.SourceColumn
            End If

            Return Nothing
        End Get
    End Property

    Friend ReadOnly Property Layout() As UltraGridLayout
        Get
            If Band Is Nothing Then
                Return Nothing
            End If

            Return Band.Layout
        End Get
    End Property

    Friend ReadOnly Property SummaryCalculationsVersion() As Integer
        Get
            Return Me._summaryCalculationsVersion
        End Get
    End Property

    ''' <summary>
    ''' Only Minimum skips null values.
    ''' </summary>
    Friend ReadOnly Property IgnoreNulls() As Boolean
        Get
            Select Case SummaryType
                Case SummaryType.Minimum
                    Return True

                Case Else
                    Return False

            End Select
        End Get
    End Property

    ''' <summary>
    ''' Three rules apply: an anchored summary needs a resolved position column with a non-negative
    ''' index, non-formula summaries need a source column with a non-negative index, and Custom
    ''' needs a calculator.
    ''' </summary>
    Friend ReadOnly Property IsValid() As Boolean
        Get
            If SummaryPosition.UseSummaryPositionColumn = SummaryPosition Then
                If SummaryPositionColumnResolved Is Nothing OrElse SummaryPositionColumnResolved.Index < 0 Then
                    Return False
                End If
            End If

            If SummaryType.Formula <> SummaryType Then
                If SourceColumn Is Nothing OrElse SourceColumn.Index < 0 Then
                    Return False
                End If
            End If

            If SummaryType.Custom = SummaryType AndAlso CustomSummaryCalculator Is Nothing Then
                Return False
            End If

            Return True
        End Get
    End Property

    ''' <summary>
    ''' The empty Then branches act as passes: the group test runs only when the band displays
    ''' groups, and the layout test only when the band uses row layout. A column with no group in a
    ''' band that shows groups counts as not displayed.
    ''' </summary>
    Private Function IsColumnDisplayed(ByVal column As UltraGridColumn) As Boolean
        If column Is Nothing OrElse column.Hidden Then
            Return False
        End If

        ' Check to see if the columns group is visible
        '
        If Not column.Band.GroupsDisplayed Then
        ElseIf column.Group Is Nothing OrElse column.Group.Hidden Then
            Return False
        End If

        If Not column.Band.UseRowLayoutResolved OrElse column.IsVisibleInLayout Then
        Else
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Returns true if the Summary is not valid or
    ''' fixed in position and positioned in a hidden column
    ''' </summary>
    Friend ReadOnly Property HiddenResolvedHelper() As Boolean
        Get
            ' Invalid summaries are always treated as hidden; free-form ones are never hidden
            ' because of column visibility.
            If Not Me.IsValid Then
                Return True
            End If

            If SummaryPosition.UseSummaryPositionColumn = Me.SummaryPosition AndAlso _
                Not IsColumnDisplayed(SummaryPositionColumnResolved) Then
                Return True
            End If

            Return False
        End Get
    End Property

    ''' <summary>
    ''' IsFixedSummary and IsFreeFormSummary never both hold, and both are False for an invalid
    ''' summary.
    ''' </summary>
    Friend ReadOnly Property IsFixedSummary() As Boolean
        Get
            Return _
                Me.SummaryPosition = SummaryPosition.UseSummaryPositionColumn AndAlso _
                Me.IsValid
        End Get
    End Property

    Friend ReadOnly Property IsFreeFormSummary() As Boolean
        Get
            Return _
                Me.SummaryPosition <> SummaryPosition.UseSummaryPositionColumn AndAlso _
                Me.IsValid
        End Get
    End Property

    ''' <summary>
    ''' Maps the built-in aggregates and Custom to localised names; any other type, Formula
    ''' included, yields an empty string.
    ''' </summary>
    Private Function GetSummaryTypeString(ByVal summaryType As SummaryType) As String
        Select Case (Me.SummaryType)
            Case SummaryType.Average
                Return SR.GetString("SummaryTypeAverage")

            Case SummaryType.Count
                Return SR.GetString("SummaryTypeCount")

            Case SummaryType.Custom
                Return SR.GetString("SummaryTypeCustom")

            Case SummaryType.Maximum
                Return SR.GetString("SummaryTypeMaximum")

            Case SummaryType.Minimum
                Return SR.GetString("SummaryTypeMinimum")

            Case SummaryType.Sum
                Return SR.GetString("SummaryTypeSum")

            Case Else
                Return ""
        End Select
    End Function


    <EditorBrowsable(EditorBrowsableState.Never)> _
    Public ReadOnly Property DisplayFormatResolved() As String
        Get
            ' Example: Sum with no DisplayFormat gives the localised Sum name followed by " =
            ' {0}"; Formula or Custom gives "Summary = {0}". An empty DisplayFormat is treated
            ' like Nothing.
            Dim formatString As String = Me.DisplayFormat

            If Not Me.ShouldSerializeDisplayFormat() Then

                formatString = If( _
                                   SummaryType.Custom <> SummaryType AndAlso _
                                       SummaryType.Formula <> SummaryType, _
                                   Me.GetSummaryTypeString(Me.SummaryType) & " = {0}", _
                                   "Summary = {0}" _
                                 )
            End If

            Return formatString
        End Get
    End Property

    ''' <summary>
    ''' Read-only access to the stored, unresolved serialization data for other grid classes.
    ''' </summary>
    Friend ReadOnly Property InternalSerializedSourceColumnID() As SerializedColumnID
        Get
            Return Me.serializedSourceColumnId
        End Get
    End Property


    Friend ReadOnly Property InternalSerializedSummaryPositionColumnId() As SerializedColumnID
        Get
            Return Me.serializedSummaryPositionColumnId
        End Get
    End Property

    Friend ReadOnly Property InternalSerializedSourceColumnBandKey() As String
        Get
            Return Me.serializedSourceColumnBandKey
        End Get
    End Property

    Friend ReadOnly Property InternalSerializedSourceColumnBandIndex() As Integer
        Get
            Return Me.serializedSourceColumnBandIndex
        End Get
    End Property

    ''' <summary>
    ''' Resolved SummaryDisplayArea
    ''' </summary>
    Friend ReadOnly Property SummaryDisplayAreaResolved() As SummaryDisplayAreas
        Get
            ' Checks the summary's own setting, then the band override, then the layout override.
            ' Example: all three Default gives InGroupByRows Or Bottom; a band override of Bottom
            ' gives Bottom.
            Dim area As SummaryDisplayAreas = Me._summaryDisplayArea

            If SummaryDisplayAreas.Default = area Then
                If Me.Band IsNot Nothing AndAlso Me.Band.HasOverride Then
                    area = Me.Band.Override.SummaryDisplayArea
                End If

                If SummaryDisplayAreas.Default = area AndAlso _
                    Not Me.Layout Is Nothing AndAlso _
                    Me.Layout.HasOverride Then
                    area = Me.Layout.Override.SummaryDisplayArea
                End If
            End If

            If SummaryDisplayAreas.Default = area Then
                Return CType(SummaryDisplayAreas.InGroupByRows Or SummaryDisplayAreas.Bottom, SummaryDisplayAreas)
            End If

            Return area
        End Get
    End Property

    ''' <summary>
    ''' Increments and then notifies; the calc manager is told only when a calc reference already
    ''' exists, so bumping never creates one.
    ''' </summary>
    Friend Sub BumpSummaryCalculationsVersion()
        Me._summaryCalculationsVersion += 1


        Me.NotifyCalcManager_ValueChanged()
    End Sub

    Friend ReadOnly Property ParentCollection() As SummarySettingsCollection
        Get
            Return Me._parentCollection
        End Get
    End Property

    ''' <summary>
    ''' Copies the tag, format, line count, type, position, display area, calculating-text setting
    ''' and appearance; the key, formula, calculator and both columns are left untouched. Fields are
    ''' written directly, so no notifications or version bumps happen.
    ''' </summary>
    Friend Sub InternalInitializeFrom(ByVal source As SummarySettings)
        If source.ShouldSerializeTag() Then
            Me.tagValue = source.tagValue
        End If

        Me._displayFormat = source._displayFormat
        Me._lines = source._lines

        Me._summaryType = source._summaryType
        Me._summaryPosition = source._summaryPosition
        Me._summaryDisplayArea = source._summaryDisplayArea
        Me._showCalculatingText = source._showCalculatingText

        If source.appearanceHolder IsNot Nothing AndAlso _
            source.appearanceHolder.HasAppearance Then
            ' initialize the appearance as well.
            '
            Dim dummy As Infragistics.Win.AppearanceBase = Me.Appearance
            Me.appearanceHolder.InitializeFrom(source.appearanceHolder)
        Else
            ' When the source has no appearance, any appearance of our own is cleared so the two
            ' end up alike.
            If Me.appearanceHolder IsNot Nothing AndAlso _
                Me.appearanceHolder.HasAppearance Then
                Me.appearanceHolder.Reset()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Expects the collection's band and layout to exist; without a layout it returns after only
    ''' attaching the collection, leaving the columns unresolved.
    ''' </summary>
    Friend Sub OnDeserializationComplete(ByVal parentCollection As SummarySettingsCollection)
        Me.Initialize(parentCollection)

        Debug.Assert(parentCollection.Band IsNot Nothing, "parentcollection.Band is not initialized. SummarySettings.Initialize() may have already failed!")

        Dim layout As UltraGridLayout = Me.Layout
        If layout Is Nothing Then
            Return
        End If

        Dim sourceColumn As UltraGridColumn = Nothing

        If Me.serializedSourceColumnBandKey IsNot Nothing AndAlso _
            Me.serializedSourceColumnId IsNot Nothing Then
            ' Looks the band up by key first, then by the stored index when that index is within
            ' the layout's band count.
            Dim sourceColumnBand As UltraGridBand = If _
                    ( _
                        layout.Bands.Exists(Me.serializedSourceColumnBandKey), _
                        layout.Bands(Me.serializedSourceColumnBandKey), _
                        Nothing _
                    )

            ' If the band with the specified key does not exist then use 
            ' the backup.
            '
            If sourceColumnBand Is Nothing AndAlso _
                Me.serializedSourceColumnBandIndex >= 0 AndAlso _
                Me.serializedSourceColumnBandIndex < layout.Bands.Count Then
                sourceColumnBand = layout.Bands(Me.serializedSourceColumnBandIndex)
            End If

            sourceColumn = If _
                    ( _
                        sourceColumnBand IsNot Nothing, _
                        sourceColumnBand.GetMatchingColumn(Me.serializedSourceColumnId), _
                        Nothing _
                    )

            ' The match must sit in this band or a trivial descendant; otherwise it is dropped and
            ' the field keeps its prior value. Assigning the field directly bypasses the setter's
            ' check and notification.
            If sourceColumn IsNot Nothing AndAlso _
                sourceColumn.Band.IsTrivialDescendantOf(Me.Band) Then
                Me._sourceColumn = sourceColumn
                Me.BumpSummaryCalculationsVersion()
            End If
        End If

        If Me.serializedSummaryPositionColumnId IsNot Nothing Then
            ' The position column is matched only in this summary's own band.
            Dim summaryPositionColumn As UltraGridColumn = Me.Band.GetMatchingColumn(Me.serializedSummaryPositionColumnId)

            If summaryPositionColumn IsNot Nothing Then
                Me._summaryPositionColumn = summaryPositionColumn

                Me.BumpSummaryCalculationsVersion()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Calc Manager related members
    ''' </summary>
    Friend ReadOnly Property FormulaHolder() As FormulaHolder
        Get
            ' Created on first use, so Formula reads and writes always have a holder.
            If Not Me._formulaHolder Is Nothing Then
                Return Me._formulaHolder
            End If

            Me._formulaHolder = New FormulaHolder(Me)

            Return Me._formulaHolder
        End Get
    End Property

    Friend ReadOnly Property CalcReference() As SummarySettingsReference
        Get
            Return DirectCast(Me.FormulaHolder.CalcReference, SummarySettingsReference)
        End Get
    End Property

    Friend ReadOnly Property HasCalcReference() As Boolean
        Get
            Return Me.FormulaHolder.HasCalcReference
        End Get
    End Property

    Friend ReadOnly Property HasActiveFormula() As Boolean
        Get
            ' A formula counts as active only when it has text and the holder can reach a calc
            ' manager.
            Return Me.Formula IsNot Nothing AndAlso _
                    Me.Formula.Length > 0 AndAlso _
                    Me.FormulaHolder.CalcManager IsNot Nothing
        End Get
    End Property

    Friend ReadOnly Property IsStillValid() As Boolean
        Get
            ' Still valid means not disposed, attached to a band that is itself still valid, and
            ' still a member of the parent collection.
            Return Not Me.Disposed AndAlso _
                    Me.Band IsNot Nothing AndAlso _
                    Me.Band.IsStillValid AndAlso _
                    Me.ParentCollection IsNot Nothing AndAlso _
                    Me.ParentCollection.IndexOf(Me) >= 0
        End Get
    End Property

    Friend ReadOnly Property ShowCalculatingTextResolved() As Boolean
        Get
            ' Same cascade as the display area: own setting, band override, layout override; only
            ' an explicit True shows the text.
            Dim showText As DefaultableBoolean = Me._showCalculatingText

            If DefaultableBoolean.Default = showText AndAlso Me.Band.HasOverride Then
                showText = Me.Band.Override.ShowCalculatingText
            End If

            If DefaultableBoolean.Default = showText AndAlso Me.Band.Layout.HasOverride Then
                showText = Me.Band.Layout.Override.ShowCalculatingText
            End If

            Return DefaultableBoolean.True = showText

        End Get
    End Property

    ' Implements IFormulaProvider
    ' 
    Private ReadOnly Property Participant() As IUltraCalcParticipant Implements IFormulaProvider.Participant
        Get
            ' The calc participant is the grid that owns this summary's layout.
            Return Me.Layout.Grid
        End Get
    End Property

    Private ReadOnly Property Reference() As IUltraCalcReference Implements IFormulaProvider.Reference
        Get
            Return Me.CalcReference
        End Get
    End Property

    Private ReadOnly Property IFormulaProvider_CalcManager() As IUltraCalcManager Implements IFormulaProvider.CalcManager
        Get
            ' Nothing while detached from a band or layout.
            Dim layout As UltraGridLayout = Me.Layout

            If layout Is Nothing Then
                Return Nothing
            End If

            Return layout.CalcManager
        End Get
    End Property
    <Browsable(False)> _
    Public ReadOnly Property FormulaAbsoluteName() As String
        Get
            ' Nothing when there is no calc reference.
            If Nothing Is Me.CalcReference Then
                Return Nothing
            End If
            Return Me.CalcReference.AbsoluteName
        End Get
    End Property

    Friend Sub NotifyCalcManager_ValueChanged()
        If Me.HasCalcReference Then
            ' Skipped when there is no calc reference.
            RowsCollection.NotifyCalcManager_ValueChanged(Me.CalcReference)
        End If
    End Sub


#End Region ' Friend/Private Properties


    ''' <summary>
    ''' Provides a type converter to convert SummarySettings object to and from a string.
    ''' </summary>
    Public NotInheritable Class SummarySettingsConverter
        Inherits ExpandableObjectConverter

        ''' <summary>
        ''' InstanceDescriptor support lets design-time code generation emit a call to the
        ''' twelve-argument constructor.
        ''' </summary>
        Public Overrides Function CanConvertTo(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal destinationType As System.Type) As Boolean
            If destinationType Is GetType(System.ComponentModel.Design.Serialization.InstanceDescriptor) Then
                Return True
            End If

            Return MyBase.CanConvertTo(context, destinationType)
        End Function

        Private Function GetColumnRelativeIndex(ByVal column As UltraGridColumn) As Integer
            Debug.Assert(column IsNot Nothing, "column is nothing")
            ' Bound columns are identified by Index and unbound ones by UnboundRelativePosition;
            ' the bound flag passed alongside tells which.
            Return If _
                    ( _
                        column.IsBound, _
                        column.Index, _
                        column.UnboundRelativePosition _
                    )
        End Function

        Public Overrides Function ConvertTo(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal culture As System.Globalization.CultureInfo, ByVal value As Object, ByVal destinationType As System.Type) As Object

            If destinationType Is Nothing Then
                Throw New ArgumentNullException("destinationType")
            End If

            If destinationType Is GetType(System.ComponentModel.Design.Serialization.InstanceDescriptor) AndAlso TypeOf value Is SummarySettings Then
                Dim s As SummarySettings = DirectCast(value, SummarySettings)

                ' The type list must match the public twelve-argument constructor; if the lookup
                ' finds nothing, ConvertTo falls back to the base conversion.
                Dim ctor As System.Reflection.ConstructorInfo = GetType(SummarySettings).GetConstructor(New Type() {GetType(System.String), GetType(SummaryType), GetType(System.String), GetType(System.String), GetType(System.Int32), GetType(System.Boolean), GetType(System.String), GetType(System.Int32), GetType(SummaryPosition), GetType(System.String), GetType(Integer), GetType(Boolean)})

                If ctor IsNot Nothing Then
                    ' Each column argument prefers the live column, then the stored ID, then key
                    ' Nothing, index -1 and unbound. Example: an unresolved source ID keeps its
                    ' key, relative index and bound flag. The final False marks the descriptor as
                    ' incomplete, so the remaining properties are serialized as well.
                    Return New System.ComponentModel.Design.Serialization.InstanceDescriptor(ctor, New Object() {s.Key, _
                                                            s._summaryType, _
                                                            s.Formula, _
                                                            If(s._sourceColumn IsNot Nothing, s._sourceColumn.Key, If(s.serializedSourceColumnId IsNot Nothing, s.serializedSourceColumnId.Key, Nothing)), _
                                                            If(s._sourceColumn IsNot Nothing, GetColumnRelativeIndex(s._sourceColumn), If(s.serializedSourceColumnId IsNot Nothing, s.serializedSourceColumnId.RelativeIndex, -1)), _
                                                            If(s._sourceColumn IsNot Nothing, s._sourceColumn.IsBound, If(s.serializedSourceColumnId IsNot Nothing, s.serializedSourceColumnId.Bound, False)), _
                                                            If(s._sourceColumn IsNot Nothing, s._sourceColumn.Band.Key, s.serializedSourceColumnBandKey), _
                                                            If(s._sourceColumn IsNot Nothing, s._sourceColumn.Band.Index, s.serializedSourceColumnBandIndex), _
                                                            s._summaryPosition, _
                                                            If(s._summaryPositionColumn IsNot Nothing, s._summaryPositionColumn.Key, If(s.serializedSummaryPositionColumnId IsNot Nothing, s.serializedSummaryPositionColumnId.Key, Nothing)), _
                                                            If(s._summaryPositionColumn IsNot Nothing, GetColumnRelativeIndex(s._summaryPositionColumn), If(s.serializedSummaryPositionColumnId IsNot Nothing, s.serializedSummaryPositionColumnId.RelativeIndex, -1)), _
                                                            If(s._summaryPositionColumn IsNot Nothing, s._summaryPositionColumn.IsBound, If(s.serializedSummaryPositionColumnId IsNot Nothing, s.serializedSummaryPositionColumnId.Bound, False))}, False)
                End If
            End If

            Return MyBase.ConvertTo(context, culture, value, destinationType)
        End Function
    End Class


    <ComVisible(False)> _
    Public Class ColumnsListUITypeEditor
        Inherits UITypeEditorListBase

        'Overrides the base method with the list of column filters.
        '
        Protected Overrides Function GetListItems(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal provider As System.IServiceProvider, ByVal value As Object, ByRef currentEntry As Object) As Object()
            ' Builds the picker list breadth-first from the summary's band; child bands are queued
            ' only when the property being edited is SourceColumn.
            Dim filterArray As ArrayList = New ArrayList

            Dim settings As SummarySettings = TryCast(context.Instance, SummarySettings)

            If Not settings Is Nothing AndAlso _
                Not settings.Band Is Nothing AndAlso _
                Not context.PropertyDescriptor Is Nothing Then
                Dim queue As Queue = New Queue
                queue.Enqueue(settings.Band)

                ' only determine if we need the band prefix for source column
                '
                Dim includeBandKeyInName As Boolean = ("SourceColumn" = context.PropertyDescriptor.Name)

                ' One indicator instance is shared by every item, so setting it after the loop
                ' changes how all of them are labelled.
                Dim indicator As BooleanIndicator = New BooleanIndicator

                ' while processing the queue first for each band we want to make 
                ' sure we populate the filter object with what it needs
                ' 
                Dim bandIndex As Integer = 0

                While queue.Count > 0
                    Dim band As UltraGridBand = DirectCast(queue.Dequeue, UltraGridBand)

                    ' add settings for the band
                    Dim countBefore As Integer = filterArray.Count

                    For Each column As UltraGridColumn In band.Columns
                        If Not column.IsChaptered Then
                            ' cache the current filter object

                            Dim itemCol As New ColumnItem(column, indicator)


                            filterArray.Add(itemCol)

                            ' Matches either the raw column or a ColumnItem wrapping it, so the
                            ' current value is preselected.
                            If column Is value OrElse itemCol.Equals(value) Then
                                currentEntry = itemCol
                            End If
                        End If
                    Next

                    ' If we added at least one new filter object then increment the 
                    ' 'band count'.
                    '
                    If countBefore <> filterArray.Count Then
                        ' Counts only bands that contributed at least one column; chaptered
                        ' columns are left out.
                        bandIndex += 1
                    End If

                    ' only add child bands for source column
                    '
                    If includeBandKeyInName Then
                        For Each child As UltraGridBand In band.Layout.Bands
                            If Not band Is child AndAlso child.IsDescendantOfBand(band) Then
                                queue.Enqueue(child)
                            End If
                        Next
                    End If
                End While

                ' Band keys are shown when columns came from more than one band. Example: a root
                ' band and one child band that both have columns give 2, so the entries read
                ' "bandKey - columnKey".
                indicator.val = bandIndex > 1

                If (filterArray.Count > 0) Then
                    ' The None entry goes first, and only when there is something to choose; it
                    ' maps back to Nothing.
                    filterArray.Insert(0, New ColumnItem(Nothing, indicator))
                End If
            End If

            ' Yields an empty array when there is no summary, band or property descriptor.
            Return DirectCast(filterArray.ToArray(GetType(ColumnsListUITypeEditor.ColumnItem)), Object())
        End Function

        Protected Overrides Function ValidateEditItem(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal provider As System.IServiceProvider, ByVal value As Object, ByVal selectedEntry As Object) As Object
            Dim item As ColumnItem = TryCast(selectedEntry, ColumnItem)

            ' Unwraps the chosen item to its column, so None becomes Nothing; selections that are
            ' not a ColumnItem pass through unchanged.
            Return If(item Is Nothing, selectedEntry, item.column)
        End Function

        Private Class BooleanIndicator
            ''' <summary>
            ''' A mutable box, so items created before the band count is known still read the final
            ''' answer.
            ''' </summary>
            Friend val As Boolean = False
        End Class


        Private Class ColumnItem
            Friend column As UltraGridColumn = Nothing
            Private includeBandKeysInNames As BooleanIndicator = Nothing

            Friend Sub New(ByVal column As UltraGridColumn, ByVal includeBandKeysInNames As BooleanIndicator)
                Me.column = column
                Me.includeBandKeysInNames = includeBandKeysInNames
            End Sub

            Public Overrides Function ToString() As String
                If Me.column Is Nothing Then
                    Return SR.GetString("ColumnsUITypeEditorList_None_Entry")
                End If

                Dim description As String = Me.column.Key

                If description Is Nothing OrElse _
                    description.Length = 0 Then
                    ' Example: an unkeyed column at index 3 shows as "Column# [3]".
                    description = String.Format("Column# [{0}]", Me.column.Index)
                End If

                If includeBandKeysInNames.val Then
                    description = String.Format("{0} - {1}", Me.column.Band.Key, description)
                End If

                Return description
            End Function

            ''' <summary>
            ''' The hash follows the wrapped column, consistent with Equals, which compares column
            ''' references; the None item hashes to 0.
            ''' </summary>
            Public Overrides Function GetHashCode() As Integer
                If Me.column Is Nothing Then
                    Return 0
                End If

                Return Me.column.GetHashCode()
            End Function

            Public Overrides Function Equals(ByVal value As Object) As Boolean
                Return TypeOf value Is ColumnItem AndAlso _
                        DirectCast(value, ColumnItem).column Is Me.column
            End Function
        End Class
    End Class


End Class

#End Region ' SummarySettings Class
