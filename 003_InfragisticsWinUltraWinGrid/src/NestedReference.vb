' Models calc-engine references that are scoped to one rows collection instead of to a whole band:
' a band nested under some rows, a column across some rows, or a summary over some rows.
' NestedReference holds the rows and the reference it was created from, and takes its
' recalculation deferral from that reference. Each subclass resolves names either against its
' band's columns or by delegating to the rows collection's reference obtained through RefUtils.
' Equals and GetHashCode combine the wrapped band, column or summary with the rows. When the rows
' are a root rows collection, an instance also equals the plain band, column or summary reference.
' Comparisons with RefUnAnchored are handed to that object's own Equals.
#Region "Imports"
Imports Infragistics.Shared
Imports CalcReference = Infragistics.Win.CalcEngine
#End Region ' Imports

' Base class of the nested references.
'
Friend MustInherit Class NestedReference
    Inherits UltraGridRefBase

#Region "Data Members"

    ''' <summary>
    ''' The rows collection this reference is scoped to. Subclasses read it through Rows for
    ''' lookups, BaseParent, visibility, disposal, hashing and equality.
    ''' </summary>
    Private m_rows As RowsCollection = Nothing

    ' The reference that nests this NestedReference.
    ' 
    Private nestingReference As UltraGridRefBase = Nothing

#End Region ' Data Members

#Region "Constructor"

    ''' <summary>
    ''' Both rows and nestingReference are required. The rows' layout and the given context go to
    ''' the base constructor, and nestingReference is kept for RecalcDeferred.
    ''' </summary>
    Friend Sub New(ByVal rows As RowsCollection, ByVal nestingReference As UltraGridRefBase, ByVal context As Object)
        MyBase.New(rows.Layout, context)

        If rows Is Nothing Then
            Throw New ArgumentNullException("rows")
        End If

        If nestingReference Is Nothing Then
            Throw New ArgumentNullException("nestingReference")
        End If

        Me.nestingReference = nestingReference

        Me.m_rows = rows
    End Sub

#End Region ' Constructor

#Region "BaseClass"

    Friend ReadOnly Property Rows() As RowsCollection
        Get
            Return Me.m_rows
        End Get
    End Property

    ''' <summary>
    ''' Deferral follows the nesting reference, so a nested reference is deferred exactly when the
    ''' band, column or summary reference it came from is.
    ''' </summary>
    Public Overrides ReadOnly Property RecalcDeferred() As Boolean
        Get
            Return Me.nestingReference.RecalcDeferred
        End Get
    End Property

    ''' <summary>
    ''' The grid is dirtied only when the rows could be on screen. Nothing happens when the rows or
    ''' the layout is missing.
    ''' </summary>
    Friend Overrides Sub InvalidateUIElement()
        If Me.Rows IsNot Nothing AndAlso Me.Layout IsNot Nothing AndAlso Me.Rows.IsPotentiallyVisibleOnScreen Then
            Me.Layout.DirtyGridElement()
        End If
    End Sub

#End Region ' BaseClass

End Class

''' <summary>
''' A band seen from one rows collection, for example a child band reached from the rows of one
''' parent row.
''' </summary>
Friend Class NestedBandReference
    Inherits NestedReference

#Region "Data Members"

    Private m_band As UltraGridBand = Nothing

#End Region ' Data Members

#Region "Constructor"

    Friend Sub New(ByVal rows As RowsCollection, ByVal band As UltraGridBand)
        ' The band's own CalcReference becomes the nesting reference, and the band itself becomes
        ' the context.
        MyBase.New(rows, band.CalcReference, band)

        Me.m_band = band
    End Sub

#End Region ' Constructor

