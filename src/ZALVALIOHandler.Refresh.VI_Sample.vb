' Re-runs edp's after-update handling on related cells of a sample row whenever one of its columns
' is edited, so that columns tied to the edited one are processed again.
Imports EarthSoft.EDP
Imports EarthSoft.Common

Partial Public Class ZALVALIOHandler
    Inherits EddCustomHandler

    ''' <summary>
    ''' Both e and edp arrive late-bound as Object, so e must expose Cell.Column.Key and
    ''' Cell.Row.Cells, or the member lookup fails at run time.
    ''' </summary>
    Private Sub VI_Sample_Refresh(ByVal sender As Object, ByVal e As Object, ByVal edp As Object)
        ' Keys are lowercased before matching, so Sample_Source still reaches the sample_source
        ' case, and columns without a case trigger nothing.
        Select Case e.Cell.Column.Key.ToLower()
            Case "purge_pid"
                edp.AfterCellUpdate(sender, e.Cell.Row.Cells("purge_pid_unit"))
            Case "sample_duration"
                edp.AfterCellUpdate(sender, e.Cell.Row.Cells("sample_duration_unit"))
            Case "sample_matrix_code"
                edp.AfterCellUpdate(sender, e.Cell.Row.Cells("sample_duration"))
            Case "sample_source"
                ' Cells are updated in listed order, so sample_method is refreshed before
                ' sample_type_code.
                edp.AfterCellUpdate(sender, e.Cell.Row.Cells("sample_method"))
                edp.AfterCellUpdate(sender, e.Cell.Row.Cells("sample_type_code"))
            Case "sample_type_code"
                edp.AfterCellUpdate(sender, e.Cell.Row.Cells("sys_loc_code"))
                edp.AfterCellUpdate(sender, e.Cell.Row.Cells("sample_matrix_code"))
                edp.AfterCellUpdate(sender, e.Cell.Row.Cells("parent_sample_code"))
            Case "sys_loc_code"
                edp.AfterCellUpdate(sender, e.Cell.Row.Cells("sys_sample_code"))
                ' The edited column's own cell is passed again, after sys_sample_code has been
                ' processed.
                edp.AfterCellUpdate(sender, e.Cell.Row.Cells("sys_loc_code"))
            Case "sys_sample_code"
                edp.AfterCellUpdate(sender, e.Cell.Row.Cells("parent_sample_code"))
            Case "tracer_test_conducted_yn"
                edp.AfterCellUpdate(sender, e.Cell.Row.Cells("seal_adequate_yn"))
            ' Either gauge reading refreshes the one shared unit cell.
            Case "vac_gauge_final", "vac_gauge_initial"
                edp.AfterCellUpdate(sender, e.Cell.Row.Cells("vac_gauge_unit"))
            Case "sample_start_date"
                edp.AfterCellUpdate(sender, e.Cell.Row.Cells("sample_start_date"))
        End Select
    End Sub

End Class
