' After a cell edit, these routines pass related cells of the same row back to edp.AfterCellUpdate
' so dependent columns are checked again; sender, event and edp are late-bound Objects, and
' routing depends on the edited column's key.
Imports EarthSoft.EDP
Imports System.Drawing
Imports System.Drawing.Printing

Partial Public Class ZALVALIOHandler
    Inherits EarthSoft.EDP.EddCustomHandler


#Region "Fields Results"

    Private Sub FieldResults_Refresh(sender As Object, e As Object, edp As Object)

        ' The key is lowercased before matching, so case does not matter; keys not listed fall
        ' through and nothing is refreshed.
        Select Case e.Cell.Column.Key.ToLower
            ' Field parameter and chemical name each refresh the other.
            Case "field_parameter"
                edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("chemical_name"))
            Case "chemical_name"
                edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("field_parameter"))
            Case "depth_unit"
                edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("start_depth"))
                edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("end_depth"))
            Case "sample_matrix_code"
                edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("start_depth"))
                edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("end_depth"))
            ' Editing either depth refreshes the unit and both depths, including the edited cell
            ' itself.
            Case "start_depth", "end_depth"
                edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("depth_unit"))
                edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("start_depth"))
                edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("end_depth"))
            ' Only the edited date cell is passed back.
            Case "result_date"
                edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("result_date"))
        End Select

    End Sub

#End Region

#Region "Geology Samples"

    Private Sub GeologySamples_Refresh(sender As Object, e As Object, edp As Object)

        Select Case e.Cell.Column.Key.ToLower
            ' Each measured value refreshes its own unit column.
            Case "k"
                edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("k_unit"))
            Case "organic_carbon"
                edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("organic_carbon_unit"))
            Case "rel_density"
                edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("density_unit"))
        End Select
    End Sub

#End Region
End Class