#Region "BaseClass"

    Friend ReadOnly Property Band() As UltraGridBand
        Get
            Return Me.m_band
        End Get
    End Property

    Public Overrides ReadOnly Property ElementName() As String
        Get
            Return Me.Band.CalcReferenceName
        End Get
    End Property

    ''' <summary>
    ''' If the rows belong to this band or to its parent band, the parent is the rows' own
    ''' reference. Otherwise it climbs one band by returning a nested reference for the parent band
    ''' over the same rows. Example: rows in band 0 and this band is band 2. Band 0 is not band 2's
    ''' parent, so the result is a nested reference for band 1. That reference's parent band is band
    ''' 0, which matches the rows, so its BaseParent is the rows reference.
    ''' </summary>
    Public Overrides ReadOnly Property BaseParent() As CalcReference.RefBase
        Get
            If Me.Rows.Band Is Me.m_band.ParentBand OrElse Me.Rows.Band Is Me.m_band Then
                Return RefUtils.GetRowsReference(Me.Rows)
            Else

                Return RefUtils.GetNestedBandReference(Me.Rows, Me.m_band.ParentBand)
            End If
        End Get
    End Property

    ''' <summary>
    ''' The name must be a column of this band. A missing column yields the error reference from
    ''' CreateMissingColumnReference. A chaptered column yields a nested band reference looked up by
    ''' name over the same rows. Any other column yields a nested column reference over these rows.
    ''' </summary>
    Public Overrides Function FindItem(ByVal name As String) As CalcReference.IUltraCalcReference
        ' Check to see if the name is a column name
        '
        Dim column As UltraGridColumn = RefUtils.GetColumn(Me.Band, name, False)

        ' Not a column, return error
        '
        If column Is Nothing Then
            Return RefUtils.CreateMissingColumnReference(Me.Band, name)
        End If

        ' A column in the rows, return the column reference
        '
        If column.IsChaptered Then
            Return RefUtils.GetNestedBandReference(Me.Rows, name)
        End If
        Return RefUtils.GetNestedColumnReference(Me.Rows, column)
    End Function

    ''' <summary>
    ''' An error reference from the band-level lookup passes through unchanged. Any other result is
    ''' cast to SummarySettingsReference and then wrapped as a nested summary over these rows.
    ''' </summary>
    Public Overrides Function FindSummaryItem(ByVal name As String) As CalcReference.IUltraCalcReference
        Dim sref As CalcReference.IUltraCalcReference = RefUtils.GetSummarySettingsReference(Me.Band, name)
        If TypeOf sref Is CalcReference.UltraCalcReferenceError Then
            Return sref
        Else
            ' Create nested summary reference off of summary setting reference.
            ' 
            Dim summaryRef As SummarySettingsReference = DirectCast(sref, SummarySettingsReference)
            Return RefUtils.GetNestedSummarySettingsReference(Me.Rows, summaryRef)

        End If
    End Function

    ''' <summary>
    ''' The index string is not used to pick a row. It only causes the found reference to be
    ''' returned unanchored.
    ''' </summary>
    Public Overrides Function FindItem(ByVal name As String, ByVal index As String) As CalcReference.IUltraCalcReference
        Dim reference As CalcReference.IUltraCalcReference = Me.FindItem(name)

        ' The reference could either be a column or a nested band reference. If it's
        ' a reference, then unanchor it.
        '
        If TypeOf reference Is CalcReference.RefBase Then
            ' Results that are not RefBase are returned as they are.
            Return New CalcReference.RefUnAnchored(TryCast(reference, CalcReference.RefBase))
        Else
            Return reference
        End If
    End Function

    ''' <summary>
    ''' The index and isRelative are ignored, and the result is the same as FindItem(name).
    ''' </summary>
    Public Overrides Function FindItem(ByVal name As String, ByVal index As Integer, ByVal isRelative As Boolean) As CalcReference.IUltraCalcReference
        Return Me.FindItem(name)
    End Function

    Public Overrides Function FindAll(ByVal name As String) As CalcReference.IUltraCalcReference
        Return Me.FindItem(name)
    End Function

    ''' <summary>
    ''' OrElse short-circuits, so each later check runs only when the earlier members exist.
    ''' </summary>
    Public Overrides ReadOnly Property IsDisposedReference() As Boolean
        Get
            Return Me.m_band Is Nothing OrElse Not Me.m_band.IsStillValid OrElse Me.Rows Is Nothing OrElse Not Me.Rows.IsStillValid
        End Get
    End Property


    ''' <summary>
    ''' For root rows the hash depends only on the band. This matches Equals, which compares only
    ''' the band against a BandReference in that case.
    ''' </summary>
    Public Overrides Function GetHashCode() As Integer
        Dim hash As Integer = m_band.GetHashCode()

        If Not Me.Rows.IsRootRowsCollection Then
            hash = hash Xor Me.Rows.GetHashCode()
        End If

        Return hash
    End Function

    Public Overrides Function Equals(ByVal obj As Object) As Boolean

        ' If obj is RefUnAnchored, then try using its Equals implementation.
        ' 
        If TypeOf obj Is CalcReference.RefUnAnchored Then
            Return obj.Equals(Me)
        End If

        Dim other As NestedBandReference = TryCast(obj, NestedBandReference)
        If other IsNot Nothing Then
            ' Both the band and the rows are compared by identity.
            Return m_band Is other.m_band AndAlso Me.Rows Is other.Rows
        End If

        ' Also consider Equals if the NestedBandReference's Rows is a RootRowsCollection
        ' in which case the references should equal based on only the band and not on 
        ' the Rows.
        '
        Dim otherBand As BandReference = TryCast(obj, BandReference)
        If otherBand IsNot Nothing Then
            ' A BandReference matches only when these rows are a root rows collection and the
            ' bands are the same object.
            Return Me.Rows.IsRootRowsCollection AndAlso Me.m_band Is otherBand.Band
        End If

        Return False
    End Function

