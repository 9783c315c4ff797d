#Region "Imports"
Imports CalcReference = Infragistics.Win.CalcEngine
#End Region ' Imports

' The calc reference of a summary: it holds the summary's formula, and enumerates the
' summary's values (one for each rows collection), which the formula calculates.
'
Friend Class SummarySettingsReference
    Inherits BandFormulaRefBase

    Private m_summary As SummarySettings = Nothing

    Friend Sub New(ByVal summary As SummarySettings)
        MyBase.New(summary.Band.Layout, summary, summary.FormulaHolder)
        Me.m_summary = summary
    End Sub

    Friend ReadOnly Property Summary() As SummarySettings
        Get
            Return Me.m_summary
        End Get
    End Property

    Friend Overrides ReadOnly Property BandContext() As UltraGridBand
        Get
            Return Me.m_summary.Band
        End Get
    End Property

    Public Overrides ReadOnly Property IsDisposedReference() As Boolean
        Get
            Return Me.m_summary.Disposed OrElse Me.m_summary.Band Is Nothing
        End Get
    End Property

    Public Overrides Function ScopedReferences(ByVal scopeRP As CalcReference.RefParser) As CalcReference.IUltraCalcReferenceCollection
        Return New RefSummaryValueCollection(Me, Me.m_summary, scopeRP)
    End Function

    Public Overrides Function GetHashCode() As Integer
        Return Me.m_summary.GetHashCode()
    End Function

    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        If TypeOf obj Is CalcReference.RefUnAnchored Then
            Return obj.Equals(Me)
        End If

        Dim other As SummarySettingsReference = TryCast(obj, SummarySettingsReference)
        Return other IsNot Nothing AndAlso other.GetType() Is Me.GetType() AndAlso other.m_summary Is Me.m_summary
    End Function

End Class
