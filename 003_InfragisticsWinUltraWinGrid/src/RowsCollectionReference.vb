' Represents one rows collection to the calc engine. Names are looked up relative to those rows:
' columns, chaptered bands, summaries and group-by rows. ResolveReference first tries
' ResolveReferenceHelper. That helper unwraps RefUnAnchored, hands ranges to RangeReference, and
' for column and summary references picks a rows collection by comparing the referenced band with
' this band: ancestor, descendant, other branch or same band. ResolveReferenceHelperHelper then
' builds a cell, row-relative, nested column or summary reference from the last tuple's scope.
' When the helper returns Nothing, the base implementation is used. The parser instance version
' adds this collection's counter to those of all its ancestor rows collections.
#Region "Imports"
Imports Infragistics.Shared
Imports Infragistics.Win
Imports CalcReference = Infragistics.Win.CalcEngine
#End Region ' Imports

Friend Class RowsCollectionReference
    Inherits UltraGridRefBase

#Region "Data Members"

    Private m_rows As RowsCollection = Nothing

    ''' <summary>
    ''' This counter is raised only by BumpParserInstanceVersion. Descendant rows references add it
    ''' into their own ParserInstanceVersion.
    ''' </summary>
    Private m_parserInstanceVersion As Integer = 0

    Friend resyncEventCounter As Integer = 0

#End Region ' Data Members

