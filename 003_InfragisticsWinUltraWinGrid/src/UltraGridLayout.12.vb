' Provides the part of the grid layout that works out which row a page up or page down should land
' on, and bumps sort versions. It also tracks nested InitializeRow suspension per row and supplies
' two row comparers and the design-time type converters. A filter-operator combo editor sends
' mouse wheel input to its open operator list. The file also holds the display-layout subclass and
' the keyed, serializable Layouts collection with its typed enumerator. Every layout added through
' that collection is bound to the collection's grid and has its property changes passed on upward.
' The last two classes hold page header, footer and clipping settings used while printing, and a
' per-page snapshot of them.
#Region "Imports"

Imports System
Imports System.Collections
Imports System.ComponentModel
Imports System.ComponentModel.Design.Serialization
Imports System.Globalization
Imports System.Reflection
Imports System.Runtime.Serialization
Imports Infragistics.Shared
Imports Infragistics.Win

#End Region


#Region "UltraGridLayout"
''' <summary>
''' Layout object for UltraGrid.
''' </summary>
Partial Public Class UltraGridLayout

#Region "Private Vars"

    '  the grid, set via InitGrid method
    '

#End Region

    ''' <summary>
    ''' Returns the row to move to for a page up or page down action, scrolling
    ''' the active row scroll region when needed.
    ''' </summary>
    Friend Function PerformPageUpDownHelper(ByVal action As UltraGridAction, ByVal startRow As UltraGridRow) As UltraGridRow
        ' cellNavigation is true only for the two cell actions, and it is passed unchanged to
        ' every visible-row lookup below.
        Dim scrollRegion As RowScrollRegion = _grid.ActiveRowScrollRegion
        Dim cellNavigation As Boolean = UltraGridAction.PageUpCell = action OrElse UltraGridAction.PageDownCell = action

        ' With no start row, the first visible row of the first band is used, so the action still
        ' works when nothing is active.
        If startRow Is Nothing AndAlso Not Bands Is Nothing AndAlso Bands.Count > 0 Then
            startRow = scrollRegion.GetFirstVisibleRow(Bands(0), cellNavigation, False)
        End If

        Dim newRow As UltraGridRow = Nothing

        ' If either the start row or the active scroll region is missing, newRow stays Nothing and
        ' Nothing is returned, so callers must handle a null result.
        If Not startRow Is Nothing AndAlso Not scrollRegion Is Nothing Then
            If UltraGridAction.PageUpCell = action OrElse UltraGridAction.PageUpRow = action Then
                ' The third lookup argument is the negation of whether the start row is fixed on
                ' top, so rows fixed at the top are looked up differently from scrolling rows.
                Dim fixedOnTop As Boolean = FixedRowStyle.Top = startRow.FixedResolvedLocation
                Dim firstVisibleRow As UltraGridRow = scrollRegion.GetFirstVisibleRow(startRow.Band, cellNavigation, Not fixedOnTop)

                ' A scrolling start row that is not yet the first visible row moves to that row
                ' without scrolling. Only when it already is the first visible row, or no row is
                ' visible, does the region scroll one page up. So a first Page Up goes to the top
                ' of the view and a second one scrolls.
                If (Not fixedOnTop AndAlso startRow Is firstVisibleRow) OrElse firstVisibleRow Is Nothing Then
                    scrollRegion.KybdScroll(System.Windows.Forms.ScrollEventType.LargeDecrement)
                    newRow = scrollRegion.GetFirstVisibleRow(startRow.Band, cellNavigation, True)
                    ' If scrolling produced no row or the same row, as at the very top of the
                    ' data, the lookup is retried with the third argument False so that a row is
                    ' still returned.
                    If newRow Is Nothing OrElse newRow Is startRow Then
                        newRow = scrollRegion.GetFirstVisibleRow(startRow.Band, cellNavigation, False)
                    End If
                Else
                    newRow = firstVisibleRow
                End If
            ElseIf UltraGridAction.PageDownCell = action OrElse UltraGridAction.PageDownRow = action Then
                Dim fixedOnBottom As Boolean = FixedRowStyle.Bottom = startRow.FixedResolvedLocation
                Dim lastVisibleRow As UltraGridRow = scrollRegion.GetLastVisibleRow(startRow.Band, cellNavigation, Not fixedOnBottom)

                ' When the start row is both the last visible row and the last row overall, Page
                ' Down returns it unchanged rather than trying to scroll past the end.
                If Not lastVisibleRow Is Nothing AndAlso startRow Is lastVisibleRow AndAlso ViewStyleImpl.IsLastRow(lastVisibleRow) Then
                    newRow = lastVisibleRow
                ElseIf Not fixedOnBottom AndAlso (startRow Is lastVisibleRow OrElse lastVisibleRow Is Nothing) Then
                    scrollRegion.KybdScroll(System.Windows.Forms.ScrollEventType.LargeIncrement)
                    newRow = scrollRegion.GetLastVisibleRow(startRow.Band, cellNavigation, True)
                    ' If scrolling produced nothing new, the lookup is retried with the third
                    ' argument False.
                    If newRow Is Nothing OrElse newRow Is startRow Then
                        newRow = scrollRegion.GetLastVisibleRow(startRow.Band, cellNavigation, False)
                    End If
                Else
                    newRow = lastVisibleRow
                End If
            End If
        End If

        Return newRow
    End Function

    ''' <summary>
    ''' Bumps the sort version of every band that has sorted columns.
    ''' </summary>
    Friend Sub BumpSortVersionNumber()
        ' With no bands collection, nothing is bumped and DirtyGridElement is not called either.
        If Me._bands Is Nothing Then
            Return
        End If

        For Each band As UltraGridBand In Me._bands
            ' Only bands with sorted columns are touched. Both the sort version and the group-by
            ' hierarchy version change, so anything compared against either number sees a change.
            If band.HasSortedColumns Then
                band.SortedColumns.BumpSortVersion()
                band.BumpGroupByHierarchyVersion()
            End If
        Next

        ' The grid element is dirtied once, after all bands have been processed, rather than once
        ' per band.
        DirtyGridElement(True)
    End Sub

    ' Rows for which the InitializeRow processing is currently suspended.

    Friend Function SuspendInitializeRowFor(ByVal row As UltraGridRow) As Boolean

        ' Suspended rows form a stack: the newest is kept in initializeRowSuspendedFor and earlier
        ' ones in the list. The return value is True when the row was already suspended, so a
        ' caller can tell that an outer call holds the suspension. Example: suspending A gives
        ' field A and returns False. Then suspending B gives list [A], field B and returns False.
        ' Suspending A again returns True and changes nothing.
        If initializeRowSuspendedFor Is Nothing Then
            initializeRowSuspendedFor = row
            Return False
        Else
            If row Is initializeRowSuspendedFor Then
                Return True
            Else
                If initializeRowSuspendedFor_List Is Nothing Then
                    initializeRowSuspendedFor_List = New ArrayList
                Else
                    If initializeRowSuspendedFor_List.Contains(row) Then
                        Return True
                    End If
                End If
                ' The current row is pushed onto the list before it is replaced, so it can be
                ' restored when the newer row resumes.
                initializeRowSuspendedFor_List.Add(initializeRowSuspendedFor)
                initializeRowSuspendedFor = row
                Return False
            End If
        End If
    End Function 'SuspendInitializeRowFor

    Friend Function IsInitializeRowSuspendedFor(ByVal row As UltraGridRow) As Boolean

        ' A row counts as suspended whether it is the newest entry or an older one held in the
        ' list.
        Return ((row Is initializeRowSuspendedFor) OrElse _
            ((Not initializeRowSuspendedFor_List Is Nothing) AndAlso initializeRowSuspendedFor_List.Contains(row)))
    End Function 'IsInitializeRowSuspendedFor

    Friend Sub ResumeInitializeRowFor(ByVal row As UltraGridRow)

        ' Resuming the newest row pops the last list entry back into the field. Example: field B
        ' with list [A] becomes field A with the list set to Nothing. Resuming an older row just
        ' removes it from the list, so resumes need not come in reverse order.
        If row Is initializeRowSuspendedFor Then
            initializeRowSuspendedFor = Nothing
            If Not initializeRowSuspendedFor_List Is Nothing Then
                Dim i As Int32 = initializeRowSuspendedFor_List.Count - 1
                If i >= 0 Then
                    initializeRowSuspendedFor = CType(initializeRowSuspendedFor_List(i), UltraGridRow)
                    initializeRowSuspendedFor_List.RemoveAt(i)
                End If
                ' i = 0 means the only list entry has just been popped, so the now-empty list is
                ' released.
                If i = 0 Then
                    initializeRowSuspendedFor_List = Nothing
                End If
            End If
        Else
            If Not initializeRowSuspendedFor_List Is Nothing Then
                initializeRowSuspendedFor_List.Remove(row)
                ' The list is dropped once empty, so IsInitializeRowSuspendedFor only has to test
                ' the field.
                If initializeRowSuspendedFor_List.Count = 0 Then
                    initializeRowSuspendedFor_List = Nothing
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' The four appearance property ids are in the same order as the LayoutAppearanceIndex members
    ''' declared at the end of this class.
    ''' </summary>
    Private Shared ReadOnly AppearancePropIds() As PropertyIds = {PropertyIds.Appearance, PropertyIds.CaptionAppearance, PropertyIds.SplitterBarHorizontalAppearance, PropertyIds.SplitterBarVerticalAppearance}

