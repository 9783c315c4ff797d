Imports System.Text.RegularExpressions
Imports Infragistics.Shared
Imports Infragistics.Win
Imports CalcReference = Infragistics.Win.CalcEngine

''' <summary>
''' Base for column and summary references that own a formula compiled and registered with the
''' calc manager.
''' </summary>
Friend MustInherit Class FormulaRefBase
    Inherits UltraGridRefBase

#Region "Data Members"

    Private m_formula As CalcReference.IUltraCalcFormula = Nothing

    Friend valueDirtyCounter As Integer = 0
    Friend visibleCounter As Integer = 0

    Private m_formulaHolder As FormulaHolder = Nothing

    ' This flag is set if the formula is automatically generated for 
    ' something like SUM(Price). This way on serialization we don't
    ' serialize this kind of formulas.
    '
    Friend dummyFormula As Boolean = False

#End Region ' Data Members

#Region "Constructor"

    Friend Sub New(ByVal layout As UltraGridLayout, ByVal context As Object, ByVal formulaHolder As FormulaHolder)

        ' We should always pass in the layout to UltraGridRefBase ctor. Otherwise
        ' if the CalcManager needs to be sent a message, it won't have the layout
        ' in that case.
        '
        MyBase.New(layout, context)

        Me.m_formulaHolder = formulaHolder

    End Sub

#End Region ' Constructor

