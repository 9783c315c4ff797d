#Region "Imports"
Imports CalcReference = Infragistics.Win.CalcEngine
#End Region ' Imports

' The calc reference of a cell: its value is the cell's value, or what its column's
' formula calculated for it.
'
Friend Class CellReference
    Inherits FormulaTargetRefBase

    Private m_cell As UltraGridCell = Nothing

    Friend Sub New(ByVal cell As UltraGridCell)
        MyBase.New(cell.Column.Layout, cell.Column.CalcReference, cell)
        Me.m_cell = cell
    End Sub

    Friend ReadOnly Property Cell() As UltraGridCell
        Get
            Return Me.m_cell
        End Get
    End Property

    Friend Overrides ReadOnly Property BandContext() As UltraGridBand
        Get
            Return Me.m_cell.Column.Band
        End Get
    End Property

    Public Overrides ReadOnly Property ElementName() As String
        Get
            Return Me.m_cell.Column.FormulaHolder.ReferenceName
        End Get
    End Property

    Public Overrides ReadOnly Property BaseParent() As CalcReference.RefBase
        Get
            Return Me.RowReference
        End Get
    End Property

    ' The reference of the cell's row.
    Private ReadOnly Property RowReference() As RowReferenceBase
        Get
            Return DirectCast(RefUtils.GetRowReference(Me.m_cell.Row), RowReferenceBase)
        End Get
    End Property

    Public Overrides ReadOnly Property IsDataReference() As Boolean
        Get
            Return True
        End Get
    End Property

    Public Overrides ReadOnly Property IsDisposedReference() As Boolean
        Get
            Return Me.m_cell.Row Is Nothing OrElse Not Me.m_cell.Row.IsStillValid
        End Get
    End Property

    ' Names in the cell's scope are the other cells of its row.
    Public Overrides Function FindItem(ByVal name As String) As CalcReference.IUltraCalcReference
        Return Me.RowReference.FindItem(name)
    End Function

    Public Overrides Function FindSummaryItem(ByVal name As String) As CalcReference.IUltraCalcReference
        Return Me.RowReference.FindSummaryItem(name)
    End Function

    Public Overrides Function FindAll(ByVal name As String) As CalcReference.IUltraCalcReference
        Return Me.FindItem(name)
    End Function

    ' A formula column's cell has the calculated value; any other cell its own value.
    Public Overrides Property Value() As CalcReference.UltraCalcValue
        Get
            If Me.HasFormula Then
                Return MyBase.Value
            End If
            Return RefUtils.GetCalcValue(Me.m_cell.Value, Me)
        End Get
        Set(ByVal value As CalcReference.UltraCalcValue)
            MyBase.Value = value
            Me.InvalidateUIElement()
        End Set
    End Property

    Friend Overrides Sub InvalidateUIElement()
        If Me.m_cell.Row IsNot Nothing Then
            Me.m_cell.Row.InvalidateItemAllRegions()
        End If
    End Sub

    Public Overrides Function GetHashCode() As Integer
        Return Me.m_cell.GetHashCode()
    End Function

    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        If TypeOf obj Is CalcReference.RefUnAnchored Then
            Return obj.Equals(Me)
        End If

        Dim other As CellReference = TryCast(obj, CellReference)
        Return other IsNot Nothing AndAlso other.m_cell Is Me.m_cell
    End Function

End Class