#Region "ListIndexComparer"

    ''' <summary>
    ''' Comparer for two rows within the same band based on list index of the rows.
    ''' (Currently, it also compares the parent rows' list indexes assuming that the 
    ''' rows are child rows of the same parent row).
    ''' </summary>
    Friend Class ListIndexComparer
        Implements IComparer

#Region "AncestorRowIndexComparer"

        ''' <summary>
        ''' When both rows have parents, the parents are compared first, recursively, so rows are
        ''' ordered by their ancestors' list indexes before their own. Example: parents with
        ''' ListIndex 2 and 5 give -1 whatever the rows' own indexes are. If only one row has a
        ''' parent, the ancestor step is skipped.
        ''' </summary>
        Private Function AncestorRowIndexComparer( _
            ByVal row1 As UltraGridRow, ByVal row2 As UltraGridRow) As Integer

            If Nothing IsNot row1.ParentRow AndAlso Nothing IsNot row2.ParentRow Then
                Dim compareResult As Integer
                compareResult = _
                    AncestorRowIndexComparer(row1.ParentRow, row2.ParentRow)

                If 0 <> compareResult Then
                    Return compareResult
                End If
            End If

            ' Only the sign matters, so explicit -1, 0 and 1 are returned instead of subtracting
            ' the indexes.
            Dim row1ListIndex As Integer = row1.ListIndex, _
                row2ListIndex As Integer = row2.ListIndex
            If row1ListIndex < row2ListIndex Then
                Return -1
            End If
            If row1ListIndex > row2ListIndex Then
                Return 1
            End If

            Return 0
        End Function

#End Region ' AncestorRowIndexComparer

#Region "ImplementIComparer"

        Public Function Compare(ByVal x As Object, ByVal y As Object) As Int32 _
            Implements IComparer.Compare

            ' TryCast turns anything that is not a row into Nothing instead of throwing.
            Dim row1 As UltraGridRow = TryCast(x, UltraGridRow)
            Dim row2 As UltraGridRow = TryCast(y, UltraGridRow)

            If Nothing IsNot row1 AndAlso Nothing IsNot row2 Then
                Return AncestorRowIndexComparer(row1, row2)
            End If

            ' If either argument is Nothing or not a row, the result is always -1.
            Return -1
        End Function

#End Region ' ImplementIComparer

        Public Sub New()
        End Sub

    End Class

#End Region ' ListIndexComparer

#Region "LayoutTypeConverter"

    ''' <summary>
    ''' Type converter for the UltraGridLayout class.
    ''' </summary>
    Public NotInheritable Class LayoutTypeConverter
        Inherits ExpandableObjectConverter

        Public Overrides Function CanConvertTo(ByVal context As ITypeDescriptorContext, ByVal destinationType As Type) As Boolean
            ' Reporting InstanceDescriptor support lets designer code serialization emit a
            ' constructor call for a layout.
            If destinationType Is GetType(InstanceDescriptor) Then
                Return True
            End If

            Return MyBase.CanConvertTo(context, destinationType)
        End Function

        Public Overrides Function ConvertTo(ByVal context As ITypeDescriptorContext, ByVal culture As CultureInfo, ByVal value As Object, ByVal destinationType As Type) As Object
            If destinationType Is Nothing Then
                Throw New ArgumentNullException(SR.GetString("LE_ArgumentNullException_20"))
            End If

            If destinationType Is GetType(InstanceDescriptor) AndAlso TypeOf value Is UltraGridLayout Then
                Dim layout As UltraGridLayout = DirectCast(value, UltraGridLayout)
                Dim ctor As ConstructorInfo
                ' A layout whose key is non-empty is recreated through the String constructor so
                ' that the key is kept; otherwise the parameterless constructor is used.
                Dim hasKey As Boolean = Not layout.Key Is Nothing AndAlso layout.Key.Length > 0

                If hasKey Then
                    ctor = GetType(UltraGridLayout).GetConstructor(New Type() {GetType(String)})
                Else
                    ctor = GetType(UltraGridLayout).GetConstructor(New Type() {})
                End If

                If Not ctor Is Nothing Then
                    If hasKey Then
                        ' The last argument False marks the descriptor as incomplete, so the
                        ' serializer still writes the layout's remaining properties after the
                        ' constructor call.
                        Return New InstanceDescriptor(ctor, New Object() {layout.Key}, False)
                    End If

                    Return New InstanceDescriptor(ctor, New Object() {}, False)
                End If
            End If

            ' Any other destination type, any non-layout value, or a constructor that cannot be
            ' found falls through to the base converter.
            Return MyBase.ConvertTo(context, culture, value, destinationType)
        End Function

        Public Sub New()
        End Sub
    End Class

