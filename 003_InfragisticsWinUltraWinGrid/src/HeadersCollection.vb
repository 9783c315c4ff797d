' Holds HeaderBase items in an ordered list with a configurable initial capacity and a read-only
' flag. Friend methods let the grid add, insert, remove, sort and swap headers. A nested
' enumerator yields typed headers. The nested HeadersAccessibleObject presents a band's header
' area to accessibility clients: it builds and caches a list made of the band header, the group
' headers and the column headers, keyed on the band's ColumnsVersion. It creates one accessible
' object per header on first request and routes navigation to neighbouring bands' header objects
' or to rows.
#Region "Namespaces"

Imports System
Imports System.Collections
Imports System.ComponentModel
Imports System.Drawing.Design
Imports System.Windows.Forms
Imports System.Drawing

Imports Infragistics.Win.UltraWinGrid.Paint
Imports Infragistics.Win.UltraWinGrid.Design
Imports Infragistics.Win
#End Region

#Region "HeadersCollection"

Public Class HeadersCollection
    Inherits Infragistics.Shared.SubObjectsCollectionBase

#Region "Private members"

    ''' <summary>
    ''' initialCapacityValue is handed back through the InitialCapacity override. The readOnly flag
    ''' is checked only by the indexer setter.
    ''' </summary>
    Private initialCapacityValue As Int32
    Private [readOnly] As Boolean = False

#End Region ' Private members

#Region "Constructor"

    Friend Sub New(ByVal initialCapacity As Integer)
        Me.initialCapacityValue = initialCapacity
    End Sub


#End Region 'Constructor		

#Region "Methods"

    Default Public Property Item(ByVal index As Int32) As HeaderBase
        Get
            Return CType(Me.GetItem(index), HeaderBase)
        End Get
        Set(ByVal value As HeaderBase)
            ' Only this setter honours the flag; the friend Internal* methods, Sort, Swap and
            ' Capacity change the list even while it reports read-only.
            If Me.[readOnly] Then
                Throw New NotSupportedException(Infragistics.Shared.SR.GetString("LE_NotSupportedException_161"))
            End If
            Me.List(index) = value
        End Set
    End Property

    Public Overloads Overrides ReadOnly Property IsReadOnly() As Boolean
        Get
            Return Me.[readOnly]
        End Get
    End Property

    ''' <summary>
    ''' Friend access means outside code can read IsReadOnly but cannot change it.
    ''' </summary>
    Friend Sub SetReadOnly(ByVal [readOnly] As Boolean)
        Me.[readOnly] = [readOnly]
    End Sub

    Friend Overloads Property Capacity() As Integer
        Get
            Return Me.List.Capacity
        End Get
        Set(ByVal Value As Integer)
            Me.List.Capacity = value
        End Set
    End Property

    Friend Sub Sort(ByVal comparer As IComparer)
        Me.List.Sort(comparer)
    End Sub

    ''' <summary>
    ''' Returns the first visible header in the collection.
    ''' </summary>
    Public ReadOnly Property FirstVisibleHeader() As HeaderBase
        Get
            ' Scans from the front and skips hidden headers. An empty collection, or one where
            ' every header is hidden, gives Nothing.
            For i As Int32 = 0 To Me.Count - 1
                If Not Me.Item(i).Hidden Then
                    Return Me.Item(i)
                End If
            Next
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' Returns the last visible header in the collection.
    ''' </summary>
    Public ReadOnly Property LastVisibleHeader() As HeaderBase
        Get
            ' Mirrors FirstVisibleHeader but scans from the end. For example, with [A hidden, B, C
            ' hidden] both properties return B.
            For i As Int32 = Me.Count - 1 To 0 Step -1
                If Not Me.Item(i).Hidden Then
                    Return Me.Item(i)
                End If
            Next
            Return Nothing
        End Get
    End Property

    Friend Function InternalAdd(ByVal header As HeaderBase) As Int32
        Return MyBase.InternalAdd(header)
    End Function

    Friend Sub InternalRemove(ByVal header As HeaderBase)
        MyBase.InternalRemove(header)
    End Sub

    Friend Sub InternalInsert(ByVal index As Int32, ByVal header As HeaderBase)
        MyBase.InternalInsert(index, header)
    End Sub

    ''' <summary>
    ''' Calls the underlying list's InsertRange directly rather than the base InternalInsert used
    ''' for single headers. The other collection's items go in at index in their own order.
    ''' </summary>
    Friend Sub InternalInsertRange(ByVal index As Int32, ByVal headers As HeadersCollection)
        Me.List.InsertRange(index, headers)
    End Sub

    Friend Overloads Sub InternalClear()
        MyBase.InternalClear()
    End Sub

    ''' <summary>
    ''' Reports the capacity given to the constructor.
    ''' </summary>
    Protected Overrides ReadOnly Property InitialCapacity() As Integer
        Get
            Return Me.initialCapacityValue
        End Get
    End Property

    ''' <summary>
    ''' Exchanges two headers by looking up their indexes. If either header is absent, the list is
    ''' left unchanged. Example: [A, B, C] with Swap(A, C) becomes [C, B, A]. Passing the same
    ''' header twice writes it back to its own slot.
    ''' </summary>
    Friend Sub Swap(ByVal header1 As HeaderBase, ByVal header2 As HeaderBase)

        Dim i1 As Integer = Me.List.IndexOf(header1)
        Dim i2 As Integer = Me.List.IndexOf(header2)

        If (i1 < 0 OrElse i2 < 0) Then
            Return
        End If

        Me.List(i1) = header2
        Me.List(i2) = header1

    End Sub

    ''' <summary>
    ''' Returns an enumerator whose Current is typed as HeaderBase, so callers need no cast.
    ''' </summary>
    Public Shadows Function GetEnumerator() As HeaderEnumerator
        Return New HeaderEnumerator(Me)
    End Function


    Public Shadows Sub CopyTo(ByVal array() As HeaderBase, ByVal index As Integer)
        MyBase.CopyTo(array, index)
    End Sub


