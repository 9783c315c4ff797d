#Region "Imports"
Imports System
Imports System.Collections
Imports System.ComponentModel
Imports System.Text
Imports System.Data
Imports System.Drawing
Imports System.IO
Imports System.Security.Permissions
Imports System.Security
Imports System.Runtime.InteropServices
Imports System.Runtime.Serialization
Imports System.Runtime.Serialization.Formatters
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.Runtime.Serialization.Formatters.Soap
Imports System.Windows.Forms

Imports Infragistics.Win.UltraWinGrid.Design
Imports Microsoft.Win32
Imports Infragistics.Win.AppStyling
Imports Infragistics.Win.AppStyling.Runtime
Imports Infragistics.Shared.Serialization


Imports Infragistics.Win.Misc
Imports Infragistics.Win.UltraWinScrollBar
Imports Infragistics.Shared
Imports System.Diagnostics


#End Region

Partial Public Class UltraGridLayout






    ''' <summary>
    ''' Default taken from UltraGridBand.MAX_BAND_DEPTH. GetObjectData writes it as "MaxBandDepth"
    ''' when ShouldSerializeMaxBandDepth allows, and the deserialization constructor assigns the
    ''' stored value straight to this field, so the property setter is not run on load.
    ''' </summary>
    Private _maxBandDepth As Integer = UltraGridBand.MAX_BAND_DEPTH




    ' Event handlers for the editor control
    '

    Private _priorityScrolling As Boolean = False

    ''' <summary>
    ''' Written under "FilterDropDownButtonImage" and "FilterDropDownButtonImageActive" only when
    ''' their ShouldSerialize methods return True. On load they are set through the properties with
    ''' Nothing as the fallback, so a missing or unreadable entry leaves the image empty.
    ''' </summary>
    Private _filterDropDownButtonImage As Image = Nothing
    Private _filterDropDownButtonImageActive As Image = Nothing

    Private goingIntoEditModeByMouse As Boolean = False

#Region "Fixed Headers in CardView"

    ''' <summary>
    ''' Unlike the image fields below, this flag is both written and read through the field itself,
    ''' not the UseFixedHeaders property, so on load no setter logic runs.
    ''' </summary>
    Private _useFixedHeaders As Boolean = False

    ''' <summary>
    ''' On and off images for fixed headers. GetObjectData reads each through its property and saves
    ''' it only when ShouldSerialize allows. The constructor restores it through the property, with
    ''' Nothing as the fallback.
    ''' </summary>
    Private _fixedHeaderOnImage As Image = Nothing
    Private _fixedHeaderOffImage As Image = Nothing

    Private _fixedRowOnImage As Image = Nothing
    Private _fixedRowOffImage As Image = Nothing

#End Region 'Fixed Headers in CardView

    ''' <summary>
    ''' Starts at ColScrollRegion.HORIZONTAL_SCROLLBAR_SMALL_CHANGE. Like the other scroll settings
    ''' read on load, it is assigned to the field directly, so a stored value replaces the default
    ''' without going through a setter.
    ''' </summary>
    Private _columnScrollbarSmallChange As Integer = ColScrollRegion.HORIZONTAL_SCROLLBAR_SMALL_CHANGE




#Region "Filter Operator Editor"

#End Region ' Filter Operator Editor

#Region "Filter Row Editors"

#End Region ' Filter Row Editors

#Region "Appearance Properties for column headers"



#End Region


#Region "Appearance Properties for filter rows"

#End Region

    Private filterRowCache As Object() = Nothing



    ' Flag to indicate if LoadLayout/InitializeLayout is running

    ' Tracks when the grid is in the process of scrolling


    Private _captionVisible As DefaultableBoolean = DefaultableBoolean.Default

    Friend newColumnLoadStyleOverride As NewColumnLoadStyle? = Nothing
    Friend newBandLoadStyleOverride As NewBandLoadStyle? = Nothing

    ' Keep track of rows whose initialization has been suspended.
    '