#End Region ' LayoutTypeConverter

#Region "DisplayLayoutTypeConverter"

    ''' <summary>
    ''' Type converter for the DisplayLayout of a grid. Hides properties that
    ''' do not apply to drop downs.
    ''' </summary>
    Public NotInheritable Class DisplayLayoutTypeConverter
        Inherits ExpandableObjectConverter

        Public Overrides Function GetProperties(ByVal context As ITypeDescriptorContext, ByVal value As Object, ByVal attributes() As Attribute) As PropertyDescriptorCollection
            Dim props As PropertyDescriptorCollection = MyBase.GetProperties(context, value, attributes)
            Dim layout As UltraGridLayout = TryCast(value, UltraGridLayout)

            ' Filtering applies only when the layout's grid is a drop down; grid layouts get the
            ' base property list unchanged.
            If Not props Is Nothing AndAlso Not layout Is Nothing AndAlso TypeOf layout._grid Is UltraDropDownBase Then
                Dim count As Integer = 0
                Dim i As Integer
                ' The first pass counts the kept properties so that the array can be sized
                ' exactly. Example: 40 properties with 3 filtered out gives an array of 37.
                For i = 0 To props.Count - 1
                    If Not FilterOutProperty(props(i)) Then
                        count += 1
                    End If
                Next

                Dim filteredProps(count - 1) As PropertyDescriptor
                Dim index As Integer = 0
                For j As Integer = 0 To props.Count - 1
                    If Not FilterOutProperty(props(j)) Then
                        filteredProps(index) = props(j)
                        index += 1
                    End If
                Next

                Return New PropertyDescriptorCollection(filteredProps)
            End If

            Return props
        End Function

        Private Function FilterOutProperty(ByVal pd As PropertyDescriptor) As Boolean
            ' Properties are matched by display name, not by their underlying name.
            Select Case pd.DisplayName
                Case "AddNewBox", "GroupByBox", "InterBandSpacing", "Key", "MaxColScrollRegions", _
                    "MaxRowScrollRegions", "RowConnectorColor", "RowConnectorStyle", "TabNavigation", _
                    "ValueLists", "ViewStyle", "ViewStyleBand"
                    Return True
            End Select

            Return False
        End Function

        Public Sub New()
        End Sub
    End Class

#End Region ' DisplayLayoutTypeConverter

#Region "FilterOperandEditorWithCombo"

    ''' <summary>
    ''' An editor for filter operands that gives mouse wheel input to the filter operator list while
    ''' that list is dropped down.
    ''' </summary>
    Private Class FilterOperandEditorWithCombo
        Inherits EditorWithCombo

        Friend Sub New()
        End Sub

        Protected Overrides Sub OnTextBoxMouseWheel(ByVal e As System.Windows.Forms.MouseEventArgs)
            ' Outside edit mode there is no element being edited, so the wheel goes straight to
            ' the base handler.
            Dim element As EmbeddableUIElementBase = If(Me.IsInEditMode, Me.ElementBeingEdited, Nothing)

            If Not element Is Nothing Then
                Dim filterCellElement As FilterCellUIElement = DirectCast(element.GetAncestor(GetType(FilterCellUIElement)), FilterCellUIElement)
                Dim filterCell As UltraGridFilterCell = If(Not filterCellElement Is Nothing, TryCast(filterCellElement.Cell, UltraGridFilterCell), Nothing)

                If Not filterCell Is Nothing Then
                    ' The value list comes from the column's filter operator owner for this filter
                    ' cell.
                    Dim filterValueList As ValueList = TryCast(filterCell.Column.FilterOperatorEditorOwnerInfo.GetValueList(filterCell), ValueList)

                    ' Only an open list takes the wheel; the base handler is then skipped, so the
                    ' operand text is not changed by the same wheel action.
                    If Not filterValueList Is Nothing AndAlso DirectCast(filterValueList, IValueList).IsDroppedDown Then
                        filterValueList.ProcessOnMouseWheel(e)
                        Return
                    End If
                End If
            End If

            MyBase.OnTextBoxMouseWheel(e)
        End Sub
    End Class

#End Region ' FilterOperandEditorWithCombo