#End Region ' BaseClass

End Class

''' <summary>
''' A column taken across a rows collection. It is enumerable and yields the column's cells within
''' scope.
''' </summary>
Friend Class NestedColumnReference
    Inherits NestedReference

#Region "Data Members"

    Private m_column As UltraGridColumn = Nothing

    ' The rows whose reference this reference is based on.
    '
    Friend rowsParameter As RowsCollection = Nothing

#End Region ' Data Members

#Region "Constructor"

    ''' <summary>
    ''' The base receives the given rows when the reference is for a summary, when the rows belong
    ''' to another band, or when the band's resolved formula row index source is not ListIndex.
    ''' Otherwise it receives rows.TopLevelRowsCollection. rowsParameter always keeps the rows
    ''' exactly as passed in.
    ''' </summary>
    Friend Sub New(ByVal rows As RowsCollection, ByVal column As UltraGridColumn, ByVal forSummary As Boolean)
        ' Take into account the formula row index source.
        '
        MyBase.New(If(forSummary OrElse rows.Band IsNot column.Band OrElse FormulaRowIndexSource.ListIndex <> rows.Band.FormulaRowIndexSourceResolved, rows, rows.TopLevelRowsCollection), column.CalcReference, column)

        ' Rows must not be deeper than the column. Example: rows of a child band combined with a
        ' column of its parent band throw here.
        If rows.Band.IsDescendantOfBand(column.Band) Then
            Throw New System.ArgumentException("Rows must be at a higher level than the column.")
        End If

        Me.m_column = column
        Me.rowsParameter = rows
    End Sub

    ''' <summary>
    ''' The version comes from the rows' own reference, which sums its counter with those of every
    ''' ancestor rows collection. Without rows it is 0.
    ''' </summary>
    Friend Overrides ReadOnly Property ParserInstanceVersion() As Integer
        Get
            Dim rows As RowsCollection = Me.Rows
            If rows Is Nothing Then
                Return 0
            End If

            Return rows.CalcReference.ParserInstanceVersion
        End Get
    End Property

#End Region ' Constructor

