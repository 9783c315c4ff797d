#Region "Imports"
Imports CalcReference = Infragistics.Win.CalcEngine
#End Region ' Imports

' The calc reference of a formula that belongs to a band's column or summary: its name is
' the formula holder's, its parent is the band's reference, in which names in the formula are
' looked up, and it enumerates what the formula calculates (the column's cells or the
' summary's values).
'
Friend MustInherit Class BandFormulaRefBase
    Inherits FormulaRefBase

    Friend Sub New(ByVal layout As UltraGridLayout, ByVal context As Object, ByVal formulaHolder As FormulaHolder)
        MyBase.New(layout, context, formulaHolder)
    End Sub

    Public Overrides ReadOnly Property ElementName() As String
        Get
            Return Me.FormulaHolder.ReferenceName
        End Get
    End Property

    Public Overrides ReadOnly Property BaseParent() As CalcReference.RefBase
        Get
            Return Me.BandContext.CalcReference
        End Get
    End Property

    Public Overrides ReadOnly Property IsEnumerable() As Boolean
        Get
            Return True
        End Get
    End Property

    ' Names in the formula are looked up in its band.
    Public Overrides Function FindItem(ByVal name As String) As CalcReference.IUltraCalcReference
        Return Me.BandContext.CalcReference.FindItem(name)
    End Function

    Public Overrides Function FindSummaryItem(ByVal name As String) As CalcReference.IUltraCalcReference
        Return Me.BandContext.CalcReference.FindSummaryItem(name)
    End Function

    Public Overrides Function FindAll(ByVal name As String) As CalcReference.IUltraCalcReference
        Return Me.FindItem(name)
    End Function

    Public Overrides ReadOnly Property References() As CalcReference.IUltraCalcReferenceCollection
        Get
            Return Me.ScopedReferences(Me.ParsedReference)
        End Get
    End Property

End Class