#Region "RowComparerByRelation"

    ''' <summary>
    ''' Orders rows so that related rows compare through their ancestors: the first pair of
    ''' ancestors at the same hierarchy level decides by Index. Hierarchy depth decides only if no
    ''' such pair settles it.
    ''' </summary>
    Private Class RowComparerByRelation
        Implements IComparer

        Friend Sub New()
        End Sub

        ''' <summary>
        ''' sameLevelRowsComparisonOnly is True on recursive calls, where rows at different levels
        ''' give 0 (no decision) so the search can go on up the chains. Example: a child of a
        ''' top-level row with Index 3, compared with a top-level row with Index 1, compares the
        ''' parent with that row at level 0 and returns 1, so the child sorts after it.
        ''' </summary>
        Private Function CompareHelper(ByVal x As UltraGridRow, ByVal y As UltraGridRow, ByVal sameLevelRowsComparisonOnly As Boolean) As Integer
            Dim result As Integer

            If Not x.ParentRow Is Nothing Then
                result = CompareHelper(x.ParentRow, y, True)
                If result <> 0 Then
                    Return result
                End If
            End If

            If Not y.ParentRow Is Nothing Then
                result = CompareHelper(x, y.ParentRow, True)
                If result <> 0 Then
                    Return result
                End If
            End If

            ' A difference in hierarchy level is decisive only in the outer call; there the
            ' shallower row sorts first.
            result = x.OverallHierarchyLevel.CompareTo(y.OverallHierarchyLevel)
            If result <> 0 Then
                If Not sameLevelRowsComparisonOnly Then
                    Return result
                End If

                Return 0
            End If

            ' Rows at the same level are ordered by Index, not ListIndex.
            Return x.Index.CompareTo(y.Index)
        End Function

        Public Function Compare(ByVal xVal As Object, ByVal yVal As Object) As Integer Implements IComparer.Compare
            Dim row1 As UltraGridRow = TryCast(xVal, UltraGridRow)
            Dim row2 As UltraGridRow = TryCast(yVal, UltraGridRow)

            ' The same reference, or two Nothings, compare equal. Otherwise a Nothing or non-row
            ' argument sorts first.
            If row1 Is row2 Then
                Return 0
            End If

            If row1 Is Nothing Then
                Return -1
            End If

            If row2 Is Nothing Then
                Return 1
            End If

            Return CompareHelper(row1, row2, False)
        End Function
    End Class

#End Region ' RowComparerByRelation

#Region "LayoutAppearanceIndex Enum"

    ''' <summary>
    ''' LayoutAppearanceIndex enum - allows for easy access into
    ''' the layout appearance holder object
    ''' </summary>
    Friend Enum LayoutAppearanceIndex
        ''' <summary>
        ''' Default is bracketed because it is a Visual Basic keyword. The members take the values 0
        ''' to 3 in the order shown.
        ''' </summary>
        [Default]
        Caption
        SplitterBarHorizontalAppearance
        SplitterBarVerticalAppearance
    End Enum
#End Region

End Class
#End Region

#Region "UltraGridDisplayLayout"

''' <summary>
''' Class used for the DisplayLayout property of the UltraGrid control.
''' </summary>
<Serializable(), TypeConverter(GetType(UltraGridLayout.DisplayLayoutTypeConverter))> _
Public Class UltraGridDisplayLayout
    Inherits UltraGridLayout

#Region "Constructor"

    ''' <summary>
    ''' Initializes a new instance of the UltraGridDisplayLayout class.
    ''' </summary>
    Public Sub New()

    End Sub

    ''' <summary>
    ''' Deserializes an "UltraGridDisplayLayout"
    ''' </summary>
    ''' <param name="info">Serialization Information</param>
    ''' <param name="context">Stream Context</param>
    Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        ' Deserialization is handled entirely by the base layout constructor.
        MyBase.New(info, context)

    End Sub
#End Region ' Constructor

