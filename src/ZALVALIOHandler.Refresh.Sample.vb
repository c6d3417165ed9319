' Refreshes related cells in the same sample row after one of its cells changes. The changed
' column's key picks which cells to refresh, and each of those cells is passed back through edp's
' AfterCellUpdate with the original sender.
Imports EarthSoft.EDP

Partial Public Class ZALVALIOHandler
    Inherits EddCustomHandler

    ''' <summary>
    ''' All three parameters are typed Object, so the member calls here are late-bound and need
    ''' Option Strict Off.
    ''' </summary>
    Private Sub Sample_Refresh(ByVal sender As Object, ByVal e As Object, ByVal edp As Object)
        ' Lower-casing the key makes the match case-insensitive; columns not listed here do
        ' nothing.
        Select Case e.Cell.Column.Key.ToLower
            Case "sample_matrix_code"
                edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("start_depth"))
                edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("end_depth"))
                edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("depth_unit"))
            Case "sample_source"
                edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("sample_type_code"))
                edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("sample_method"))
            ' A type code change has the widest reach here, refreshing seven cells: location,
            ' parent, both depths, unit, matrix and sample code.
            Case "sample_type_code"
                edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("sys_loc_code"))
                edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("parent_sample_code"))
                edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("start_depth"))
                edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("end_depth"))
                edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("depth_unit"))
                edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("sample_matrix_code"))
                edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("sys_sample_code"))
            ' Either depth refreshes the unit and both depths, including the edited one.
            Case "start_depth", "end_depth"
                edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("depth_unit"))
                edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("start_depth"))
                edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("end_depth"))
            Case "sys_loc_code"
                ' Each of the three code columns refreshes sample_type_code plus one other code
                ' column.
                edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("sys_sample_code"))
                edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("sample_type_code"))
            Case "sys_sample_code"
                edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("parent_sample_code"))
                edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("sample_type_code"))
            Case "parent_sample_code"
                edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("sys_sample_code"))
                edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("sample_type_code"))
            Case "sample_date"
                ' A date change refreshes only the date cell itself.
                edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("sample_date"))
        End Select
    End Sub

End Class
