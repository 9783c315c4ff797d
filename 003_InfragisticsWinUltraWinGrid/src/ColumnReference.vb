#Region "Imports"
Imports CalcReference = Infragistics.Win.CalcEngine
#End Region ' Imports

' The calc reference of a column: it holds the column's formula, and enumerates the
' column's cells, whose values the formula calculates.
'
Friend Class ColumnReference
    Inherits BandFormulaRefBase

    Private m_column As UltraGridColumn = Nothing

    Friend Sub New(ByVal column As UltraGridColumn)
        MyBase.New(column.Layout, column, column.FormulaHolder)
        Me.m_column = column
    End Sub

    Friend ReadOnly Property Column() As UltraGridColumn
        Get
            Return Me.m_column
        End Get
    End Property

    Friend Overrides ReadOnly Property BandContext() As UltraGridBand
        Get
            Return Me.m_column.Band
        End Get
    End Property

    Public Overrides ReadOnly Property IsDisposedReference() As Boolean
        Get
            Return Not Me.m_column.IsStillValid
        End Get
    End Property

    Public Overrides Function ScopedReferences(ByVal scopeRP As CalcReference.RefParser) As CalcReference.IUltraCalcReferenceCollection
        Return New RefCellCollection(Me, Me.m_column, scopeRP)
    End Function

    Public Overrides Function GetHashCode() As Integer
        Return Me.m_column.GetHashCode()
    End Function

    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        If TypeOf obj Is CalcReference.RefUnAnchored OrElse TypeOf obj Is NestedColumnReference Then
            Return obj.Equals(Me)
        End If

        Dim other As ColumnReference = TryCast(obj, ColumnReference)
        Return other IsNot Nothing AndAlso other.m_column Is Me.m_column
    End Function

End Class