#Region "Overrides of UltraGridLayout"
    ''' <summary>
    ''' For an UltraGridDisplayLayout we want to return String.Empty
    ''' </summary>
    Public Overrides Function ToString() As String
        ' The display layout always shows empty text, whatever its key.
        Return String.Empty
    End Function

#End Region ' Overrides of UltraGridLayout
End Class

#End Region 'UltraGridDisplayLayout

#Region "LayoutsCollection"

''' <summary>
''' The Layouts collection.
''' </summary>
<Serializable(), ListBindable(False)> _
Public Class LayoutsCollection
    Inherits KeyedSubObjectsCollectionBase
    Implements IList
    Implements System.ICloneable
    Implements System.Runtime.Serialization.ISerializable


    ''' <summary>
    ''' The capacity starts at 5 and is reported through InitialCapacity. A larger serialized Count
    ''' raises it during deserialization.
    ''' </summary>
    Private _initialCapacity As Int32 = 5
    ''' <summary>
    ''' Nothing until InitGrid is called. Layouts added before then are bound to Nothing and rebound
    ''' when InitGrid runs.
    ''' </summary>
    Private _grid As UltraGridBase = Nothing

    Public Sub New()

    End Sub

    ''' <summary>
    ''' Initializes a new instance of the LayoutsCollection class with a specified initial capacity.
    ''' </summary>
    ''' <param name="initialCapacity">Initial capacity of the collection.</param>
    Friend Sub New(ByVal initialCapacity As Int32)

        Me._initialCapacity = initialCapacity

    End Sub

    ''' <summary>
    ''' Stores the grid and rebinds every layout already present. Layouts added later get it through
    ''' AddLayoutHelper.
    ''' </summary>
    Friend Sub InitGrid(ByVal grid As UltraGridBase)
        Me._grid = grid

        ' Initialize the layouts that are already in the collection.
        Dim i As Int32
        For i = 0 To Me.Count - 1
            Dim layout As UltraGridLayout = Me(i)
            If Not layout Is Nothing Then
                layout.InitGrid(grid)
            End If
        Next i
    End Sub

    ''' <summary>
    ''' Gets the UltraGridBase control that the layout collection belongs to.
    ''' </summary>
    Public ReadOnly Property Grid() As UltraGridBase
        Get
            Return Me._grid
        End Get
    End Property

    ''' <summary>
    ''' The order is: bind to the current grid, hook the change handler so that layout changes come
    ''' back through OnSubObjectPropChanged, add, then raise the Add notification. The index
    ''' returned by InternalAdd is passed back.
    ''' </summary>
    Friend Function AddLayoutHelper(ByVal layout As UltraGridLayout) As Integer
        layout.InitGrid(Me.Grid)

        Dim retVal As Integer

        AddHandler layout.SubObjectPropChanged, Me.SubObjectPropChangeHandler

        retVal = Me.InternalAdd(layout)

        Me.NotifyPropChange(PropertyIds.Add)

        Return retVal
    End Function

    ''' <summary>
    ''' Passes the deserialization-complete notice on to each layout in collection order.
    ''' </summary>
    Friend Overloads Sub OnDeserializationComplete()

        Dim i As Int32
        For i = 0 To Me.Count - 1
            Me(i).OnDeserializationComplete()
        Next
    End Sub

    ''' <summary>
    ''' Clones the collection
    ''' </summary>
    Private Function ClonePriv() As [Object] Implements System.ICloneable.Clone
        ' Each layout is copied into a new instance through InitializeFrom with all property
        ' categories, so the clone shares no layout objects. The new collection has no grid, so
        ' its layouts are bound to Nothing.
        Dim newCollection As New LayoutsCollection

        Dim i As Int32
        For i = 0 To Me.Count - 1
            Dim newLayout As New UltraGridLayout

            newLayout.InitializeFrom(Me(i), PropertyCategories.All)

            newCollection.AddLayoutHelper(newLayout)
        Next

        Return newCollection
    End Function ' Clone

    ''' <summary>
    ''' Overriden: Initial capacity for collection
    ''' </summary>
    <Browsable(False)> _
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Protected Overrides ReadOnly Property InitialCapacity() As Int32
        Get
            Return Me._initialCapacity
        End Get
    End Property

    ''' <summary>
    ''' Overriden. Returns false.
    ''' </summary>
    Public Overrides ReadOnly Property IsReadOnly() As Boolean
        Get
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Gets the element at a specified position within the collection.
    ''' </summary>
    ''' <remarks>
    ''' <p class="body">Read-only in <see cref="LayoutsCollection"/>. Use the indexer that
    ''' returns UltraGridLayout instead.</p>
    ''' </remarks>
    Private Property Ilayout_Item(ByVal index As Int32) As [Object] Implements System.Collections.IList.Item
        Get
            ' Reading through IList works like the typed indexer, but assigning always throws
            ' NotSupportedException.
            Return MyBase.GetItem(index)
        End Get
        Set(ByVal Value As [Object])
            Throw New NotSupportedException(SR.GetString("LE_NotSupportedException_186"))
        End Set
    End Property

    ''' <summary>
    ''' Gets the <see cref="UltraGridLayout"/> instance in the collection at a specified position.
    ''' </summary>
    ''' <exception cref="ArgumentOutOfRangeException"></exception>
    Default Public Overloads ReadOnly Property Item(ByVal index As Int32) As UltraGridLayout
        Get
            Return CType(GetItem(index), UltraGridLayout)
        End Get
    End Property

    ''' <summary>
    ''' Gets the <see cref="UltraGridLayout"/> instance in the collection with a specified key.
    ''' </summary>
    Default Public Overloads ReadOnly Property Item(ByVal key As String) As UltraGridLayout
        Get
            ' The key lookup is done by the base GetItem overload taking a String.
            Return DirectCast(Me.GetItem(key), UltraGridLayout)
        End Get
    End Property


    ''' <summary>
    ''' Creates a layout with no key; keyed layouts come from Add(String).
    ''' </summary>
    Public Overloads Function Add() As UltraGridLayout

        Dim layout As New UltraGridLayout()

        Me.AddLayoutHelper(layout)

        Return layout

    End Function

    Public ReadOnly Property IsFixedSize() As Boolean Implements System.Collections.IList.IsFixedSize
        Get
            Return False
        End Get
    End Property

    Private Overloads Sub GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext) Implements ISerializable.GetObjectData
        ' Count is written first and each layout follows under its index as the name ("0", "1",
        ' …). The tag is written last.
        Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "Count", Me.Count)

        Dim i As Int32
        For i = 0 To Me.Count - 1
            Dim layout As New UltraGridLayout
            layout = Me(i)
            Infragistics.Shared.Serialization.Utils.SerializeProperty(info, i.ToString, layout)
        Next

        Me.SerializeTag(info)
    End Sub

    Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        ' Get the serialization info enumerator
        '
        Dim infoEnumerator As SerializationInfoEnumerator = info.GetEnumerator()

        Do While infoEnumerator.MoveNext()

            Dim entry As SerializationEntry = infoEnumerator.Current

            ' Layout entries are recognised by their recorded type, not by name. They are added in
            ' the order the enumerator returns them, and each is hooked and bound like any other
            ' add.
            If entry.ObjectType Is GetType(UltraGridLayout) Then
                Dim layout As UltraGridLayout = DirectCast(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(UltraGridLayout), Nothing), UltraGridLayout)
                If Not layout Is Nothing Then
                    Me.AddLayoutHelper(layout)
                End If
            Else
                Select Case entry.Name
                    Case "Count"
                        ' Count only raises the initial capacity, never lowers it. Example: a
                        ' Count of 3 leaves the capacity at 5, while 12 raises it to 12.
                        Me._initialCapacity = Math.Max(Me._initialCapacity, DirectCast(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(Integer), Me._initialCapacity), Int32))
                    Case "Tag"
                        Me.DeserializeTag(entry)
                End Select
            End If
        Loop
    End Sub

    ''' <summary>
    ''' Adds a Layout object to the end of the Layouts collection.
    ''' </summary>
    ''' <param name="layout">The layout to add.</param>
    Public Overloads Sub Add(ByVal layout As UltraGridLayout)
        ' A display layout cannot be added. A Nothing value passes this check and is rejected by
        ' the IList Add below.
        If Not layout Is Nothing AndAlso layout.IsDisplayLayout Then
            Throw New NotSupportedException(SR.GetString("LE_NotSupportedException_187"))
        End If

        Me.Add(CType(layout, [Object]))
    End Sub

    ''' <summary>
    ''' Both Nothing and non-layout values throw ArgumentException before anything is hooked or
    ''' added.
    ''' </summary>
    Private Overloads Function Add(ByVal value As [Object]) As Int32 Implements System.Collections.IList.Add
        If value Is Nothing Then
            Throw New ArgumentException(SR.GetString("LE_ArgumentException_188"))
        End If

        Dim layout As UltraGridLayout = TryCast(value, UltraGridLayout)
        If layout Is Nothing Then
            Throw New ArgumentException(SR.GetString("LER_Exception_320", value.GetType().Name))
        End If

        Return Me.AddLayoutHelper(layout)
    End Function

    Private Overloads Sub Insert(ByVal index As Int32, ByVal value As [Object]) Implements System.Collections.IList.Insert
        If value Is Nothing Then
            Throw New ArgumentException(SR.GetString("LE_ArgumentException_188"))
        End If

        Dim layout As UltraGridLayout = TryCast(value, UltraGridLayout)
        If layout Is Nothing Then
            Throw New ArgumentException(SR.GetString("LER_Exception_320", value.GetType().Name))
        End If

        ' Listen to the property change.
        '
        AddHandler layout.SubObjectPropChanged, Me.SubObjectPropChangeHandler

        Me.InternalInsert(index, layout)
    End Sub

    ''' <summary>
    ''' Inserts a Layout object at a specific location in the Layouts collection.
    ''' </summary>
    ''' <param name="index">Position at which to insert the layout.</param>
    ''' <param name="layout">The layout to insert.</param>
    Public Overloads Sub Insert(ByVal index As Int32, ByVal layout As UltraGridLayout)
        Me.Insert(index, CType(layout, [Object]))
    End Sub

    ''' <summary>
    ''' Removes a Layout object from the Layouts collection. Ranks of the
    ''' following objects in the collection are moved down by one.
    ''' </summary>
    ''' <param name="layout">The layout to remove.</param>
    Public Overloads Sub Remove(ByVal layout As UltraGridLayout)
        ' Sends the call through the object overload so that the validation and unhooking happen
        ' in one place.
        Me.Remove(CType(layout, [Object]))
    End Sub

    ''' <summary>
    ''' Removes a Layout object from the Layouts collection.
    ''' </summary>
    ''' <param name="value">The layout to remove.</param>
    Public Overloads Sub Remove(ByVal value As [Object]) Implements System.Collections.IList.Remove
        If value Is Nothing Then
            Throw New ArgumentException(SR.GetString("LE_ArgumentException_189"))
        End If

        Dim layout As UltraGridLayout = TryCast(value, UltraGridLayout)
        If layout Is Nothing Then
            Throw New ArgumentException(SR.GetString("LER_Exception_321", value.GetType().Name))
        End If

        ' Unhook
        '
        RemoveHandler layout.SubObjectPropChanged, Me.SubObjectPropChangeHandler

        Me.InternalRemove(layout)
    End Sub

    ''' <summary>
    ''' Removes a Layout object from the specified location in the Layouts collection.
    ''' </summary>
    ''' <param name="index">Position of the layout to remove.</param>
    Public Sub RemoveAt(ByVal index As Int32) Implements System.Collections.IList.RemoveAt
        ' Negative indexes and indexes beyond Count throw ArgumentException before anything is
        ' changed.
        If index > Me.Count OrElse _
            index < 0 Then
            Throw New ArgumentException(SR.GetString("LE_ArgumentException_116"))
        End If

        ' The layout is fetched before removal so its handler can still be unhooked after it
        ' leaves the collection.
        Dim layout As UltraGridLayout = Me(index)

        Me.InternalRemoveAt(index)

        If Not layout Is Nothing Then
            ' Unhook
            '
            RemoveHandler layout.SubObjectPropChanged, Me.SubObjectPropChangeHandler
        End If
    End Sub

    ''' <summary>
    ''' Overloaded. Adds the specified key to the collection.
    ''' </summary>
    ''' <param name="key">Key to be added to the collection.</param>
    ''' <returns>A reference to the UltraGridLayout instance added to the collection.</returns>
    Public Overloads Function Add(ByVal key As String) As UltraGridLayout
        ' The duplicate-key check runs before the layout is created, so a failure leaves the
        ' collection unchanged.
        Me.ValidateKeyDoesNotExist(key)
        Dim layout As New UltraGridLayout(key)
        Me.AddLayoutHelper(layout)
        Return layout
    End Function

    ''' <summary>
    ''' Removes all LayoutObjects from the Layouts collection.
    ''' </summary>
    Public Sub Clear() Implements System.Collections.IList.Clear
        Dim i As Int32
        ' Every layout is unhooked before the clear, because afterwards the items can no longer be
        ' reached by index.
        For i = 0 To Me.Count - 1
            ' Unhook
            '
            RemoveHandler Me(i).SubObjectPropChanged, Me.SubObjectPropChangeHandler
        Next

        Me.InternalClear()
    End Sub

    Protected Overrides Sub OnSubObjectPropChanged(ByVal propChange As PropChangeInfo)
        ' A change in any layout is raised again as a Layouts change, with the original change
        ' nested inside it.
        Me.NotifyPropChange(PropertyIds.Layouts, propChange)
    End Sub

    ''' <summary>
    ''' Enables you to iterate through the layouts objects in the Layouts collection using a For Each loop.
    ''' Returns a LayoutEnumerator object used for iterating through layout objects in the collection.
    ''' </summary>
    Public Overloads Function GetEnumerator() As LayoutEnumerator
        ' Returns a typed enumerator, so For Each yields UltraGridLayout without casting.
        Return New LayoutEnumerator(Me)
    End Function

    Private Overloads Function Contains(ByVal value As [Object]) As Boolean Implements System.Collections.IList.Contains
        Return MyBase.Contains(value)
    End Function

End Class

''' <summary>
''' The Layout object enumerator.
''' </summary>
Public Class LayoutEnumerator : Inherits DisposableObjectEnumeratorBase

    Public Sub New(ByVal layouts As LayoutsCollection)
        MyBase.New(layouts)
    End Sub

    Public Shadows ReadOnly Property Current() As UltraGridLayout
        Get
            ' Shadows the base Current so that the enumerator yields UltraGridLayout; the
            ' DirectCast throws if a non-layout item is ever found.
            Return DirectCast(MyBase.Current, UltraGridLayout)
        End Get
    End Property

