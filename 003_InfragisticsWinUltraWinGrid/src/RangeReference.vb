#Region "Imports"
Imports CalcReference = Infragistics.Win.CalcEngine
#End Region ' Imports

' A reference to a range of cells of a column, from one cell reference to another.
'
Friend Class RangeReference
    Inherits UltraGridRefBase

    Private m_fromReference As UltraGridRefBase = Nothing
    Private m_toReference As UltraGridRefBase = Nothing

    Friend Sub New(ByVal fromReference As UltraGridRefBase, ByVal toReference As UltraGridRefBase)
        MyBase.New(fromReference.Layout, fromReference.Context)
        Me.m_fromReference = fromReference
        Me.m_toReference = toReference
    End Sub

    Public Overrides ReadOnly Property ElementName() As String
        Get
            Return Me.m_fromReference.ElementName & ":" & Me.m_toReference.ElementName
        End Get
    End Property

    Public Overrides ReadOnly Property BaseParent() As CalcReference.RefBase
        Get
            Return Me.m_fromReference.BaseParent
        End Get
    End Property

    ' The range as seen from the given rows and row.
    Friend Function GetResolvedRangeReference(ByVal rows As RowsCollection, ByVal rowContext As UltraGridRow) As CalcReference.IUltraCalcReference
        Return Me
    End Function

End Class
