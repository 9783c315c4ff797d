#Region "Imports"
Imports CalcReference = Infragistics.Win.CalcEngine
#End Region ' Imports

' The reference of a summary at the level of the group-by rows of one group-by column:
' its values are those of the rows under each group-by row.
'
Friend Class GroupLevelSummarySettingsReference
    Inherits SummarySettingsReference

    Private m_groupByColumn As UltraGridColumn = Nothing

    Friend Sub New(ByVal summary As SummarySettings, ByVal groupByColumn As UltraGridColumn)
        MyBase.New(summary)
        Me.m_groupByColumn = groupByColumn
    End Sub

    Friend ReadOnly Property GroupByColumn() As UltraGridColumn
        Get
            Return Me.m_groupByColumn
        End Get
    End Property

    ' The group level the summary is calculated at (the level of its group-by column).
    Friend ReadOnly Property ParentReference() As GroupLevelSummarySettingsReference
        Get
            Return Me
        End Get
    End Property

    Public Overrides Function GetHashCode() As Integer
        Return MyBase.GetHashCode() Xor Me.m_groupByColumn.GetHashCode()
    End Function

    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        Dim other As GroupLevelSummarySettingsReference = TryCast(obj, GroupLevelSummarySettingsReference)
        Return other IsNot Nothing AndAlso other.Summary Is Me.Summary AndAlso other.m_groupByColumn Is Me.m_groupByColumn
    End Function

End Class