End Class

#End Region ' LayoutsCollection

#Region "Printing"

''' <summary>
''' LogicalPageInfo class.  This class is used to track the starting row 
''' for each logical page.
''' </summary>
Friend Class LogicalPageInfo

    Private _firstRow As UltraGridRow = Nothing
    Private _logicalPageLayoutInfo As LogicalPageLayoutInfo = Nothing
    ''' <summary>
    ''' Stored with the first row and the page layout snapshot so the page can be reproduced from
    ''' these three values.
    ''' </summary>
    Private _scrollOffset As Int32 = 0

#Region "Constructor"

    Friend Sub New(ByVal firstRow As UltraGridRow, ByVal logicalPageLayoutInfo As LogicalPageLayoutInfo, ByVal scrollOffset As Int32)
        Me._firstRow = firstRow
        ' Stores a Copy rather than the passed object, so later changes to the shared page
        ' settings do not change what was recorded for this page.
        Me._logicalPageLayoutInfo = logicalPageLayoutInfo.Copy()
        Me._scrollOffset = scrollOffset

    End Sub

#End Region ' Constructor

#Region "Internal Properties"

    Friend ReadOnly Property FirstRow() As UltraGridRow
        Get
            Return Me._firstRow
        End Get
    End Property

    Friend ReadOnly Property LogicalPageLayoutInfo() As LogicalPageLayoutInfo
        Get
            Return Me._logicalPageLayoutInfo
        End Get
    End Property

    Friend ReadOnly Property ScrollOffset() As Int32
        Get
            Return Me._scrollOffset
        End Get
    End Property

