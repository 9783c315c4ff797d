#Region "Imports"
Imports CalcReference = Infragistics.Win.CalcEngine
#End Region ' Imports

' Base class of the references whose value a formula of another reference calculates: a
' cell gets its value from its column's formula, a summary value from its summary's.
'
Friend MustInherit Class FormulaTargetRefBase
    Inherits UltraGridRefBase

#Region "Data Members"

    Private m_containingFormulaRef As FormulaRefBase = Nothing

    ' The formula's counters this target's value was last verified against.
    Friend verifiedValueDirtyCounter As Integer = -1
    Friend verifiedRecalcVisibleVersion As Integer = -1

#End Region ' Data Members

#Region "Constructor"

    Friend Sub New(ByVal layout As UltraGridLayout, ByVal containingFormulaRef As FormulaRefBase, ByVal context As Object)
        MyBase.New(layout, context)
        Me.m_containingFormulaRef = containingFormulaRef
    End Sub

#End Region ' Constructor

#Region "BaseClass"

    ' The reference (column or summary) whose formula calculates this target.
    Friend ReadOnly Property ContainingFormulaRef() As FormulaRefBase
        Get
            Return Me.m_containingFormulaRef
        End Get
    End Property

    Public Overrides ReadOnly Property Formula() As CalcReference.IUltraCalcFormula
        Get
            Return If(Me.m_containingFormulaRef Is Nothing, Nothing, Me.m_containingFormulaRef.Formula)
        End Get
    End Property

    Public Overrides ReadOnly Property RecalcDeferred() As Boolean
        Get
            Return Me.m_containingFormulaRef IsNot Nothing AndAlso Me.m_containingFormulaRef.RecalcDeferred
        End Get
    End Property

#End Region ' BaseClass

End Class