#Region "BaseClass"

    Friend ReadOnly Property Column() As UltraGridColumn
        Get
            Return Me.m_column
        End Get
    End Property

    Public Overrides ReadOnly Property ElementName() As String
        Get
            Return Me.Column.FormulaHolder.ReferenceName
        End Get
    End Property

    ''' <summary>
    ''' If the rows are of the column's band, the parent is the rows reference. Otherwise it is a
    ''' nested band reference for the column's band over these rows.
    ''' </summary>
    Public Overrides ReadOnly Property BaseParent() As CalcReference.RefBase
        Get
            If Object.ReferenceEquals(Me.Rows.Band, Me.Column.Band) Then
                Return RefUtils.GetRowsReference(Me.Rows)
            Else
                Return RefUtils.GetNestedBandReference(Me.Rows, Me.m_column.Band)
            End If
        End Get
    End Property

    ''' <summary>
    ''' Names resolve against the rows' band through the rows reference, not against the column.
    ''' </summary>
    Public Overrides Function FindItem(ByVal name As String) As CalcReference.IUltraCalcReference
        Dim rowsReference As RowsCollectionReference = RefUtils.GetRowsReference(Me.Rows)
        Return rowsReference.FindItem(name)
    End Function

    Public Overrides Function FindSummaryItem(ByVal name As String) As CalcReference.IUltraCalcReference
        Dim rowsReference As RowsCollectionReference = RefUtils.GetRowsReference(Me.Rows)
        Return rowsReference.FindSummaryItem(name)
    End Function

    Public Overrides Function FindItem(ByVal name As String, ByVal index As String) As CalcReference.IUltraCalcReference
        ' Since the rows collection that we pass to the base's ctor is the TopLevelRowsCollection
        ' we need to simply pass the name to FindItem as the rows collection we fetch the
        ' reference from is already the one that we wanted.
        '
        Return Me.FindItem(name)
    End Function

    Public Overrides Function FindAll(ByVal name As String) As CalcReference.IUltraCalcReference
        Return Me.FindItem(name)
    End Function

    Public Overrides Function FindItem(ByVal name As String, ByVal index As Integer, ByVal isRelative As Boolean) As CalcReference.IUltraCalcReference
        Return Me.FindItem(name)
    End Function

    ''' <summary>
    ''' The scope parser limits which cells of this column the returned collection covers.
    ''' </summary>
    Public Overrides Function ScopedReferences(ByVal scopeRP As CalcReference.RefParser) As CalcReference.IUltraCalcReferenceCollection
        Return New RefCellCollection(Me, Me.Column, scopeRP)
    End Function

    ''' <summary>
    ''' Every nested reference of a column shares that column's formula, because it is read from the
    ''' column's ColumnReference. The result is Nothing when the column has no calc reference.
    ''' </summary>
    Public Overrides ReadOnly Property Formula() As CalcReference.IUltraCalcFormula
        Get
            Dim cref As ColumnReference = Me.m_column.CalcReference

            If cref Is Nothing Then
                Return Nothing
            End If

            Return cref.Formula
        End Get
    End Property

    Public Overrides ReadOnly Property IsDisposedReference() As Boolean
        Get
            Return Me.m_column Is Nothing OrElse Not Me.m_column.IsStillValid OrElse Me.Rows Is Nothing OrElse Not Me.Rows.IsStillValid
        End Get
    End Property


    ''' <summary>
    ''' For root rows the hash depends only on the column. This keeps it in line with the
    ''' column-only comparison Equals makes against a ColumnReference.
    ''' </summary>
    Public Overrides Function GetHashCode() As Integer
        Dim hash As Integer = m_column.GetHashCode()

        If Not Me.Rows.IsRootRowsCollection Then
            hash = hash Xor Me.Rows.GetHashCode()
        End If

        Return hash
    End Function

    Public Overrides Function Equals(ByVal obj As Object) As Boolean

        ' If obj is RefUnAnchored, then try using its Equals implementation.
        '            
        If TypeOf obj Is CalcReference.RefUnAnchored Then
            Return obj.Equals(Me)
        End If

        Dim other As NestedColumnReference = TryCast(obj, NestedColumnReference)
        If other IsNot Nothing Then
            ' Both the column and the rows are compared by identity.
            Return m_column Is other.m_column AndAlso Me.Rows Is other.Rows
        End If

        ' Also consider Equals if the NestedColumnReference's Rows is a RootRowsCollection
        ' in which case the references should equal based on only the column and not on 
        ' the Rows.
        '
        Dim otherColumnRef As ColumnReference = TryCast(obj, ColumnReference)
        If otherColumnRef IsNot Nothing Then
            Return Me.Rows.IsRootRowsCollection AndAlso m_column Is otherColumnRef.Column
        End If

        Return False
    End Function

    Public Overrides ReadOnly Property References() As CalcReference.IUltraCalcReferenceCollection
        Get
            ' The scope comes from this reference's own parsed reference.
            Return Me.ScopedReferences(Me.ParsedReference)
        End Get
    End Property

    Public Overrides ReadOnly Property IsEnumerable() As Boolean
        Get
            ' This reference always stands for a range of cells, not for a single value.
            Return True
        End Get
    End Property

#End Region ' BaseClass

End Class

