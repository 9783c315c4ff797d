#Region "Imports"
Imports CalcReference = Infragistics.Win.CalcEngine
#End Region ' Imports

' Base class of the calc references of rows: the names in a row's scope are the cells of
' the row.
'
Friend MustInherit Class RowReferenceBase
    Inherits UltraGridRefBase

    Private m_row As UltraGridRow = Nothing

    Friend Sub New(ByVal row As UltraGridRow)
        MyBase.New(row.Band.Layout, row)
        Me.m_row = row
    End Sub

    Friend ReadOnly Property Row() As UltraGridRow
        Get
            Return Me.m_row
        End Get
    End Property

    Friend Overrides ReadOnly Property BandContext() As UltraGridBand
        Get
            Return Me.m_row.Band
        End Get
    End Property

    Public Overrides ReadOnly Property ElementName() As String
        Get
            Return Me.m_row.Band.CalcReferenceName
        End Get
    End Property

    Public Overrides ReadOnly Property BaseParent() As CalcReference.RefBase
        Get
            Return RefUtils.GetRowsReference(Me.m_row.ParentCollection)
        End Get
    End Property

    Public Overrides ReadOnly Property IsDisposedReference() As Boolean
        Get
            Return Not Me.m_row.IsStillValid
        End Get
    End Property

    ' A cell of the row by its column's name.
    Public Overrides Function FindItem(ByVal name As String) As CalcReference.IUltraCalcReference
        Dim column As UltraGridColumn = RefUtils.GetColumn(Me.m_row.Band, name, False)
        If column Is Nothing Then
            Return RefUtils.GetRowsReference(Me.m_row.ParentCollection).FindItem(name)
        End If
        Return RefUtils.GetCellReference(Me.m_row, column)
    End Function

    Public Overrides Function FindSummaryItem(ByVal name As String) As CalcReference.IUltraCalcReference
        Return RefUtils.GetRowsReference(Me.m_row.ParentCollection).FindSummaryItem(name)
    End Function

    Public Overrides Function FindAll(ByVal name As String) As CalcReference.IUltraCalcReference
        Return Me.FindItem(name)
    End Function

    Public Overrides Function GetHashCode() As Integer
        Return Me.m_row.GetHashCode()
    End Function

    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        If TypeOf obj Is CalcReference.RefUnAnchored Then
            Return obj.Equals(Me)
        End If

        Dim other As RowReferenceBase = TryCast(obj, RowReferenceBase)
        Return other IsNot Nothing AndAlso other.m_row Is Me.m_row
    End Function

End Class
