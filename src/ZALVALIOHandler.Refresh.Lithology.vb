' Re-runs the edp object's AfterCellUpdate on cells that depend on an edited lithology column,
' within the same row.
Imports EarthSoft.EDP

Partial Public Class ZALVALIOHandler
    Inherits EddCustomHandler


#Region "Data Validation Handler Methods"
    Private Sub Lithology_Refresh(ByVal sender As Object, ByVal e As Object, ByVal edp As Object)
        ' Lowercasing makes the match case-insensitive; other columns do nothing.
        Select Case e.Cell.Column.Key.ToLower
            Case "material_type"
                ' Material_type edits refresh these five sibling cells in order.
                edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("HYDROGEOLOGIC_UNIT"))
                edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("MAJOR_DIVISION"))
                edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("REG_SCALE_STRTIGRPHY"))
                edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("USGS_GWSI_CODES"))
                edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("HIGH_LEVEL_STRATUM"))
            Case "percent_recovery"
                ' The edited cell itself is passed back.
                edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("Percent_Recovery"))
        End Select
    End Sub
#End Region
End Class
