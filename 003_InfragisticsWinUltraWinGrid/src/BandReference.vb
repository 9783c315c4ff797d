#Region "Imports"
Imports CalcReference = Infragistics.Win.CalcEngine
#End Region ' Imports

' The calc reference of a band: its items are its columns, child bands and summaries.
'
Friend Class BandReference
    Inherits UltraGridRefBase

    Private m_band As UltraGridBand = Nothing

    ' The group-level references of the band's summaries, one for each summary and
    ' group-by column.
    Private groupLevelSummaryReferences As New Hashtable()

    ' The summaries version the band's summary references were last verified against.
    Friend verifiedSummariesVersion As Integer = -1

    Friend Sub New(ByVal band As UltraGridBand)
        MyBase.New(band.Layout, band)
        Me.m_band = band
    End Sub

    Friend ReadOnly Property Band() As UltraGridBand
        Get
            Return Me.m_band
        End Get
    End Property

    Friend Overrides ReadOnly Property BandContext() As UltraGridBand
        Get
            Return Me.m_band
        End Get
    End Property

    Public Overrides ReadOnly Property ElementName() As String
        Get
            Return Me.m_band.CalcReferenceName
        End Get
    End Property

    Public Overrides ReadOnly Property BaseParent() As CalcReference.RefBase
        Get
            If Me.m_band.ParentBand Is Nothing Then
                Return Me.Layout.CalcReference
            End If
            Return Me.m_band.ParentBand.CalcReference
        End Get
    End Property

    Public Overrides ReadOnly Property IsDisposedReference() As Boolean
        Get
            Return Me.m_band.Disposed
        End Get
    End Property

    ' A column or child band of the band by name.
    Public Overrides Function FindItem(ByVal name As String) As CalcReference.IUltraCalcReference
        Dim column As UltraGridColumn = RefUtils.GetColumn(Me.m_band, name, False)
        If column IsNot Nothing AndAlso Not column.IsChaptered Then
            Return column.CalcReference
        End If

        Dim childBand As UltraGridBand = RefUtils.GetBand(Me.Layout, Me.m_band, name)
        If childBand IsNot Nothing Then
            Return childBand.CalcReference
        End If

        Return RefUtils.CreateMissingColumnReference(Me.m_band, name)
    End Function

    Public Overrides Function FindSummaryItem(ByVal name As String) As CalcReference.IUltraCalcReference
        Return RefUtils.GetSummarySettingsReference(Me.m_band, name)
    End Function

    ' The reference of the summary a summary value belongs to: the group-level one when the
    ' value is in group-by rows.
    Friend Function GetSummarySettingsReference(ByVal summaryValue As SummaryValue) As SummarySettingsReference
        Dim rows As RowsCollection = summaryValue.ParentRows
        Dim groupByColumn As UltraGridColumn = If(rows Is Nothing, Nothing, rows.GroupByColumn)
        Return Me.GetSummarySettingsReference(summaryValue.SummarySettings, groupByColumn)
    End Function

    Friend Function GetSummarySettingsReference(ByVal summary As SummarySettings, ByVal groupByColumn As UltraGridColumn) As SummarySettingsReference
        If groupByColumn Is Nothing Then
            Return summary.CalcReference
        End If

        Dim perColumn As Hashtable = CType(Me.groupLevelSummaryReferences(summary), Hashtable)
        If perColumn Is Nothing Then
            perColumn = New Hashtable()
            Me.groupLevelSummaryReferences(summary) = perColumn
        End If

        Dim reference As GroupLevelSummarySettingsReference = CType(perColumn(groupByColumn), GroupLevelSummarySettingsReference)
        If reference Is Nothing Then
            reference = New GroupLevelSummarySettingsReference(summary, groupByColumn)
            perColumn(groupByColumn) = reference
        End If

        Return reference
    End Function

End Class