''' <summary>
''' A summary evaluated over one rows collection, built from a band-level SummarySettingsReference.
''' </summary>
Friend Class NestedSummarySettingsReference
    Inherits NestedReference

#Region "Data Members"

    Private m_summaryReference As SummarySettingsReference = Nothing

#End Region ' Data Members

#Region "Constructor"

    Friend Sub New(ByVal rows As RowsCollection, ByVal summaryReference As SummarySettingsReference)
        ' The summary reference acts as the nesting reference, and its context is reused.
        MyBase.New(rows, summaryReference, summaryReference.Context)

        Me.m_summaryReference = summaryReference
    End Sub

#End Region ' Constructor

#Region "BaseClass"

    Public Overrides ReadOnly Property Formula() As CalcReference.IUltraCalcFormula
        Get
            ' The formula is shared with the underlying summary reference, not held here.
            Return Me.SummaryReference.Formula
        End Get
    End Property

    Friend ReadOnly Property SummaryReference() As SummarySettingsReference
        Get
            Return m_summaryReference
        End Get
    End Property

    Friend ReadOnly Property Summary() As SummarySettings
        Get
            Return Me.SummaryReference.Summary
        End Get
    End Property

    Public Overrides ReadOnly Property ElementName() As String
        Get
            Return Me.SummaryReference.ElementName
        End Get
    End Property

    ''' <summary>
    ''' Within the summary's own band, a group-level summary takes its parent from the summary
    ''' reference, and other summaries take the rows reference. Across bands, the parent is a nested
    ''' band reference for the summary's band over these rows.
    ''' </summary>
    Public Overrides ReadOnly Property BaseParent() As CalcReference.RefBase
        Get
            If Object.ReferenceEquals(Me.Rows.Band, Me.Summary.Band) Then
                ' A group-level summary reference's base parent is taken from the
                ' summary reference itself.
                ' 
                If TypeOf Me.SummaryReference Is GroupLevelSummarySettingsReference Then
                    Return Me.SummaryReference.BaseParent
                Else
                    Return RefUtils.GetRowsReference(Me.Rows)
                End If
            Else

                Return RefUtils.GetNestedBandReference(Me.Rows, Me.Summary.Band)
            End If
        End Get
    End Property

    ''' <summary>
    ''' This is fetched through RefUtils on each access, not cached.
    ''' </summary>
    Private ReadOnly Property RowsReference() As RowsCollectionReference
        Get
            Return RefUtils.GetRowsReference(Me.Rows)
        End Get
    End Property

    ''' <summary>
    ''' All lookups, including the indexed ones, are delegated unchanged to the rows reference.
    ''' </summary>
    Public Overrides Function FindItem(ByVal name As String) As CalcReference.IUltraCalcReference
        ' Use the reference of the rows against which this reference was fetched.
        '
        Return Me.RowsReference.FindItem(name)
    End Function

    Public Overrides Function FindSummaryItem(ByVal name As String) As CalcReference.IUltraCalcReference
        Return Me.RowsReference.FindSummaryItem(name)
    End Function

    Public Overrides Function FindItem(ByVal name As String, ByVal index As String) As CalcReference.IUltraCalcReference
        Return Me.RowsReference.FindItem(name, index)
    End Function

    Public Overrides Function FindItem(ByVal name As String, ByVal index As Integer, ByVal isRelative As Boolean) As CalcReference.IUltraCalcReference
        Return Me.RowsReference.FindItem(name, index, isRelative)
    End Function

    Public Overrides Function FindAll(ByVal name As String) As CalcReference.IUltraCalcReference
        Return Me.FindItem(name)
    End Function

    Public Overrides Function ScopedReferences(ByVal scopeRP As CalcReference.RefParser) As CalcReference.IUltraCalcReferenceCollection
        ' The scope parser limits which summary values the returned collection covers.
        Return New RefSummaryValueCollection(Me, Me.Summary, scopeRP)
    End Function

    Public Overrides ReadOnly Property IsDisposedReference() As Boolean
        Get
            Return Me.Summary Is Nothing OrElse Not Me.Summary.IsStillValid OrElse Me.Rows Is Nothing OrElse Not Me.Rows.IsStillValid
        End Get
    End Property


    Public Overrides Function GetHashCode() As Integer
        ' For root rows the hash depends only on the summary, matching the summary-only comparison
        ' Equals makes in that case.
        Dim hash As Integer = Me.Summary.GetHashCode()

        If Not Me.Rows.IsRootRowsCollection Then
            hash = hash Xor Me.Rows.GetHashCode()
        End If

        Return hash
    End Function

    Public Overrides Function Equals(ByVal obj As Object) As Boolean

        ' If obj is RefUnAnchored, then try using its Equals implementation.
        '            
        If TypeOf obj Is CalcReference.RefUnAnchored Then
            Return obj.Equals(Me)
        End If

        Dim other As NestedSummarySettingsReference = TryCast(obj, NestedSummarySettingsReference)
        If other IsNot Nothing Then
            ' Unlike the band and column variants, the summary references are compared with
            ' Equals, not by identity.
            Return Me.Rows Is other.Rows AndAlso m_summaryReference.Equals(other.m_summaryReference)
        End If

        ' Also consider Equals if the NestedSummarySettingsReference's Rows is a RootRowsCollection
        ' in which case the references should equal based on only the summary and not on 
        ' the Rows.
        '
        Dim otherSummaryRef As SummarySettingsReference = TryCast(obj, SummarySettingsReference)
        If otherSummaryRef IsNot Nothing Then
            Return Me.Rows.IsRootRowsCollection AndAlso Me.SummaryReference.Equals(otherSummaryRef)
        End If

        Return False
    End Function

    Public Overrides ReadOnly Property References() As CalcReference.IUltraCalcReferenceCollection
        Get
            Return Me.ScopedReferences(Me.ParsedReference)
        End Get
    End Property

    Public Overrides ReadOnly Property IsEnumerable() As Boolean
        Get
            Return True
        End Get
    End Property

#End Region ' BaseClass

End Class
