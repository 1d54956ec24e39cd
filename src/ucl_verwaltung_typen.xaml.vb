''' <summary>
''' Attaches a CellEditEnding handler to dg_typen; the edit proceeds unchanged.
''' </summary>
Public Class ucl_verwaltung_typen

    Private Sub dg_typen_CellEditEnding(sender As Object, e As DataGridCellEditEndingEventArgs) Handles dg_typen.CellEditEnding

    End Sub
End Class
