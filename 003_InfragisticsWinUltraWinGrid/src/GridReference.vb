#Region "Imports"
Imports CalcReference = Infragistics.Win.CalcEngine
#End Region ' Imports

' The root calc reference of a grid: its layout. Its items are the root bands.
'
Friend Class GridReference
    Inherits UltraGridRefBase

    ' Set while the layout queues and recalculates every formula, so that deferred formulas
    ' are calculated too.
    Friend recalcDeferredSuspended As Boolean = False

    Friend Sub New(ByVal layout As UltraGridLayout)
        MyBase.New(layout, layout)
    End Sub

    Public Overrides ReadOnly Property ElementName() As String
        Get
            Dim grid As UltraGridBase = Me.Grid
            Return If(grid Is Nothing, String.Empty, grid.Name)
        End Get
    End Property

    Public Overrides ReadOnly Property BaseParent() As CalcReference.RefBase
        Get
            Return Nothing
        End Get
    End Property

    Public Overrides ReadOnly Property IsDisposedReference() As Boolean
        Get
            Return Me.Layout Is Nothing OrElse Me.Layout.Disposed
        End Get
    End Property

    ' A root band by name.
    Public Overrides Function FindItem(ByVal name As String) As CalcReference.IUltraCalcReference
        Dim band As UltraGridBand = RefUtils.GetBand(Me.Layout, Nothing, name)
        If band Is Nothing Then
            Return New CalcReference.UltraCalcReferenceError(name, SR.GetString("LER_Calc_ReferenceNotFound", name))
        End If
        Return band.CalcReference
    End Function

End Class
