' When one cell of a location row changes, re-fires the edp object's AfterCellUpdate for the other
' cells in the same row whose values go together with it. This way grouped fields are re-evaluated
' as a set, such as the alternate coordinates, the elevation details and latitude/longitude.
' Option Strict Off is required because the sender, event and edp arguments are typed Object and
' every member access on them is late-bound.
Option Strict Off

Partial Public Class ZALVALIOHandler
  Inherits EarthSoft.EDP.EddCustomHandler

#Region "Form Events"

  Private Sub Location_Refresh(ByVal sender As Object, ByVal e As Object, ByVal edp As Object)
    ' Column keys are compared in lower case, so a key such as "Latitude" matches the "latitude"
    ' case; any column not listed falls through the Select and nothing is re-fired.
    Select Case e.Cell.Column.Key.ToLower
      Case "alt_x_coord", "alt_y_coord", "alt_identifier", "alt_coord_type_code"
        ' Each member of the alternate-coordinate group re-fires all four cells, including the one
        ' just edited, so the whole group is re-checked whichever one changed.
        edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("alt_x_coord"))
        edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("alt_y_coord"))
        edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("alt_identifier"))
        edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("alt_coord_type_code"))
      Case "coord_sys_desc"
        edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("coord_sys_desc"))
        edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("latitude"))
        edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("longitude"))
      Case "elev_accuracy_value", "elev_accuracy_unit", "elev_datum_code", "elev_collect_method_code"
        edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("elev_accuracy_value"))
        edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("elev_accuracy_unit"))
        edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("elev_datum_code"))
        edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("elev_collect_method_code"))
        edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("coord_sys_desc"))
      ' Edits to these datum fields only re-fire datum_start_date, not the edited cell itself.
      Case "datum_unit", "step_or_linear", "datum_collection_method_code", "datum_desc"
        edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("datum_start_date"))
      Case "datum_value"
        edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("datum_start_date"))
        edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("datum_unit"))
      Case "depth_to_bottom_of_screen"
        edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("depth_to_top_of_screen"))
      ' Latitude and longitude each re-fire the other plus coord_sys_desc, so the pair is
      ' re-checked together.
      Case "longitude"
        edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("coord_sys_desc"))
        edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("latitude"))
      Case "latitude"
        edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("coord_sys_desc"))
        edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("longitude"))
      Case "state"
        edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("county"))
      Case "county"
        edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("state"))
      ' loc_type re-fires three dependent cells first and then itself last.
      Case "loc_type"
        edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("total_depth"))
        edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("sys_loc_code"))
        edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("reference_point"))
        edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("loc_type"))
      Case "observation_date", "source_scale", "subcontractor_name_code", "horz_accuracy_value", "horz_accuracy_unit", "horz_datum_code", "horz_collect_method_code", "verification_code", "reference_point"
        edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("coord_sys_desc"))
      Case "surf_elev"
        edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("elev_accuracy_value"))
        edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("elev_accuracy_unit"))
        edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("elev_datum_code"))
        edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("elev_collect_method_code"))
      ' Either location code re-fires loc_type and parent_loc_code, so editing parent_loc_code
      ' also re-fires its own cell.
      Case "parent_loc_code", "sys_loc_code"
        edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("loc_type"))
        edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("parent_loc_code"))
    End Select
  End Sub

#End Region

End Class
