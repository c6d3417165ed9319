' Re-runs edp.AfterCellUpdate on cells that depend on the cell just edited, so value and unit
' columns and status-dependent columns are rechecked together. Each handler lowercases the edited
' column key before matching. Columns not listed cause no refresh.
Imports EarthSoft.Common
Imports EarthSoft.EDP
Imports log4net

Partial Public Class ZALVALIOHandler
    Inherits EddCustomHandler

    Private Sub WaterTable_Refresh(sender As Object, e As Object, edp As Object)
        'Refresh unit columns.

        Dim colID As Object = e.Cell.Column.Key.ToLower

        If colID = "capped_pressure" Then
            edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("capped_pressure_unit"))
        ElseIf colID = "temperature" Then
            edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("temperature_unit"))
        End If
    End Sub

    Private Sub Well_Refresh(sender As Object, e As Object, edp As Object)
        'Refresh dependent columns.

        Dim colID As Object = e.Cell.Column.Key.ToLower

        ' Depth value triggers its unit and measure method, but no branch refreshes depth from
        ' those columns.
        If colID = "depth_of_well" Then
            edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("depth_unit"))
            edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("depth_measure_method"))
        ElseIf colID = "stickup_height" Then
            edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("stickup_unit"))
        ElseIf colID = "stickup_unit" Then
            edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("stickup_height"))
        ElseIf colID = "sump_length" Then
            edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("sump_unit"))
        ElseIf colID = "sump_unit" Then
            edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("sump_length"))
        ElseIf colID = "well_status" Then
            edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("top_casing_elev"))
            edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("abandonment_date"))
            edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("datum_collection_method_code"))
        ElseIf colID = "sys_loc_code" Then
            ' Find searches Location by primary key, so the grid refreshes only when the typed
            ' code matches an existing location row.
            Dim loc As DataRow = Location.Rows.Find(e.Cell.Text)
            If Not loc Is Nothing Then
                edp.RefreshGrid(edp.mgrds_EDD.Item(Location.TableName), False)
            End If
        End If
    End Sub
End Class
