' Edits to well construction and equipment grid rows trigger re-validation of related cells in the
' same row. Each handler switches on the edited column's key and passes the dependent cells to
' edp.AfterCellUpdate, so checks on a column are run again when a column they relate to changes.
Imports EarthSoft.EDP

Partial Public Class ZALVALIOHandler
    Inherits EddCustomHandler

#Region " WellConstruction "

#Region " Validate 6 NYCRR Part 360 & CCR Part 257 Well Construction "
    Private Sub WellConstruction_Refresh(sender As Object, e As Object, edp As Object)
        ' Keys are lowered before matching, so every case label must be lower case, while the
        ' names passed to Cells.Item keep their own casing.
        Select Case e.Cell.Column.Key.ToLower
            Case "inner_diameter", "outer_diameter" : edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("diameter_unit"))
            Case "slot_size" : edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("slot_size_unit"))
            Case "thickness" : edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("thickness_unit"))
            ' A change to either depth or to the segment type re-checks end_depth and sys_loc_code
            ' together.
            Case "start_depth", "end_depth", "segment_type"
                edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("end_depth"))
                edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("sys_loc_code"))
            Case "sys_loc_code"
                ' Find matches on the Location table's primary key; an unknown code leaves the
                ' Location grid untouched.
                Dim dr = Location.Rows.Find(e.Cell.Text)
                If dr IsNot Nothing Then edp.RefreshGrid(edp.mgrds_EDD.Item(Location.TableName), False)


        End Select
    End Sub
#End Region


#End Region

#Region " Equipment "
    Private Sub Equipment_Refresh(sender As Object, e As Object, edp As Object)
        Select Case e.Cell.Column.Key.ToLower
            Case "operation_status" : edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("OM_system_removal_date"))
                edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("sys_loc_code"))
            Case "om_system_removal_date" : edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("operation_status"))
            Case "sys_loc_code" : edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("operation_status"))
        End Select
    End Sub
#End Region

#Region " EquipmentParameter "
    Private Sub EquipmentParameter_Refresh(sender As Object, e As Object, edp As Object)
        Select Case e.Cell.Column.Key.ToLower
            ' Each of these two columns re-checks the other, whichever one is edited.
            Case "equipment_code" : edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("sys_loc_code"))
            Case "sys_loc_code" : edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("equipment_code"))
        End Select
    End Sub
#End Region

#Region " EquipmentLocations "
    Private Sub EquipmentLocations_Refresh(sender As Object, e As Object, edp As Object)
        Select Case e.Cell.Column.Key.ToLower
            ' Same two-way pairing as in EquipmentParameter.
            Case "equipment_code" : edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("sys_loc_code"))
            Case "sys_loc_code" : edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("equipment_code"))

        End Select
    End Sub
#End Region

End Class