#End Region 'Methods

#Region "HeaderEnumerator"

    ''' <summary>
    ''' Wraps the base enumerator and casts each Current item to HeaderBase.
    ''' </summary>
    Public Class HeaderEnumerator
        Inherits Infragistics.Shared.DisposableObjectEnumeratorBase

        Public Sub New(ByVal rowScrollRegions As HeadersCollection)
            MyBase.New(rowScrollRegions)
        End Sub

        Public Shadows ReadOnly Property Current() As HeaderBase

            Get
                Return CType(MyBase.Current, HeaderBase)
            End Get
        End Property
    End Class

#End Region ' HeaderEnumerator Class

#Region "HeadersAccessibleObject Class"

    ''' <summary>
    ''' Accessible object for a band's header area. It can be built from a band alone, from a row
    ''' (using the row's band), or from a child band (using its parent row and band). Whether _row
    ''' is set decides how Parent and the Up, Down, Next and Previous navigation behave.
    ''' </summary>
    Public Class HeadersAccessibleObject
        Inherits AccessibleObjectWrapper


        Private _row As UltraGridRow
        Private _band As UltraGridBand
        Private _childBand As UltraGridChildBand
        ''' <summary>
        ''' Parallel to headersArray: entry i holds the accessible object for headersArray(i), and
        ''' stays Nothing until GetAccessibleObjectFor first asks for it.
        ''' </summary>
        Private headerAccessibleObjects() As System.Windows.Forms.AccessibleObject

        ' We cache the headers from the last call to get_Headers together with the
        ' band's columns version in order to decide whether or not we need to rebuild it.
        ' 
        Private headersArray As ArrayList = Nothing
        ''' <summary>
        ''' The first read of Headers rebuilds the list anyway, because headersArray starts as
        ''' Nothing.
        ''' </summary>
        Private columnsVersion As Int32 = -1

        Public Sub New(ByVal band As UltraGridBand)
            Me._band = band
        End Sub

        Public Sub New(ByVal row As UltraGridRow)
            Me._row = row
            Me._band = Me._row.Band
        End Sub


        Public Sub New(ByVal childBand As UltraGridChildBand)
            Me._childBand = childBand
            Me._row = Me._childBand.ParentRow
            Me._band = Me._childBand.Band
        End Sub


        ''' <summary>
        ''' Converts the header element's clip rectangle to screen coordinates. Returns
        ''' Rectangle.Empty when no element is found or the element has no control.
        ''' </summary>
        Public Overrides ReadOnly Property Bounds() As System.Drawing.Rectangle
            Get
                Dim element As UIElement = Me.UIElement

                If Nothing Is element Then
                    Return Rectangle.Empty
                End If

                Dim ownerControl As Control = element.Control

                If Nothing Is ownerControl Then
                    Return Rectangle.Empty
                End If

                Return ownerControl.RectangleToScreen(element.ClipRect)
            End Get
        End Property


        Public Overrides ReadOnly Property DefaultAction() As String
            Get
                Return Nothing
            End Get
        End Property


        Public Overrides ReadOnly Property Description() As String
            Get
                Return Nothing
            End Get
        End Property


        Public Overrides Sub DoDefaultAction()
        End Sub


        ''' <summary>
        ''' Child indexes follow the order of Headers: 0 is the band header, then the group headers
        ''' when groups are displayed, then the column headers. An out-of-range index gives Nothing.
        ''' </summary>
        Public Overrides Function GetChild(ByVal index As Integer) As System.Windows.Forms.AccessibleObject
            If 0 <= index AndAlso Me.Headers.Count > index Then
                Return Me.GetAccessibleObjectFor(CType(Me.Headers(index), HeaderBase))
            End If

            Return Nothing
        End Function


        ''' <summary>
        ''' Reading Headers here rebuilds the cached list first if the band's ColumnsVersion has
        ''' changed.
        ''' </summary>
        Public Overrides Function GetChildCount() As Integer
            Return Me.Headers.Count
        End Function


        Public Overrides Function GetFocused() As System.Windows.Forms.AccessibleObject
            Return Nothing
        End Function


        ''' <summary>
        ''' Accessibility calls are marshalled through the grid control that owns the band's layout.
        ''' </summary>
        Protected Overrides Function GetMarshallingControl() As System.Windows.Forms.Control
            Return Me._band.Layout.Grid
        End Function


        Public Overrides Function GetSelected() As System.Windows.Forms.AccessibleObject

            Return Nothing
        End Function


        Public Overrides ReadOnly Property Help() As String
            Get
                Return Nothing
            End Get
        End Property


        Public Overrides Function HitTest(ByVal x As Integer, ByVal y As Integer) As System.Windows.Forms.AccessibleObject
            Return MyBase.HitTest(x, y)
        End Function


        ''' <summary>
        ''' Falls back to a localized resource string when no name has been set or the name is
        ''' empty.
        ''' </summary>
        Public Overrides Property Name() As String
            Get
                Dim s As String = MyBase.Name

                If Not s Is Nothing AndAlso s.Length > 0 Then
                    Return s
                End If

                Return Infragistics.Shared.SR.GetString("AccessibleName_ColumnHeaders")
            End Get
            Set(ByVal Value As String)
                MyBase.Name = Value
            End Set
        End Property


        ''' <summary>
        ''' For Down, Next and Previous on a band with no row, later or earlier bands' header
        ''' objects are tried before any row. A row found by any branch is returned as its
        ''' AccessibleObject, and Nothing is returned when none is found.
        ''' </summary>
        Public Overrides Function Navigate(ByVal navdir As System.Windows.Forms.AccessibleNavigation) As System.Windows.Forms.AccessibleObject

            Dim thatRow As UltraGridRow = Nothing

            Select Case navdir
                ' First and last child navigation is left to the base class, which works from
                ' GetChild and GetChildCount.
                Case AccessibleNavigation.FirstChild, AccessibleNavigation.LastChild
                    Return MyBase.Navigate(navdir)

                Case AccessibleNavigation.Down
                    If Not Me._row Is Nothing Then
                        ' If this band is associated with a row and we're scrolling down then
                        ' go to the next sibling row of our parent
                        thatRow = Me._row.GetNextVisibleRelative(False, True, False)

                    Else
                        ' If this band is not associated with a row (top level band) and we're
                        ' scrolling down and we can't scroll to the next sibling column header then
                        ' go to the first row in the band
                        For i As Integer = Me._band.Index + 1 To Me._band.Layout.Bands.Count - 1
                            ' Only bands with the same parent band as this one qualify, and bands
                            ' whose ColHeadersAccessibilityObject is Nothing are skipped.
                            If Me._band.Layout.Bands(i).ParentBand Is Me._band.ParentBand AndAlso _
                                Not Me._band.Layout.Bands(i).ColHeadersAccessibilityObject Is Nothing Then
                                Return Me._band.Layout.Bands(i).ColHeadersAccessibilityObject
                            End If
                        Next i

                        thatRow = Me._band.Layout.GetFirstOrLastRowInGrid(True)
                    End If

                Case AccessibleNavigation.Up
                    If Not Me._row Is Nothing Then
                        ' If this band is associated with a row and we're scrolling up then
                        ' go to the previous sibling row of our parent
                        thatRow = Me._row.GetPrevVisibleRelative(False, True, False)

                    Else
                        ' Scans the bands before this one, starting from the nearest. There is no row
                        ' fallback here, so Up returns Nothing when no band qualifies.
                        For i As Integer = Me._band.Index - 1 To 0 Step -1
                            If Me._band.Layout.Bands(i).ParentBand Is Me._band.ParentBand AndAlso _
                                Not Me._band.Layout.Bands(i).ColHeadersAccessibilityObject Is Nothing Then
                                Return Me._band.Layout.Bands(i).ColHeadersAccessibilityObject
                            End If
                        Next
                    End If

                ' Unlike Down, Next does not test the parent band. Example: with band 1 a child of
                ' band 0, Down from band 0 skips band 1, but Next returns band 1's header object.
                Case AccessibleNavigation.Next
                    If Not Me._row Is Nothing Then
                        ' If this band is associated with a row and we're scrolling down then
                        ' go to the next sibling row of our parent
                        thatRow = Me._row.GetNextVisibleRelative(False, True, False)

                    Else
                        ' If this band is not associated with a row (top level band) and we're
                        ' scrolling down and we can't scroll to the next sibling column header then
                        ' go to the first row in the band
                        For i As Integer = Me._band.Index + 1 To Me._band.Layout.Bands.Count - 1
                            If Not Me._band.Layout.Bands(i).ColHeadersAccessibilityObject Is Nothing Then
                                Return Me._band.Layout.Bands(i).ColHeadersAccessibilityObject
                            End If
                        Next

                        thatRow = Me._band.Layout.GetFirstOrLastRowInGrid(True)
                    End If

                ' Previous accepts any earlier band with a header object. If none qualifies, it
                ' takes the row from GetFirstOrLastRowInGrid(True) and moves to that row's last
                ' sibling.
                Case AccessibleNavigation.Previous
                    If Not Me._row Is Nothing Then
                        ' If this band is associated with a row and we're scrolling up then
                        ' go to the previous sibling row of our parent
                        thatRow = Me._row.GetPrevVisibleRelative(False, True, False)

                    Else
                        For i As Integer = Me._band.Index - 1 To 0 Step -1
                            If Not Me._band.Layout.Bands(i).ColHeadersAccessibilityObject Is Nothing Then
                                Return Me._band.Layout.Bands(i).ColHeadersAccessibilityObject
                            End If
                        Next i

                        thatRow = Me._band.Layout.GetFirstOrLastRowInGrid(True)
                        If Not thatRow Is Nothing Then
                            thatRow = thatRow.GetSibling(SiblingRow.Last, False)
                        End If
                    End If

            End Select

            ' Up with a row, and any branch that found neither a band nor a row, ends here with
            ' Nothing.
            If Not thatRow Is Nothing Then
                Return thatRow.AccessibilityObject
            End If

            Return Nothing
        End Function


        ''' <summary>
        ''' A headers object without a row is parented to the grid's accessible object; otherwise it
        ''' is parented to the row's.
        ''' </summary>
        Public Overrides ReadOnly Property Parent() As System.Windows.Forms.AccessibleObject
            Get
                If Me._row Is Nothing Then
                    Return Me._band.Layout.Grid.AccessibilityObject
                End If

                Return Me._row.AccessibilityObject
            End Get
        End Property


        Public Overrides ReadOnly Property Role() As System.Windows.Forms.AccessibleRole
            Get
                Return AccessibleRole.Grouping
            End Get
        End Property


        Public Overrides Sub [Select](ByVal flags As System.Windows.Forms.AccessibleSelection)
            ' Not supported... 
        End Sub

        Public Overrides ReadOnly Property State() As System.Windows.Forms.AccessibleStates
            Get
                Return AccessibleStates.ReadOnly
            End Get
        End Property


        Public Overrides Property Value() As String
            Get
                Return Nothing
            End Get

            Set(ByVal Value As String)
                ' Value is always null... 
            End Set
        End Property

        Public ReadOnly Property Band() As UltraGridBand
            Get
                Return Me._band
            End Get
        End Property

        Public ReadOnly Property ChildBand() As UltraGridChildBand
            Get
                Return Me._childBand
            End Get
        End Property

        Public ReadOnly Property Row() As UltraGridRow
            Get
                Return Me._row
            End Get
        End Property

        ''' <summary>
        ''' Finds the intersection element of the active row and column scroll regions. In card view
        ''' it then looks for the CardLabelAreaUIElement keyed by a rows collection: the child
        ''' band's rows, the row's parent collection, or the layout's root rows, in that order.
        ''' Otherwise it looks for the BandHeadersUIElement keyed by the row or by the band header.
        ''' Returns Nothing if any search finds nothing.
        ''' </summary>
        Public ReadOnly Property UIElement() As UIElement

            Get

                Dim gridElement As UltraGridUIElement = Me._band.Layout.UIElement

                Dim regionUIE As UIElement = gridElement.GetDescendant(GetType(RowColRegionIntersectionUIElement), _
                                                                 New Object() {Me._band.Layout.ActiveRowScrollRegion, _
                                                                 Me._band.Layout.ActiveColScrollRegion})

                If Nothing Is regionUIE Then
                    Return Nothing
                End If

                If Me._band.CardView Then
                    Dim cardLabelAreaUIE As CardLabelAreaUIElement = Nothing

                    If Not Me._childBand Is Nothing Then
                        cardLabelAreaUIE = TryCast(regionUIE.GetDescendant(GetType(CardLabelAreaUIElement), Me._childBand.Rows), CardLabelAreaUIElement)
                    ElseIf Not Me._row Is Nothing Then
                        cardLabelAreaUIE = TryCast(regionUIE.GetDescendant(GetType(CardLabelAreaUIElement), Me._row.ParentCollection), CardLabelAreaUIElement)
                    Else
                        cardLabelAreaUIE = TryCast(regionUIE.GetDescendant(GetType(CardLabelAreaUIElement), Me._band.Layout.Rows), CardLabelAreaUIElement)
                    End If

                    Return cardLabelAreaUIE

                End If

                Dim bhuie As BandHeadersUIElement = Nothing

                If Not Me._row Is Nothing Then
                    bhuie = TryCast(regionUIE.GetDescendant(GetType(BandHeadersUIElement), Me._row), BandHeadersUIElement)
                Else
                    bhuie = TryCast(regionUIE.GetDescendant(GetType(BandHeadersUIElement), Me._band.Header), BandHeadersUIElement)
                End If

                Return bhuie

            End Get

        End Property

        ''' <summary>
        ''' Returns the cached list unchanged while the band's ColumnsVersion matches the version
        ''' recorded at the last build. Any other change to the band does not trigger a rebuild.
        ''' </summary>
        Friend ReadOnly Property Headers() As ArrayList
            Get
                If Not Me.headersArray Is Nothing AndAlso Me.columnsVersion = Me.Band.ColumnsVersion Then
                    Return Me.headersArray
                End If

                Me.columnsVersion = Me.Band.ColumnsVersion

                Dim i As Int32
                Dim ht As Hashtable = Nothing

                ' Before the list is cleared, each old header is mapped to its already-created
                ' accessible object, so headers that survive the rebuild keep the same instance.
                ' Example: old [BandH, ColA, ColB] with an object for ColB at index 2, rebuilt as
                ' [BandH, ColB], puts ColB's object at index 1.
                If Not Me.headersArray Is Nothing AndAlso Not Me.headerAccessibleObjects Is Nothing Then
                    ht = New Hashtable(headersArray.Count)

                    i = 0
                    While i < Me.headerAccessibleObjects.Length AndAlso i < Me.headersArray.Count
                        If Not Me.headerAccessibleObjects(i) Is Nothing Then
                            ht(Me.headersArray(i)) = Me.headerAccessibleObjects(i)
                        End If
                        i += 1
                    End While
                End If

                If Not Me.headersArray Is Nothing Then
                    Me.headersArray.Clear()
                Else
                    Me.headersArray = New ArrayList()
                End If

                ' The band header comes first, group headers follow only when GroupsDisplayed is
                ' true, and every column header comes last. GetChild indexes depend on this order.
                Me.headersArray.Add(Me.Band.Header)

                If Me.Band.GroupsDisplayed Then
                    Dim groups As GroupsCollection = Me.Band.Groups
                    i = 0
                    While i < groups.Count
                        Me.headersArray.Add(groups(i).Header)
                        i += 1
                    End While
                End If

                Dim columns As ColumnsCollection = Me.Band.Columns
                i = 0
                While i < columns.Count
                    Me.headersArray.Add(columns(i).Header)
                    i += 1
                End While

                ' VB array bounds are inclusive, so an upper bound of Count - 1 gives exactly one
                ' slot per header. Headers with no entry carried over start as Nothing.
                Me.headerAccessibleObjects = New System.Windows.Forms.AccessibleObject(Me.headersArray.Count - 1) {}
                i = 0
                While i < Me.headersArray.Count
                    Me.headerAccessibleObjects(i) = If((ht IsNot Nothing AndAlso ht.ContainsKey(Me.headersArray(i))), TryCast(ht(Me.headersArray(i)), System.Windows.Forms.AccessibleObject), Nothing)
                    i += 1
                End While

                Return Me.headersArray

            End Get
        End Property

        ''' <summary>
        ''' Reading Headers first makes sure headerAccessibleObjects matches the current list before
        ''' indexing into it. A missing object is created through the grid's
        ''' CreateAccessibilityInstance according to the header's type and then cached. A header
        ''' that is not in the list gives Nothing, and a header of another type caches Nothing.
        ''' </summary>
        Friend Function GetAccessibleObjectFor(ByVal header As HeaderBase) As System.Windows.Forms.AccessibleObject
            Dim index As Int32 = Me.Headers.IndexOf(header)
            If index >= 0 AndAlso index < Me.headerAccessibleObjects.Length Then
                Dim instance As System.Windows.Forms.AccessibleObject = Me.headerAccessibleObjects(index)

                If Not instance Is Nothing Then
                    Return instance
                End If

                If TypeOf header Is ColumnHeader Then
                    instance = Me._band.Layout.Grid.CreateAccessibilityInstance(New ColumnHeader.ColumnHeaderAccessibleObject(CType(header, ColumnHeader), Me))

                ElseIf TypeOf header Is GroupHeader Then
                    instance = Me._band.Layout.Grid.CreateAccessibilityInstance(New GroupHeader.GroupHeaderAccessibleObject(CType(header, GroupHeader), Me))

                ElseIf TypeOf header Is BandHeader Then
                    instance = Me._band.Layout.Grid.CreateAccessibilityInstance(New BandHeader.BandHeaderAccessibleObject(CType(header, BandHeader), Me))
                End If

                Me.headerAccessibleObjects(index) = instance
                Return instance
            End If

            Return Nothing
        End Function
    End Class

#End Region 'HeadersAccessibleObject Class

End Class

#End Region 'HeadersCollection