#End Region ' Internal Properties
End Class

''' <summary>
''' Used to hold layout information prior to printing.
''' </summary>
Public Class LogicalPageLayoutInfo


#Region "Private Vars"

    Private _clippingOverride As ClippingOverride
    Private _pageHeaderBorderStyle As UIElementBorderStyle = UIElementBorderStyle.Default
    Private _pageFooterBorderStyle As UIElementBorderStyle = UIElementBorderStyle.Default
    Private _pageFooter As String = Nothing
    Private _pageHeader As String = Nothing
    Private _pageFooterAppearance As Appearance = Nothing
    Private _pageHeaderAppearance As Appearance = Nothing
    ''' <summary>
    ''' -1 is the unset value for both heights; Reset restores it.
    ''' </summary>
    Private _pageFooterHeight As Int32 = -1
    Private _pageHeaderHeight As Int32 = -1
    Private grid As UltraGrid = Nothing
    ''' <summary>
    ''' 0 is the default; Reset restores it, and the setter accepts any value.
    ''' </summary>
    Private _fitWidthToPages As Int32 = 0
    ' This flag will be set when we are inside InitializePrintPage event. We will return
    ' an error when this is set and the user tries to change some of the page layout options.
    Private _inInitializePrintPageEvent As Boolean = False

    ' This flag will be set to true when user modifies any property (state) of the appearance
    ' objects for this page.
    Private _hasAppearanceChanged As Boolean = False

    ' Private var for the column clip mode property.
    '
    Private _columnClipMode As ColumnClipMode = Infragistics.Win.UltraWinGrid.ColumnClipMode.Default

#End Region ' Private Vars

#Region "Constructor"

    Friend Sub New(ByVal grid As UltraGrid)
        Me.grid = grid
    End Sub

#End Region ' Constructor

#Region "Internal Methods"

    ''' <summary>
    ''' Appearances are cloned only when some property on them has been set; otherwise the copy
    ''' keeps Nothing and its getter creates a fresh one when needed. Border styles are read through
    ''' their getters, so a stored Default arrives in the copy as None. Both flags start False in
    ''' the copy.
    ''' </summary>
    Friend Function Copy() As LogicalPageLayoutInfo
        Dim lpli As New LogicalPageLayoutInfo(Me.grid)
        lpli._pageHeaderBorderStyle = Me.PageHeaderBorderStyle
        lpli._pageFooterBorderStyle = Me.PageFooterBorderStyle
        lpli._pageFooter = Me.PageFooter
        lpli._pageHeader = Me.PageHeader
        If Me.HasPageFooterAppearanceBeenModified Then
            lpli._pageFooterAppearance = DirectCast(Me.PageFooterAppearance.Clone(), Appearance)
        End If

        If Me.HasPageHeaderAppearanceBeenModified Then
            lpli._pageHeaderAppearance = DirectCast(Me.PageHeaderAppearance.Clone(), Appearance)
        End If

        lpli._pageFooterHeight = Me.PageFooterHeight
        lpli._pageHeaderHeight = Me.PageHeaderHeight
        lpli._fitWidthToPages = Me._fitWidthToPages
        lpli._clippingOverride = Me._clippingOverride
        lpli._columnClipMode = Me._columnClipMode
        Return lpli
    End Function

    Public Property ColumnClipMode() As ColumnClipMode
        Get
            Return _columnClipMode
        End Get
        Set(ByVal value As ColumnClipMode)
            ' Undefined enum values throw InvalidEnumArgumentException. Unlike FitWidthToPages and
            ' ClippingOverride, this setter does not check the InitializePrintPage flag.
            If Not [Enum].IsDefined(GetType(ColumnClipMode), value) Then
                Throw New InvalidEnumArgumentException("ColumnClipMode", CInt(value), GetType(ColumnClipMode))
            End If

            _columnClipMode = value
        End Set
    End Property

    ''' <summary>
    ''' While this flag is True, the FitWidthToPages and ClippingOverride setters throw
    ''' ArgumentException. Reset clears it.
    ''' </summary>
    Friend WriteOnly Property InInitializePrintPageEvent() As Boolean
        Set(ByVal value As Boolean)
            If value <> Me._inInitializePrintPageEvent Then
                Me._inInitializePrintPageEvent = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Becomes True once any property of an appearance created by one of the getters changes, and
    ''' stays so until Reset.
    ''' </summary>
    Friend ReadOnly Property HasAppearanceChanged() As Boolean
        Get
            Return Me._hasAppearanceChanged
        End Get
    End Property

    Public Property FitWidthToPages() As Int32
        Get
            Return Me._fitWidthToPages
        End Get
        Set(ByVal Value As Int32)
            ' Changing the page width fit is rejected while the InitializePrintPage event is
            ' running.
            If Me._inInitializePrintPageEvent Then
                Throw New ArgumentException(SR.GetString("LE_ArgumentException_190"))
            End If

            If Me._fitWidthToPages <> Value Then
                Me._fitWidthToPages = Value
            End If
        End Set
    End Property

    Public Property ClippingOverride() As ClippingOverride
        Get
            Return Me._clippingOverride
        End Get
        Set(ByVal Value As ClippingOverride)
            ' The event check comes before the enum check, so during the event even a valid value
            ' throws.
            If Me._inInitializePrintPageEvent Then
                Throw New ArgumentException(SR.GetString("LE_ArgumentException_191"))
            End If
            If Not [Enum].IsDefined(GetType(ClippingOverride), Value) Then
                Throw New ArgumentException(SR.GetString("LE_ArgumentException_192"))
            End If
            Me._clippingOverride = Value

        End Set
    End Property

    Public Property PageHeaderBorderStyle() As UIElementBorderStyle
        Get
            ' Default is reported as None, so callers never see Default from this getter.
            If _pageHeaderBorderStyle = UIElementBorderStyle.Default Then
                Return UIElementBorderStyle.None
            Else
                Return _pageHeaderBorderStyle
            End If
        End Get
        Set(ByVal value As UIElementBorderStyle)
            ' The value is validated only when it differs from the stored one. Assigning the
            ' stored value is a no-op even though that value came through validation earlier.
            If value <> _pageHeaderBorderStyle Then
                If Not [Enum].IsDefined(GetType(UIElementBorderStyle), value) Then
                    Throw New ArgumentException(SR.GetString("LE_ArgumentException_163"))
                End If

                Me._pageHeaderBorderStyle = value
            End If
        End Set
    End Property


    Public Property PageFooterBorderStyle() As UIElementBorderStyle
        Get
            If _pageFooterBorderStyle = UIElementBorderStyle.Default Then
                Return UIElementBorderStyle.None
            Else
                Return _pageFooterBorderStyle
            End If
        End Get
        Set(ByVal value As UIElementBorderStyle)
            If value <> _pageFooterBorderStyle Then
                If Not [Enum].IsDefined(GetType(UIElementBorderStyle), value) Then
                    Throw New ArgumentException(SR.GetString("LE_ArgumentException_163"))
                End If

                Me._pageFooterBorderStyle = value
            End If
        End Set
    End Property

    Public Property PageFooter() As String
        Get
            Return Me._pageFooter
        End Get
        Set(ByVal Value As String)
            ' The shared String.Equals handles Nothing on either side without throwing.
            If Not String.Equals(Me._pageFooter, Value) Then
                Me._pageFooter = Value
            End If
        End Set
    End Property


    Public Property PageHeader() As String
        Get
            Return Me._pageHeader
        End Get
        Set(ByVal Value As String)
            If Not String.Equals(Me._pageHeader, Value) Then
                Me._pageHeader = Value
            End If
        End Set
    End Property


    Public Property PageFooterHeight() As Int32
        Get
            Return Me._pageFooterHeight
        End Get
        Set(ByVal Value As Int32)
            ' No range check is made; -1 is the unset value that Reset restores.
            If Me._pageFooterHeight <> Value Then
                Me._pageFooterHeight = Value
            End If
        End Set
    End Property


    Public Property PageHeaderHeight() As Int32
        Get
            Return Me._pageHeaderHeight
        End Get
        Set(ByVal Value As Int32)
            If Me._pageHeaderHeight <> Value Then
                Me._pageHeaderHeight = Value
            End If
        End Set
    End Property

    Public Property PageFooterAppearance() As Appearance
        Get
            ' The getter creates the appearance on first use and hooks ObjectPropChange, so later
            ' edits to it set _hasAppearanceChanged.
            If Me._pageFooterAppearance Is Nothing Then
                Me._pageFooterAppearance = New Appearance()
                ' Listen for any property changes so we can set the hasAppearanceChanged flag to true.
                AddHandler Me._pageFooterAppearance.SubObjectPropChanged, AddressOf Me.ObjectPropChange
            End If
            Return Me._pageFooterAppearance
        End Get
        Set(ByVal Value As Appearance)
            If Me._pageFooterAppearance Is Value Then
                Return
            End If

            Me._pageFooterAppearance = Value
        End Set
    End Property

    Friend ReadOnly Property HasPageFooterAppearanceBeenModified() As Boolean
        Get
            ' The field is tested directly so that this check never creates the appearance through
            ' the getter.
            Return Not Me._pageFooterAppearance Is Nothing AndAlso _
                Me._pageFooterAppearance.HavePropertiesBeenSet(AppearancePropFlags.All)
        End Get
    End Property

    Public Property PageHeaderAppearance() As Appearance
        Get
            ' Created on first use and hooked like the footer appearance, so edits set
            ' _hasAppearanceChanged.
            If Me._pageHeaderAppearance Is Nothing Then
                Me._pageHeaderAppearance = New Appearance()
                ' Listen for any property changes so we can set the hasAppearanceChanged flag to true.
                AddHandler Me._pageHeaderAppearance.SubObjectPropChanged, AddressOf Me.ObjectPropChange
            End If
            Return Me._pageHeaderAppearance
        End Get
        Set(ByVal Value As Appearance)
            If Me._pageHeaderAppearance Is Value Then
                Return
            End If

            Me._pageHeaderAppearance = Value
        End Set
    End Property

    Friend ReadOnly Property HasPageHeaderAppearanceBeenModified() As Boolean
        Get
            ' Tests the field directly, so asking does not create a header appearance.
            Return Not Me._pageHeaderAppearance Is Nothing AndAlso _
                Me._pageHeaderAppearance.HavePropertiesBeenSet(AppearancePropFlags.All)
        End Get
    End Property

    Friend Sub Reset()
        Me._pageHeaderBorderStyle = UIElementBorderStyle.Default
        Me._pageFooterBorderStyle = UIElementBorderStyle.Default
        Me._pageFooter = Nothing
        Me._pageHeader = Nothing
        ' Both appearances are dropped rather than cleared, so the next getter call creates fresh
        ' hooked ones.
        Me._pageFooterAppearance = Nothing
        Me._pageHeaderAppearance = Nothing
        Me._pageFooterHeight = -1
        Me._pageHeaderHeight = -1
        Me._fitWidthToPages = 0
        Me._inInitializePrintPageEvent = False
        Me._hasAppearanceChanged = False
        ' Reset sets ClippingOverride to Auto and ColumnClipMode to Default, and clears both
        ' flags.
        Me._clippingOverride = Infragistics.Win.UltraWinGrid.ClippingOverride.Auto
        Me._columnClipMode = Infragistics.Win.UltraWinGrid.ColumnClipMode.Default
    End Sub

#End Region ' Internal Methods

#Region "Private Methods"

    Private Sub ObjectPropChange(ByVal propChange As PropChangeInfo)
        ' Any property change on a hooked page appearance marks the appearance state as changed.
        Me._hasAppearanceChanged = True
    End Sub

#End Region ' Private Methods

End Class

#End Region ' Printing
