#Region "Imports"
Imports CalcReference = Infragistics.Win.CalcEngine
#End Region ' Imports

' Base class of the grid's calc references: every reference knows the layout it belongs
' to (and so the grid and its calc manager) and the grid object it stands for.
'
Friend MustInherit Class UltraGridRefBase
    Inherits CalcReference.RefBase

#Region "Data Members"

    Private m_layout As UltraGridLayout = Nothing
    Private m_context As Object = Nothing

#End Region ' Data Members

#Region "Constructor"

    Friend Sub New(ByVal layout As UltraGridLayout, ByVal context As Object)
        Me.m_layout = layout
        Me.m_context = context
    End Sub

#End Region ' Constructor

#Region "BaseClass"

    Friend ReadOnly Property Layout() As UltraGridLayout
        Get
            Return Me.m_layout
        End Get
    End Property

    ' The grid object (layout, band, column, rows, row, cell, summary...) this reference
    ' stands for.
    Public Overrides ReadOnly Property Context() As Object
        Get
            Return Me.m_context
        End Get
    End Property

    Friend ReadOnly Property Grid() As UltraGridBase
        Get
            Return If(Me.m_layout Is Nothing, Nothing, Me.m_layout.Grid)
        End Get
    End Property

    Friend ReadOnly Property CalcManager() As CalcReference.IUltraCalcManager
        Get
            Dim grid As UltraGridBase = Me.Grid
            Return If(grid Is Nothing, Nothing, grid.CalcManager)
        End Get
    End Property

    ' The column this reference stands for, if it stands for one.
    Friend ReadOnly Property ColumnContext() As UltraGridColumn
        Get
            Return TryCast(Me.m_context, UltraGridColumn)
        End Get
    End Property

    ' The band whose columns and summaries the names in this reference's formulas refer to.
    Friend Overridable ReadOnly Property BandContext() As UltraGridBand
        Get
            Return Nothing
        End Get
    End Property

    ' Bumped when the rows a reference was parsed against change, so parsed references get
    ' resolved again.
    Friend Overridable ReadOnly Property ParserInstanceVersion() As Integer
        Get
            Return 0
        End Get
    End Property

    ' The calc manager's own deferred-calculation setting for this reference.
    Friend ReadOnly Property RecalcDeferredBase() As Boolean
        Get
            Return MyBase.RecalcDeferred
        End Get
    End Property

    ' Formulas are calculated only for what is shown, unless the layout has suspended that
    ' while it calculates every formula.
    Public Overrides ReadOnly Property RecalcDeferred() As Boolean
        Get
            If Me.RecalcDeferredBase AndAlso Me.m_layout IsNot Nothing AndAlso Me.m_layout.HasCalcReference Then
                Return Not Me.m_layout.CalcReference.recalcDeferredSuspended
            End If
            Return Me.RecalcDeferredBase
        End Get
    End Property

    ' Redraws what shows this reference's value.
    Friend Overridable Sub InvalidateUIElement()
        If Me.m_layout IsNot Nothing Then
            Me.m_layout.DirtyGridElement()
        End If
    End Sub

#End Region ' BaseClass

End Class