#Region "GetObjectData and Load"

    ''' <summary>
    ''' Writes the layout into a SerializationInfo, one named entry per setting, and only when the
    ''' matching ShouldSerialize method returns True, so values still at their defaults are left out
    ''' of the stream. The constructor below calls Reset before it reads, so any entry left out
    ''' comes back at its default. The Load methods pass a PropertyCategories value as the
    ''' StreamingContext's Context. That value is checked here to skip whole groups, so a caller can
    ''' save or load only part of a layout.
    ''' </summary>
    Private Sub GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext) Implements ISerializable.GetObjectData
        ' When the context carries no PropertyCategories, -1 is used. That sets every bit, so each
        ' (categories And flag) test below is non-zero and every category is written.
        Dim categories As PropertyCategories = If(TypeOf context.Context Is PropertyCategories, DirectCast(context.Context, PropertyCategories), CType(-1, PropertyCategories))
        If Me.ShouldSerializeBorderStyle() Then
            Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "BorderStyle", Me.BorderStyle)
        End If
        If Me.ShouldSerializeKey() Then
            Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "Key", Me.Key)
        End If
        ' The tag goes through the base class helper with no ShouldSerialize check of its own
        ' here. It is read back by the "Tag" case in the constructor through
        ' MyBase.DeserializeTag.
        MyBase.SerializeTag(info)
        If Me.ShouldSerializeAddNewBox() Then
            Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "AddNewBox", Me.AddNewBox)
        End If
        If Me.ShouldSerializeAutoFitStyle() Then
            Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "AutoFitStyle", _autoFitStyle)
        End If
        If Me.ShouldSerializeGroupByBox() Then
            Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "GroupByBox", Me.GroupByBox)
        End If
        If Me.ShouldSerializeBorderStyleCaption() Then
            Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "BorderStyleCaption", Me.BorderStyleCaption)
        End If
        ' Each non-empty holder that wants saving is written under its array index as the entry
        ' name. For example, the holder at index 3 becomes entry "3". The constructor finds these
        ' entries by their AppearanceHolder type, not their name, and parses the name back into
        ' the index. Bit 256 of the categories gates this loop.
        If (256 And CInt(categories)) <> 0 AndAlso _appearanceHolders IsNot Nothing Then
            For index As Integer = 0 To _appearanceHolders.Length - 1
                If _appearanceHolders(index) IsNot Nothing AndAlso _appearanceHolders(index).ShouldSerialize() Then
                    Infragistics.Shared.Serialization.Utils.SerializeProperty(info, index.ToString(), _appearanceHolders(index))
                End If
            Next
        End If
        If Me.ShouldSerializeInterBandSpacing() Then
            Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "InterBandSpacing", Me.InterBandSpacing)
        End If
        If Me.ShouldSerializeMaxColScrollRegions() Then
            Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "MaxColScrollRegions", Me.MaxColScrollRegions)
        End If
        If Me.ShouldSerializeMaxRowScrollRegions() Then
            Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "MaxRowScrollRegions", Me.MaxRowScrollRegions)
        End If
        If Me.ShouldSerializeOverride() Then
            Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "Override", Me.Override)
        End If
        If Me.ShouldSerializeRowConnectorColor() Then
            Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "RowConnectorColor", Me.RowConnectorColor)
        End If
        If Me.ShouldSerializeRowConnectorStyle() Then
            Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "RowConnectorStyle", Me.RowConnectorStyle)
        End If
        If Me.ShouldSerializeScrollbars() Then
            Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "Scrollbars", Me.Scrollbars)
        End If
        If Me.ShouldSerializeTabNavigation() Then
            Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "TabNavigation", Me.TabNavigation)
        End If
        If Me.ShouldSerializeViewStyle() Then
            Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "ViewStyle", Me.ViewStyle)
        End If
        If Me.ShouldSerializeViewStyleBand() Then
            Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "ViewStyleBand", Me.ViewStyleBand)
        End If
        If Me.ShouldSerializeMaxBandDepth() Then
            Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "MaxBandDepth", Me.MaxBandDepth)
        End If
        If Me.ShouldSerializeScrollStyle() Then
            Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "ScrollStyle", Me.ScrollStyle)
        End If
        If Me.ShouldSerializePriorityScrolling() Then
            Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "PriorityScrolling", Me.PriorityScrolling)
        End If
        ' The same bit 256 that gates the appearance holders also gates ScrollBarLook. On load,
        ' though, the "ScrollBarLook" case reads the entry whenever it is present, with no
        ' category check.
        If (256 And CInt(categories)) <> 0 AndAlso Me.ShouldSerializeScrollBarLook() Then
            Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "ScrollBarLook", Me.ScrollBarLook)
        End If
        ' Each of the five collections needs both its category flag and its ShouldSerialize
        ' result. The matching cases in the constructor test the same flag, so an excluded
        ' category is skipped when saving and ignored when loading, even if the stream holds it.
        If (categories And PropertyCategories.AppearanceCollection) <> 0 AndAlso Me.ShouldSerializeAppearances() Then
            Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "Appearances", Me.Appearances)
        End If
        If (categories And PropertyCategories.Bands) <> 0 AndAlso Me.ShouldSerializeBands() Then
            Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "Bands", Me.Bands)
        End If
        If (categories And PropertyCategories.ColScrollRegions) <> 0 AndAlso Me.ShouldSerializeColScrollRegions() Then
            Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "ColScrollRegions", Me.ColScrollRegions)
        End If
        If (categories And PropertyCategories.RowScrollRegions) <> 0 AndAlso Me.ShouldSerializeRowScrollRegions() Then
            Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "RowScrollRegions", Me.RowScrollRegions)
        End If
        If (categories And PropertyCategories.ValueLists) <> 0 AndAlso Me.ShouldSerializeValueLists() Then
            Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "ValueLists", Me.ValueLists)
        End If
        If Me.ShouldSerializeSummaryButtonImage() Then
            Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "SummaryButtonImage", Me.SummaryButtonImage)
        End If
        If Me.ShouldSerializeFilterDropDownButtonImage() Then
            Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "FilterDropDownButtonImage", Me.FilterDropDownButtonImage)
        End If
        If Me.ShouldSerializeFilterDropDownButtonImageActive() Then
            Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "FilterDropDownButtonImageActive", Me.FilterDropDownButtonImageActive)
        End If
        If Me.ShouldSerializeUseFixedHeaders() Then
            ' The field is saved, not the property, so the stored value is exactly what the
            ' constructor assigns back to _useFixedHeaders.
            Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "UseFixedHeaders", _useFixedHeaders)
        End If
        If Me.ShouldSerializeFixedHeaderOnImage() Then
            Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "FixedHeaderOnImage", Me.FixedHeaderOnImage)
        End If
        If Me.ShouldSerializeFixedHeaderOffImage() Then
            Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "FixedHeaderOffImage", Me.FixedHeaderOffImage)
        End If
        If Me.ShouldSerializeFixedRowOnImage() Then
            Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "FixedRowOnImage", Me.FixedRowOnImage)
        End If
        If Me.ShouldSerializeFixedRowOffImage() Then
            Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "FixedRowOffImage", Me.FixedRowOffImage)
        End If
        If Me.ShouldSerializeColumnScrollbarSmallChange() Then
            ' Saved from the field, and restored into the field by the
            ' "ColumnScrollbarSmallChange" case.
            Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "ColumnScrollbarSmallChange", _columnScrollbarSmallChange)
        End If
        If Me.ShouldSerializeUseScrollWindow() Then
            Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "UseScrollWindow", _useScrollWindow)
        End If
        If Me.ShouldSerializeScrollBounds() Then
            Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "ScrollBounds", _scrollBounds)
        End If
        If Me.ShouldSerializeLoadStyle() Then
            Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "LoadStyle", _loadStyle)
        End If
        If Me.ShouldSerializeCaptionVisible() Then
            Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "CaptionVisible", _captionVisible)
        End If
        If Me.ShouldSerializeNewColumnLoadStyle() Then
            Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "NewColumnLoadStyle", _newColumnLoadStyle)
        End If
        If Me.ShouldSerializeNewBandLoadStyle() Then
            Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "NewBandLoadStyle", _newBandLoadStyle)
        End If
    End Sub

    ''' <summary>
    ''' Deserialization constructor. It reads the categories the same way GetObjectData does, with
    ''' -1 meaning all. It then calls Reset so that every setting missing from the stream ends at
    ''' its default, and walks each entry. Each DeserializeProperty call gets the current value, or
    ''' Nothing, as its fallback. An entry name that no case matches is ignored.
    ''' </summary>
    Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        Dim categories As PropertyCategories = If(TypeOf context.Context Is PropertyCategories, DirectCast(context.Context, PropertyCategories), CType(-1, PropertyCategories))
        Me.Reset()
        For Each entry As SerializationEntry In info
            ' The type is tested before the name because holder entries have numeric names and
            ' cannot appear in the Select Case below.
            If entry.ObjectType Is GetType(AppearanceHolder) Then
                ' Every AppearanceHolder entry written by GetObjectData has a name made only of
                ' digits, from index.ToString(). A non-numeric name would make Integer.Parse
                ' throw.
                Dim index As Integer = Integer.Parse(entry.Name)
                Dim holder As AppearanceHolder = DirectCast(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(AppearanceHolder), Nothing), AppearanceHolder)
                ' An index outside the current AppearanceHolders array, or a holder that comes
                ' back as Nothing, is dropped without error. For example, entry "7" is ignored
                ' when the array has 5 slots.
                If holder IsNot Nothing AndAlso index >= 0 AndAlso index < Me.AppearanceHolders.Length Then
                    Me.AppearanceHolders(index) = holder
                End If
            Else
                Select Case entry.Name
                    Case "Key"
                        Me.Key = DirectCast(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(String), Me.Key), String)
                    Case "Tag"
                        MyBase.DeserializeTag(entry)
                    ' GetObjectData never writes this entry, but it is still accepted. True maps
                    ' to AutoFitStyle.ResizeAllColumns and False to AutoFitStyle.None. The
                    ' fallback passed in is whether the current style is already ResizeAllColumns.
                    ' If a stream holds both entries, whichever is read later wins.
                    Case "AutoFitColumns"
                        Dim autoFitColumns As Boolean = DirectCast(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(Boolean), AutoFitStyle.ResizeAllColumns = _autoFitStyle), Boolean)
                        _autoFitStyle = If(autoFitColumns, AutoFitStyle.ResizeAllColumns, AutoFitStyle.None)
                    Case "AutoFitStyle"
                        ' Assigned to the field, matching GetObjectData, which saves _autoFitStyle
                        ' directly.
                        _autoFitStyle = DirectCast(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(AutoFitStyle), _autoFitStyle), AutoFitStyle)
                    Case "BorderStyle"
                        ' These simple settings go through their property setters, with the
                        ' current value, which is the default after Reset, as the fallback.
                        Me.BorderStyle = DirectCast(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(UIElementBorderStyle), Me.BorderStyle), UIElementBorderStyle)
                    Case "BorderStyleCaption"
                        Me.BorderStyleCaption = DirectCast(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(UIElementBorderStyle), Me.BorderStyleCaption), UIElementBorderStyle)
                    Case "InterBandSpacing"
                        Me.InterBandSpacing = DirectCast(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(Integer), Me.InterBandSpacing), Integer)
                    Case "MaxColScrollRegions"
                        Me.MaxColScrollRegions = DirectCast(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(Integer), Me.MaxColScrollRegions), Integer)
                    Case "MaxRowScrollRegions"
                        Me.MaxRowScrollRegions = DirectCast(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(Integer), Me.MaxRowScrollRegions), Integer)
                    Case "RowConnectorColor"
                        Me.RowConnectorColor = DirectCast(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(Color), Me.RowConnectorColor), Color)
                    Case "RowConnectorStyle"
                        Me.RowConnectorStyle = DirectCast(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(RowConnectorStyle), Me.RowConnectorStyle), RowConnectorStyle)
                    Case "TabNavigation"
                        Me.TabNavigation = DirectCast(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(TabNavigation), Me.TabNavigation), TabNavigation)
                    Case "ViewStyle"
                        Me.ViewStyle = DirectCast(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(ViewStyle), Me.ViewStyle), ViewStyle)
                    Case "ViewStyleBand"
                        Me.ViewStyleBand = DirectCast(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(ViewStyleBand), Me.ViewStyleBand), ViewStyleBand)
                    Case "Scrollbars"
                        Me.Scrollbars = DirectCast(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(Scrollbars), Me.Scrollbars), Scrollbars)
                    Case "Appearances"
                        ' Read only when the AppearanceCollection category is requested. Otherwise
                        ' the collection keeps whatever Reset left in place.
                        If (categories And PropertyCategories.AppearanceCollection) <> 0 Then
                            _appearances = DirectCast(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(AppearancesCollection), Nothing), AppearancesCollection)
                            _appearances = DirectCast(entry.Value, AppearancesCollection)
                        End If
                    Case "AddNewBox"
                        ' AddNewBox and GroupByBox are replaced with no category check, and the
                        ' fallback is Nothing. The field becomes Nothing if the entry cannot be
                        ' deserialized.
                        _addNewBox = DirectCast(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(AddNewBox), Nothing), AddNewBox)
                    Case "GroupByBox"
                        _groupByBox = DirectCast(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(GroupByBox), Nothing), GroupByBox)
                    Case "Bands"
                        ' Only the Bands category lets the stored bands replace _bands. Without
                        ' it, the band structure set up by Reset is kept.
                        If (categories And PropertyCategories.Bands) <> 0 Then
                            _bands = DirectCast(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(BandsCollection), Nothing), BandsCollection)
                        End If
                    Case "ColScrollRegions"
                        If (categories And PropertyCategories.ColScrollRegions) <> 0 Then
                            ' The handler is removed from the old collection before the field is
                            ' replaced, so the discarded collection no longer raises
                            ' SubObjectPropChanged into this layout.
                            If _colScrollRegions IsNot Nothing Then
                                RemoveHandler _colScrollRegions.SubObjectPropChanged, MyBase.SubObjectPropChangeHandler
                            End If
                            _colScrollRegions = DirectCast(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(ColScrollRegionsCollection), Nothing), ColScrollRegionsCollection)
                            ' The handler is attached only to a non-null result. It is what lets
                            ' property changes inside the loaded regions notify the layout. If the
                            ' entry deserializes to Nothing, the field stays Nothing and no
                            ' handler is attached.
                            If _colScrollRegions IsNot Nothing Then
                                AddHandler _colScrollRegions.SubObjectPropChanged, MyBase.SubObjectPropChangeHandler
                            End If
                        End If
                    Case "RowScrollRegions"
                        If (categories And PropertyCategories.RowScrollRegions) <> 0 Then
                            ' Same detach, replace and reattach order as for the column scroll
                            ' regions, under the RowScrollRegions category.
                            If _rowScrollRegions IsNot Nothing Then
                                RemoveHandler _rowScrollRegions.SubObjectPropChanged, MyBase.SubObjectPropChangeHandler
                            End If
                            _rowScrollRegions = DirectCast(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(RowScrollRegionsCollection), Nothing), RowScrollRegionsCollection)
                            If _rowScrollRegions IsNot Nothing Then
                                AddHandler _rowScrollRegions.SubObjectPropChanged, MyBase.SubObjectPropChangeHandler
                            End If
                        End If
                    Case "ValueLists"
                        If (categories And PropertyCategories.ValueLists) <> 0 Then
                            ' Value lists are replaced only when the ValueLists category is
                            ' requested.
                            _valuelists = DirectCast(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(ValueListsCollection), Nothing), ValueListsCollection)
                        End If
                    Case "Override"
                        ' The Override is read into overrideObj whenever present. No category
                        ' gates it.
                        overrideObj = DirectCast(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(UltraGridOverride), Nothing), UltraGridOverride)
                    Case "ScrollBarLook"
                        _scrollbarLook = DirectCast(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(Infragistics.Win.UltraWinScrollBar.ScrollBarLook), Nothing), Infragistics.Win.UltraWinScrollBar.ScrollBarLook)
                    Case "MaxBandDepth"
                        ' From here on, most scalar settings are written straight to their backing
                        ' fields, each with its current field value as the fallback.
                        _maxBandDepth = DirectCast(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(Integer), _maxBandDepth), Integer)
                    Case "PriorityScrolling"
                        _priorityScrolling = DirectCast(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(Boolean), _priorityScrolling), Boolean)
                    Case "ScrollStyle"
                        _scrollStyle = DirectCast(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(ScrollStyle), _scrollStyle), ScrollStyle)
                    Case "SummaryButtonImage"
                        ' Images are restored through their properties, with Nothing as the
                        ' fallback, rather than the current image.
                        Me.SummaryButtonImage = DirectCast(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(Image), Nothing), Image)
                    Case "FilterDropDownButtonImage"
                        Me.FilterDropDownButtonImage = DirectCast(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(Image), Nothing), Image)
                    Case "FilterDropDownButtonImageActive"
                        Me.FilterDropDownButtonImageActive = DirectCast(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(Image), Nothing), Image)
                    Case "UseFixedHeaders"
                        _useFixedHeaders = DirectCast(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(Boolean), _useFixedHeaders), Boolean)
                    Case "FixedHeaderOnImage"
                        Me.FixedHeaderOnImage = DirectCast(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(Image), Nothing), Image)
                    Case "FixedHeaderOffImage"
                        Me.FixedHeaderOffImage = DirectCast(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(Image), Nothing), Image)
                    Case "FixedRowOnImage"
                        Me.FixedRowOnImage = DirectCast(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(Image), Nothing), Image)
                    Case "FixedRowOffImage"
                        Me.FixedRowOffImage = DirectCast(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(Image), Nothing), Image)
                    Case "ColumnScrollbarSmallChange"
                        _columnScrollbarSmallChange = DirectCast(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(Integer), _columnScrollbarSmallChange), Integer)
                    Case "UseScrollWindow"
                        ' UseScrollWindow, ScrollBounds and LoadStyle are read into fields,
                        ' mirroring GetObjectData, which saves these fields directly.
                        _useScrollWindow = DirectCast(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(UseScrollWindow), _useScrollWindow), UseScrollWindow)
                    Case "ScrollBounds"
                        _scrollBounds = DirectCast(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(ScrollBounds), _scrollBounds), ScrollBounds)
                    Case "LoadStyle"
                        _loadStyle = DirectCast(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(LoadStyle), _loadStyle), LoadStyle)
                    Case "CaptionVisible"
                        ' CaptionVisible is a DefaultableBoolean, so the stored value may be
                        ' Default as well as True or False.
                        _captionVisible = DirectCast(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(DefaultableBoolean), _captionVisible), DefaultableBoolean)
                    Case "NewColumnLoadStyle"
                        ' The two load-style settings are restored into their fields. They are
                        ' separate from the nullable Friend override fields declared above, which
                        ' this constructor does not touch.
                        _newColumnLoadStyle = DirectCast(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(NewColumnLoadStyle), _newColumnLoadStyle), NewColumnLoadStyle)
                    Case "NewBandLoadStyle"
                        _newBandLoadStyle = DirectCast(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(NewBandLoadStyle), _newBandLoadStyle), NewBandLoadStyle)
                End Select
            End If
        Next
    End Sub

    ''' <summary>
    ''' Binary load of every category from an open stream. The caller still owns the stream and must
    ''' close it.
    ''' </summary>
    Public Sub Load(ByVal stream As Stream)
        Me.Load(stream, PropertyCategories.All)
    End Sub

    Public Sub Load(ByVal filename As String)
        ' The file is opened read-only. The FileStream constructor throws if the file cannot be
        ' opened, before the Try starts.
        Dim fileStream As New FileStream(filename, FileMode.Open, FileAccess.Read)
        Try
            Me.Load(fileStream)
        Finally
            fileStream.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Core binary path. The requested categories go into the StreamingContext, so both
    ''' GetObjectData and the deserialization constructor see them through context.Context. The
    ''' formatter is then handed to LoadHelper, which is shared with the XML path.
    ''' </summary>
    Public Sub Load(ByVal stream As Stream, ByVal propertyCategories As PropertyCategories)
        ' Checked up front, so a write-only or closed stream fails with an ArgumentException using
        ' localized text, before any formatter work is done.
        If Not stream.CanRead Then
            Throw New ArgumentException(Infragistics.Shared.SR.GetString("LE_ArgumentException_181"), Infragistics.Shared.SR.GetString("LE_ArgumentException_334"))
        End If
        Dim formatter As New BinaryFormatter(Nothing, New StreamingContext(StreamingContextStates.Persistence, propertyCategories))
        ' Simple assembly format means stored types are matched by assembly name without needing
        ' the exact full assembly identity.
        formatter.AssemblyFormat = FormatterAssemblyStyle.Simple
        Me.LoadHelper(stream, propertyCategories, formatter)
    End Sub

    Public Sub Load(ByVal filename As String, ByVal propertyCategories As PropertyCategories)
        ' Like Load(filename) above, but passes the caller's categories through. The file is
        ' always closed in Finally.
        Dim fileStream As New FileStream(filename, FileMode.Open, FileAccess.Read)
        Try
            Me.Load(fileStream, propertyCategories)
        Finally
            fileStream.Close()
        End Try
    End Sub

    ''' <summary>
    ''' SOAP (XML) counterpart of Load(stream). It loads every category from a stream the caller
    ''' owns.
    ''' </summary>
    Public Sub LoadFromXml(ByVal stream As Stream)
        Me.LoadFromXml(stream, PropertyCategories.All)
    End Sub

    Public Sub LoadFromXml(ByVal filename As String)
        ' Opens the file read-only and closes it in Finally, whatever the XML load does.
        Dim fileStream As New FileStream(filename, FileMode.Open, FileAccess.Read)
        Try
            Me.LoadFromXml(fileStream)
        Finally
            fileStream.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Same steps as the binary Load, with a SoapFormatter instead. The categories still reach
    ''' GetObjectData and the constructor through the StreamingContext, and LoadHelper does the
    ''' rest.
    ''' </summary>
    Public Sub LoadFromXml(ByVal stream As Stream, ByVal propertyCategories As PropertyCategories)
        If Not stream.CanRead Then
            Throw New ArgumentException(Infragistics.Shared.SR.GetString("LE_ArgumentException_181"), Infragistics.Shared.SR.GetString("LE_ArgumentException_334"))
        End If
        Dim formatter As New SoapFormatter(Nothing, New StreamingContext(StreamingContextStates.Persistence, propertyCategories))
        formatter.AssemblyFormat = FormatterAssemblyStyle.Simple
        Me.LoadHelper(stream, propertyCategories, formatter)
    End Sub

    Public Sub LoadFromXml(ByVal filename As String, ByVal propertyCategories As PropertyCategories)
        ' The category-filtered XML load from a file. The stream is closed in Finally even if
        ' deserialization fails.
        Dim fileStream As New FileStream(filename, FileMode.Open, FileAccess.Read)
        Try
            Me.LoadFromXml(fileStream, propertyCategories)
        Finally
            fileStream.Close()
        End Try
    End Sub

#End Region

End Class
