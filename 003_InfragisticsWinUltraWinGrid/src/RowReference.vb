' The calc reference of a row (data row or group-by row).
'
Friend Class RowReference
    Inherits RowReferenceBase

    Friend Sub New(ByVal row As UltraGridRow)
        MyBase.New(row)
    End Sub

End Class
