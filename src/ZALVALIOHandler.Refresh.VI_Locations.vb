' Re-runs the EDP's after-update processing on related cells in the same location row when one
' cell changes, so that dependent columns are rechecked together. The changed column's key, in
' lower case, chooses which cells are re-run. A changed location code that matches an
' outdoor-locations row also refreshes the whole locations grid.
Imports EarthSoft.Common
Imports EarthSoft.EDP

Partial Public Class ZALVALIOHandler
    Inherits EddCustomHandler


    ''' <summary>
    ''' Parameters are late-bound: e must expose Cell with Column.Key and Row.Cells, and edp must
    ''' provide AfterCellUpdate, RefreshGrid and mgrds_EDD.
    ''' </summary>
    Private Sub VI_Locations_Refresh(ByVal sender As Object, ByVal e As Object, ByVal edp As Object)

        ' Columns not listed here cause no action.
        Select Case e.Cell.Column.Key.ToLower
            Case "coord_sys_desc"
                edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("latitude"))
                edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("longitude"))

            Case "building_code"
                edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("building_code"))

            ' A change to any of the four alternate-coordinate columns re-runs all four.
            Case "alt_x_coord", "alt_y_coord", "alt_identifier", "alt_coord_type_code"
                edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("alt_x_coord"))
                edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("alt_y_coord"))
                edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("alt_identifier"))
                edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("alt_coord_type_code"))

            Case "latitude"
                edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("coord_sys_desc"))
                edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("longitude"))

            Case "longitude"
                edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("coord_sys_desc"))
                edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("latitude"))

            Case "loc_type"
                edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("sys_loc_code"))
                edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("loc_type"))

            Case "sys_loc_code"
                edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("building_code"))
                edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("loc_type"))
                edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("sys_loc_code"))

                ' Find searches the outdoor table's primary key for the changed cell's text, and
                ' only a match refreshes the grid.
                Dim row As DataRow = VI_Outdoor_Locations.Rows.Find(e.Cell.Text)
                If row IsNot Nothing Then
                    edp.RefreshGrid(edp.mgrds_EDD.Item(VI_Locations.TableName), False)
                End If
            ' Only state is re-run here, not county itself.
            Case "county"
                edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("state"))
        End Select
    End Sub

End Class