#Region "BaseClass"

    Friend ReadOnly Property FormulaHolder() As FormulaHolder
        Get
            Return Me.m_formulaHolder
        End Get
    End Property

    Friend ReadOnly Property HasFormulaSyntaxError() As Boolean
        Get
            Return Me.Formula IsNot Nothing AndAlso Me.Formula.HasSyntaxError
        End Get
    End Property

    Friend ReadOnly Property FormulaSyntaxError() As String
        Get
            If Not Me.HasFormulaSyntaxError Then
                Return Nothing
            End If

            Return Me.Formula.SyntaxError
        End Get
    End Property

    ''' <summary>
    ''' Re-registers only when the string differs from the compiled one. With no current formula
    ''' it always registers, even for Nothing or empty.
    ''' </summary>
    Friend Sub EnsureFormulaRegistered(ByVal formulaString As String)
        If Me.Formula IsNot Nothing AndAlso String.Equals(formulaString, Me.Formula.FormulaString) Then
            Return
        End If

        Me.RegisterFormula(formulaString)
    End Sub

    ''' <summary>
    ''' The old formula is removed before any new one is compiled, so at most one is registered.
    ''' Without a manager, nothing changes and the old formula is kept.
    ''' </summary>
    Friend Sub RegisterFormula(ByVal newFormulaString As String)
        Dim manager As CalcReference.IUltraCalcManager = Me.CalcManager
        If manager IsNot Nothing Then
            If m_formula IsNot Nothing Then
                RefUtils.RemoveFormulaHelper(manager, m_formula)
            End If
            m_formula = Nothing

            Dim summaryRef As SummarySettingsReference = TryCast(Me, SummarySettingsReference)

            If summaryRef IsNot Nothing AndAlso Not summaryRef.IsDisposedReference Then
                ' A summary without a formula gets a sum over its source column. For example,
                ' source column Price gives "SUM( [Price] )", flagged as dummy so it is not
                ' serialized. With no source column name, no formula is set.
                summaryRef.dummyFormula = False
                If (newFormulaString Is Nothing OrElse newFormulaString.Length = 0) Then

                    Dim sc As UltraGridColumn = summaryRef.Summary.SourceColumn
                    Dim sourceColumnReferenceName As String = If(sc IsNot Nothing, sc.FormulaHolder.ReferenceName, Nothing)

                    If sourceColumnReferenceName IsNot Nothing AndAlso sourceColumnReferenceName.Length > 0 Then
                        Dim dummyFormulaString As String = "SUM( [" & sourceColumnReferenceName & "] )"
                        summaryRef.dummyFormula = True
                        newFormulaString = dummyFormulaString
                    End If
                End If
            End If

            ' A Nothing or empty string leaves no formula.
            If newFormulaString IsNot Nothing AndAlso newFormulaString.Length > 0 Then
                Me.m_formula = manager.CompileFormula(Me, newFormulaString)

                ' A formula with a syntax error stays in Formula for error reporting but is
                ' never added to the manager.
                If Me.m_formula.HasSyntaxError Then
                    Return
                End If

                RefUtils.AddFormulaHelper(manager, Me.m_formula)
            End If
        End If
    End Sub

    Public Overrides ReadOnly Property Formula() As CalcReference.IUltraCalcFormula
        Get
            Return Me.m_formula
        End Get
    End Property

    Friend ReadOnly Property HasFormula() As Boolean
        Get
            Return Nothing IsNot Me.Formula
        End Get
    End Property

    Private Function CreateReferenceHelper(ByVal referenceName As String) As CalcReference.RefBase
        Dim band As UltraGridBand = If(TypeOf Me Is SummarySettingsReference, DirectCast(Me, SummarySettingsReference).Summary.Band, DirectCast(Me, ColumnReference).Column.Band)
        ' Accepts any number of "../", then a name without '/' or '(', then an optional "()"
        ' or "(*)". For example, "../../Total()" names summary Total and "../Price(*)" names
        ' column Price. A name with no parentheses yields Nothing.
        Dim m As Match = Regex.Match(referenceName, "^(\.\.\/)*([^\/\(]+)(\(\s*(\*?)\s*\))?$")
        If m IsNot Nothing AndAlso m.Success Then
            Dim tagName As String = m.Groups(2).Value

            ' This is used to indicate summary name w/o any aggregates
            Dim isSummaryButNoAggregates As Boolean = 0 < m.Groups(3).Value.Length AndAlso 0 = m.Groups(4).Value.Length

            ' This is used to indicate unbound column name with the wildcard
            Dim isUnboundWc As Boolean = Not isSummaryButNoAggregates AndAlso "*" = m.Groups(4).Value

            ' Summaries are looked up in this reference's band. Group-level ones come from the
            ' band reference with the same group-by column.
            If isSummaryButNoAggregates Then
                Dim sr As SummarySettings = RefUtils.GetSummarySettings(band, tagName)
                If sr IsNot Nothing Then
                    Dim groupLevelRef As GroupLevelSummarySettingsReference = TryCast(Me, GroupLevelSummarySettingsReference)
                    If groupLevelRef Is Nothing Then
                        Return RefUtils.GetSummarySettingsReference(sr)
                    Else
                        Return sr.Band.CalcReference.GetSummarySettingsReference(sr, groupLevelRef.GroupByColumn)
                    End If
                End If
            ElseIf isUnboundWc Then
                Dim column As UltraGridColumn = RefUtils.GetColumn(band, tagName, False)
                If column IsNot Nothing Then
                    Return RefUtils.GetColumnReference(column)
                End If
            End If
        End If

        Return Nothing
    End Function

    Public Overrides Function CreateReference(ByVal referenceName As String) As CalcReference.IUltraCalcReference
        ' Let CreateReference of the summary reference handle summary references. Summary
        ' reference creates summary reference of comparable band.
        '
        Dim r As CalcReference.IUltraCalcReference
        ' A group-level summary delegates to its summary's plain reference.
        If TypeOf Me Is GroupLevelSummarySettingsReference Then
            r = DirectCast(Me, GroupLevelSummarySettingsReference).Summary.CalcReference.CreateReference(referenceName)
        Else
            r = MyBase.CreateReference(referenceName)
        End If

        ' If the reference could not be created, then try parsing the ReferenceName to
        ' see if it's a relative reference and create it. For example this could be a
        ' reference like ../../ColumnName(*) for a column reference for ColumnName in
        ' the parent's parent's band.
        '
        If r Is Nothing OrElse TypeOf r Is CalcReference.UltraCalcReferenceError Then
            ' The fallback works only for the pattern above. The wrapper keeps the original
            ' text as its relative path, which ResolveReferenceHelper walks when resolving.
            Dim reference As CalcReference.RefBase = Me.CreateReferenceHelper(referenceName)
            If reference IsNot Nothing Then
                Dim unAnchored As CalcReference.RefUnAnchored = New CalcReference.RefUnAnchored(reference)
                unAnchored.RelativeReference = New CalcReference.RefParser(referenceName)

                r = unAnchored
            End If
        End If

        Return r
    End Function

#End Region ' BaseClass

End Class