#Region "Constructor"

    ''' <summary>
    ''' The rows collection itself is the context.
    ''' </summary>
    Friend Sub New(ByVal rows As RowsCollection)
        ' We should always pass in the layout to UltraGridRefBase ctor. Otherwise
        ' if the CalcManager needs to be sent a message, it won't have the layout
        ' in that case.
        '
        MyBase.New(rows.Layout, rows)

        Me.m_rows = rows
    End Sub

    ''' <summary>
    ''' Raising this counter also changes ParserInstanceVersion for every descendant rows
    ''' collection's reference, because each one sums its ancestors' counters.
    ''' </summary>
    Friend Sub BumpParserInstanceVersion()
        Me.m_parserInstanceVersion += 1
    End Sub

#End Region ' Constructor

#Region "BaseClass"

    Friend Overrides ReadOnly Property ParserInstanceVersion() As Integer
        Get
            ' Take into account the parser instance versions of all the ancestor
            ' rows collections.

            Dim version As Integer = Me.m_parserInstanceVersion

            Dim rows As RowsCollection = Me.Rows
            ' Each pass moves to the collection that holds the parent row and adds that
            ' collection's counter. Example: counters of 1 for these rows, 0 for the parent and 2
            ' for the root give 3.
            While rows.ParentRow IsNot Nothing
                rows = rows.ParentRow.ParentCollection
                version += rows.CalcReference.m_parserInstanceVersion
            End While

            Return version
        End Get
    End Property

    Friend ReadOnly Property Rows() As RowsCollection
        Get
            Return m_rows
        End Get
    End Property

    Friend ReadOnly Property Band() As UltraGridBand
        Get
            Return Rows.Band
        End Get
    End Property

    Friend Overrides ReadOnly Property BandContext() As Infragistics.Win.UltraWinGrid.UltraGridBand
        Get
            Return Rows.Band
        End Get
    End Property

    Public Overrides ReadOnly Property ElementName() As String
        Get
            Return Band.CalcReferenceName
        End Get
    End Property

    ''' <summary>
    ''' This is the normalized reference name of the group-by column, used in case-insensitive
    ''' matches. It is Nothing when these rows are not grouped.
    ''' </summary>
    Private ReadOnly Property GroupByColumnReferenceName() As String
        Get
            Dim groupByColumn As UltraGridColumn = Rows.GroupByColumn
            If groupByColumn Is Nothing Then
                Return Nothing
            End If

            Return groupByColumn.FormulaHolder.NormalizedCalcReferenceName
        End Get
    End Property

    ''' <summary>
    ''' Root rows report the layout's reference as parent. Nested rows report their parent row's
    ''' reference.
    ''' </summary>
    Public Overrides ReadOnly Property BaseParent() As CalcReference.RefBase
        Get
            If Rows.ParentRow Is Nothing Then
                Return Band.Layout.CalcReference
            End If

            Return Rows.ParentRow.CalcReference
        End Get
    End Property

    ''' <summary>
    ''' A missing column gives an error reference, a chaptered column gives a nested band reference,
    ''' and any other column gives a nested column reference over these rows.
    ''' </summary>
    Public Overrides Function FindItem(ByVal name As String) As CalcReference.IUltraCalcReference
        Dim column As UltraGridColumn = RefUtils.GetColumn(Me.Band, name, False)
        If column Is Nothing Then
            Return RefUtils.CreateMissingColumnReference(Me.Band, name)
        End If
        If column.IsChaptered Then
            Return RefUtils.GetNestedBandReference(Me.Rows, name)
        End If
        Return RefUtils.GetNestedColumnReference(Me.Rows, column)
    End Function

    Public Overrides Function FindSummaryItem(ByVal name As String) As CalcReference.IUltraCalcReference
        Return RefUtils.GetSummaryValueReference(Me.Rows, name)
    End Function

    ''' <summary>
    ''' Only when these are group-by rows and the name matches the group-by column
    ''' case-insensitively is the index read, as a group-by value to find a row. In every other case
    ''' the index is ignored.
    ''' </summary>
    Public Overrides Function FindItem(ByVal name As String, ByVal index As String) As CalcReference.IUltraCalcReference
        If Me.Rows.IsGroupByRows AndAlso 0 = String.Compare(Me.GroupByColumnReferenceName, name, True) Then
            Dim row As UltraGridRow = RefUtils.FindGroupByRow(Me.Rows, index)
            Return RefUtils.GetRowReference(row)
        Else
            Return FindItem(name)
        End If
    End Function

    ''' <summary>
    ''' For group-by rows a relative index is rejected with a localized error, and an absolute index
    ''' selects a row by position.
    ''' </summary>
    Public Overrides Function FindItem(ByVal name As String, ByVal index As Integer, ByVal isRelative As Boolean) As CalcReference.IUltraCalcReference
        If Me.Rows.IsGroupByRows AndAlso 0 = String.Compare(Me.GroupByColumnReferenceName, name, True) Then
            If isRelative Then
                Return New CalcReference.UltraCalcReferenceError(name, SR.GetString("LER_Calc_RelativeIndexInvalid"))
            End If

            Return RefUtils.GetRowReference(Me.Rows, index, name)
        Else
            Return FindItem(name)
        End If
    End Function

    Public Overrides Function FindAll(ByVal name As String) As CalcReference.IUltraCalcReference
        Return FindItem(name)
    End Function

    ' Helper method for handling column and summary references.
    '
    Private Function ResolveReferenceHelperHelper( _
        ByVal referenceTuple As CalcReference.RefTuple, _
        ByVal reference As UltraGridRefBase, _
        ByVal resolveType As CalcReference.ResolveReferenceType, _
        ByVal rows As RowsCollection, _
        ByVal rowContext As UltraGridRow _
    ) As CalcReference.IUltraCalcReference
        ' The reference counts as modified when the last tuple or any tuple of the reference's own
        ' parsed reference is marked.
        Dim modified As Boolean = referenceTuple.Marked
        If Not modified Then
            For Each rt As CalcReference.RefTuple In reference.ParsedReference
                If rt.Marked Then
                    modified = True
                    Exit For
                End If
            Next
        End If

        ' If only the parsed reference was marked and resolving to the same band,
        ' then just use the reference as it is.
        '
        If modified AndAlso Not referenceTuple.Marked AndAlso CalcReference.ResolveReferenceType.SameBand = resolveType Then
            ' If only the reference's own parse is marked and resolution stays in the same band,
            ' the reference is returned as it is.
            Return reference
        End If

        If TypeOf reference Is ColumnReference Then
            Dim column As UltraGridColumn = DirectCast(reference, ColumnReference).Column

            Dim newReference As CalcReference.IUltraCalcReference = Nothing

            Dim scope As CalcReference.RefTuple.RefScope

            ' SameBand with marks forces Parent scope, so the whole column over the rows is
            ' returned instead of a single cell.
            If CalcReference.ResolveReferenceType.SameBand = resolveType AndAlso modified Then
                scope = CalcReference.RefTuple.RefScope.Parent
            Else
                scope = referenceTuple.Scope
            End If

            Select Case scope
                Case CalcReference.RefTuple.RefScope.Specific
                    ' If rowContext has been specified and it's the same band as the column then
                    ' we can just return the specific row's cell reference.
                    '
                    If rowContext IsNot Nothing AndAlso rowContext.Band Is column.Band Then
                        newReference = RefUtils.GetCellReference(rowContext, column)
                    Else
                        newReference = RefUtils.GetNestedColumnReference(rows, column)
                    End If

                Case CalcReference.RefTuple.RefScope.Parent
                    newReference = RefUtils.GetNestedColumnReference(rows, column)

                ' With a context row of the column's band, the target row is found relative to it
                ' by ScopeIndex. Any result that is not a row reference, such as an error, is
                ' returned as is.
                Case CalcReference.RefTuple.RefScope.[Next]
                    Dim cr As CalcReference.IUltraCalcReference
                    If rowContext IsNot Nothing AndAlso rowContext.Band Is column.Band Then
                        cr = RefUtils.GetRowRelativeReference(rowContext, referenceTuple.ScopeIndex, Nothing)
                    Else
                        cr = RefUtils.GetNestedColumnReference(rows, column)
                    End If

                    If Not TypeOf cr Is RowReferenceBase Then
                        Return cr
                    End If
                    newReference = RefUtils.GetCellReference(DirectCast(cr, RowReferenceBase).Row, column)

                Case CalcReference.RefTuple.RefScope.Physical
                    ' Physical scope selects the row by its absolute ScopeIndex within rows.
                    Dim cr As CalcReference.IUltraCalcReference = RefUtils.GetRowReference(rows, referenceTuple.ScopeIndex, DirectCast(Nothing, String))
                    If Not TypeOf cr Is RowReferenceBase Then
                        Return cr
                    End If

                    newReference = RefUtils.GetCellReference(DirectCast(cr, RowReferenceBase).Row, column)

                ' The row is looked up by ScopeID within the column's band, so Id scope
                ' works with or without a row context.
                Case CalcReference.RefTuple.RefScope.Id
                    Dim cr As CalcReference.IUltraCalcReference = RefUtils.FindRowReference(rows, column.Band, referenceTuple.ScopeID, Nothing)
                    If Not TypeOf cr Is RowReferenceBase Then
                        Return cr
                    End If

                    newReference = RefUtils.GetCellReference(DirectCast(cr, RowReferenceBase).Row, column)
            End Select

            ' newReference stays Nothing for any scope not handled above.
            Return newReference
        End If

        ' Any reference that is not a column reference is cast as a summary reference. SameBand
        ' resolves over the top-level rows. A different band gives a nested summary over the rows,
        ' and the same band gives the summary value of the rows.
        Dim summaryReference As SummarySettingsReference = DirectCast(reference, SummarySettingsReference)
        If CalcReference.ResolveReferenceType.SameBand = resolveType Then
            Return RefUtils.GetNestedSummarySettingsReference(rows.TopLevelRowsCollection, summaryReference)
        End If

        If rows.Band IsNot summaryReference.Summary.Band Then
            Return RefUtils.GetNestedSummarySettingsReference(rows, summaryReference)
        End If

        Return RefUtils.GetSummaryValueReference(rows, summaryReference.Summary)
    End Function

    ''' <summary>
    ''' rowContext is Nothing when this is called from ResolveReference. When a row is supplied, it
    ''' drives the descendant-band and row-relative choices.
    ''' </summary>
    Friend Function ResolveReferenceHelper(ByVal inReference As CalcReference.IUltraCalcReference, ByVal referenceType As CalcReference.ResolveReferenceType, ByVal rowContext As UltraGridRow) As CalcReference.IUltraCalcReference

        Dim unAnchored As CalcReference.RefUnAnchored = TryCast(inReference, CalcReference.RefUnAnchored)
        Dim reference As UltraGridRefBase = If(unAnchored IsNot Nothing, TryCast(unAnchored.WrappedReference, UltraGridRefBase), TryCast(inReference, UltraGridRefBase))

        ' The RangeReference is handled in a separate method.
        ' 
        If TypeOf reference Is RangeReference Then
            Dim rangeRef As RangeReference = DirectCast(reference, RangeReference)
            ' Ranges are resolved against this collection by the range reference itself.
            Return rangeRef.GetResolvedRangeReference(Me.m_rows, rowContext)
        End If

        Dim rp As CalcReference.RefParser = Nothing
        If unAnchored Is Nothing Then
            If reference IsNot Nothing Then
                Dim tmp As CalcReference.RefParser = reference.ParsedReference
            End If
        Else
            Dim tmp As CalcReference.RefParser = unAnchored.ParsedReference
        End If

        ' An unanchored reference's relative reference takes precedence. Otherwise the wrapped
        ' reference's own parsed form is used.
        rp = If(unAnchored IsNot Nothing, unAnchored.RelativeReference, If(reference IsNot Nothing, reference.ParsedReference, Nothing))

        Dim isContextNothing As Boolean = (Nothing Is rowContext)

        ' The last tuple carries the scope that ResolveReferenceHelperHelper acts on.
        Dim rt As CalcReference.RefTuple = If(rp IsNot Nothing, rp.LastTuple, Nothing)
        Try
            If rt IsNot Nothing AndAlso (TypeOf reference Is ColumnReference OrElse TypeOf reference Is SummarySettingsReference) Then

                ' If reference is a column or summary, then compute the band of 
                ' the column/summary and make sure that if the band of the column
                ' is different than our band, we find our band's descendants' rows
                ' that are of the band of the column and fetch those rows' references.
                ' 
                Dim refBand As UltraGridBand = If(TypeOf reference Is ColumnReference, DirectCast(reference, ColumnReference).Column.Band, DirectCast(reference, SummarySettingsReference).Summary.Band)

                If refBand IsNot Me.Band Then
                    ' The referenced band is an ancestor of this band. Parent rows are climbed
                    ' until a row of that band is found, and that row's collection is resolved
                    ' with the row as context. Example: rows in band 2 and a column in band 0
                    ' climb from a band 1 row to its band 0 parent.
                    If Me.Band.IsDescendantOfBand(refBand) Then
                        Dim row As UltraGridRow = Me.m_rows.ParentRow
                        While row IsNot Nothing AndAlso refBand IsNot row.Band
                            row = row.ParentRow
                        End While

                        Dim newReference As CalcReference.IUltraCalcReference = Me.ResolveReferenceHelperHelper(rt, reference, referenceType, row.ParentCollection, row)

                        ' The error is rebuilt with the full reference text, while the original
                        ' message is kept.
                        If TypeOf newReference Is CalcReference.UltraCalcReferenceError Then
                            Return New CalcReference.UltraCalcReferenceError(rp.ToString(), DirectCast(newReference, CalcReference.UltraCalcReferenceError).Message)
                        End If

                        Return newReference
                    Else
                        Dim param As RowsCollection = Nothing

                        ' The referenced band is a descendant. With a context row, the child band
                        ' of this band on the path to it is found, and that child's rows under the
                        ' context row are used. Without a context row, these rows are used.
                        If refBand.IsDescendantOfBand(Me.Band) Then
                            ' Find the child band of our band that leads to the band of
                            ' the reference and get the rows of that child band.
                            '
                            If rowContext IsNot Nothing Then
                                Dim b2 As UltraGridBand = refBand
                                While Me.Band IsNot b2.ParentBand
                                    b2 = b2.ParentBand
                                End While

                                param = rowContext.ChildBands(b2).Rows
                            Else
                                param = Rows
                            End If
                        Else
                            If refBand.Layout IsNot Me.Layout Then
                                ' A band from another layout is not handled here, so
                                ' ResolveReference falls back to the base.
                                Return Nothing
                            End If

                            ' The referenced band is in another branch. It is climbed until it
                            ' shares this band's parent band, and that band's rows under the
                            ' top-level rows' parent row are used. Example: this band is child A
                            ' and the reference is under sibling B, so the rows of B are used.
                            Dim b2 As UltraGridBand = refBand
                            While Me.Band.ParentBand IsNot b2.ParentBand
                                b2 = b2.ParentBand
                            End While

                            param = Rows.TopLevelRowsCollection.ParentRow.ChildBands(b2).Rows
                        End If

                        Dim newReference As CalcReference.IUltraCalcReference = Me.ResolveReferenceHelperHelper(rt, reference, referenceType, param, Nothing)

                        If TypeOf newReference Is CalcReference.UltraCalcReferenceError Then
                            Return New CalcReference.UltraCalcReferenceError(rp.ToString(), DirectCast(newReference, CalcReference.UltraCalcReferenceError).Message)
                        End If

                        Return newReference
                    End If
                Else
                    Dim rowsParam As RowsCollection = Me.Rows

                    ' Column references with Parent scope, or with Specific scope and no context
                    ' row, are scoped to a whole rows collection, and so is every summary
                    ' reference.
                    If (TypeOf reference Is ColumnReference AndAlso (CalcReference.RefTuple.RefScope.Parent = rt.Scope OrElse (isContextNothing AndAlso CalcReference.RefTuple.RefScope.Specific = rt.Scope))) OrElse TypeOf reference Is SummarySettingsReference Then
                        ' The first LevelUp tuple climbs nothing. Each further one climbs one
                        ' parent row. Example: two leading level-ups climb once. A result that
                        ' leaves this band is rejected.
                        If rp IsNot Nothing AndAlso rp.IsRelative Then
                            Dim foundFirstLevelAlready As Boolean = False
                            For Each rt2 As CalcReference.RefTuple In rp
                                If rt2.Type <> CalcReference.RefTuple.RefType.LevelUp Then
                                    Exit For
                                End If

                                If Not foundFirstLevelAlready Then
                                    foundFirstLevelAlready = True
                                Else
                                    If rowsParam.ParentRow Is Nothing Then
                                        Return New CalcReference.UltraCalcReferenceError(inReference.AbsoluteName, "Invalid reference.")
                                    End If

                                    rowsParam = rowsParam.ParentRow.ParentCollection
                                End If
                            Next rt2

                            If rowsParam.Band IsNot Me.Band Then
                                Return New CalcReference.UltraCalcReferenceError(rp.ToString(), "Invalid reference.")
                            End If
                        Else

                            ' Parent group-by rows are climbed until one grouped by the summary's
                            ' group-by column is reached. If none is found, the nested summary
                            ' over the original rows is returned.
                            If TypeOf reference Is GroupLevelSummarySettingsReference Then
                                Dim grpLevelSummaryRef As GroupLevelSummarySettingsReference = DirectCast(reference, GroupLevelSummarySettingsReference)
                                Dim tmpRows As RowsCollection = rowsParam
                                While TypeOf tmpRows.ParentRow Is UltraGridGroupByRow AndAlso grpLevelSummaryRef.ParentReference.GroupByColumn IsNot DirectCast(tmpRows.ParentRow, UltraGridGroupByRow).Column
                                    tmpRows = tmpRows.ParentRow.ParentCollection
                                End While

                                If tmpRows.ParentRow Is Nothing OrElse Not tmpRows.ParentRow.IsGroupByRow Then
                                    Return RefUtils.GetNestedSummarySettingsReference(rowsParam, DirectCast(reference, GroupLevelSummarySettingsReference))
                                Else
                                    rowsParam = tmpRows
                                End If
                            Else
                                ' Non-group summaries and whole-column references use the band's
                                ' top-level rows, so the result covers every row at this level.
                                rowsParam = rowsParam.TopLevelRowsCollection
                            End If
                        End If

                    End If

                    Dim newRef As CalcReference.IUltraCalcReference = Me.ResolveReferenceHelperHelper(rt, reference, referenceType, rowsParam, rowContext)

                    If TypeOf newRef Is CalcReference.UltraCalcReferenceError Then
                        Return New CalcReference.UltraCalcReferenceError(rp.ToString(), DirectCast(newRef, CalcReference.UltraCalcReferenceError).Message)
                    End If

                    Return newRef
                End If
            End If
        Catch
            ' Any exception during resolution is returned as an invalid-reference error carrying
            ' the reference text.
            Return New CalcReference.UltraCalcReferenceError(rp.ToString(), "Invalid reference.")
        End Try

        ' Nothing tells ResolveReference to fall back to the base implementation.
        Return Nothing
    End Function

    Public Overrides Function ResolveReference(ByVal reference As CalcReference.IUltraCalcReference, ByVal referenceType As CalcReference.ResolveReferenceType) As CalcReference.IUltraCalcReference

        Dim r As CalcReference.IUltraCalcReference = ResolveReferenceHelper(reference, referenceType, Nothing)
        If r IsNot Nothing Then
            Return r
        End If
        Return MyBase.ResolveReference(reference, referenceType)
    End Function

    Public Overrides ReadOnly Property IsDisposedReference() As Boolean
        Get
            Return Me.m_rows Is Nothing OrElse Not Me.m_rows.IsStillValid
        End Get
    End Property

    ''' <summary>
    ''' Hash and equality both depend only on the rows collection's identity.
    ''' </summary>
    Public Overrides Function GetHashCode() As Integer
        Return m_rows.GetHashCode()
    End Function

    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        ' If obj is RefUnAnchored, then try using its Equals implementation.
        '            
        If TypeOf obj Is CalcReference.RefUnAnchored Then
            Return obj.Equals(Me)
        End If

        Dim other As RowsCollectionReference = TryCast(obj, RowsCollectionReference)

        Return other IsNot Nothing AndAlso m_rows Is other.m_rows
    End Function

#End Region ' BaseClass

End Class
