' Keeps dependent cells of a basic chemistry grid row in step after an edit.
' BasicChemistry_Refresh reads the edited cell's column key and calls the edp object's
' AfterCellUpdate on each cell in the same row that is linked to that column. The links are a
' fixed table of column names, and a column that is not listed triggers nothing. Because edp is
' untyped, AfterCellUpdate is bound late at run time, and every cell it refreshes is passed along
' with the original sender.
Imports EarthSoft.EDP
Imports Microsoft.VisualBasic
Imports log4net

Partial Public Class ZALVALIOHandler
    Inherits EarthSoft.EDP.EddCustomHandler

#Region "Grid Manipulations"

    ''' <summary>
    ''' e is also typed Object, so e.Cell, Row and Cells are resolved late, and e must expose a Cell
    ''' whose Column has a Key or the call fails at run time.
    ''' </summary>
    Private Sub BasicChemistry_Refresh(ByVal sender As System.Object, ByVal e As System.Object, ByVal edp As Object)
        ' The key is lowercased before matching, so "CAS_RN" and "Cas_Rn" reach the same case as
        ' the lowercase literals below.
        Select Case e.Cell.Column.Key.ToLower
            Case "cas_rn"
                ' Calls run in the order written, so chemical_name is refreshed before
                ' reportable_result.
                edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("chemical_name"))
                edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("reportable_result"))
            Case "detect_flag"
                edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("interpreted_qualifiers"))
                edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("reporting_detection_limit"))
                edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("result_value"))
                edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("validator_qualifiers"))
            Case "fraction"
                edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("reportable_result"))
            Case "interpreted_qualifiers"
                edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("validator_qualifiers"))
                edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("lab_qualifiers"))
            Case "lab_anl_method_name"
                edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("reportable_result"))
            Case "lab_qualifiers"
                edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("interpreted_qualifiers"))
                edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("validator_qualifiers"))
            ' A change to either limit column refreshes the shared detection_limit_unit cell.
            Case "method_detection_limit", "quantitation_limit"
                edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("detection_limit_unit"))
            Case "reporting_detection_limit"
                edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("detection_limit_unit"))
            Case "result_unit"
                edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("result_value"))
            Case "result_value"
                edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("result_unit"))
            Case "result_type_code"
                edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("reporting_detection_limit"))
            Case "sample_date"
                edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("analysis_date"))
            ' The edited cell is itself among those refreshed, so the three depth cells are re-run
            ' as a group whichever of the four columns changed. For example, editing end_depth
            ' refreshes start_depth, end_depth and depth_unit.
            Case "sample_matrix_code", "start_depth", "end_depth", "depth_unit"
                edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("start_depth"))
                edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("end_depth"))
                edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("depth_unit"))
            Case "sys_sample_code"
                edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("reportable_result"))
            Case "sample_type_code"
                edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("sys_loc_code"))
                edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("parent_sample_code"))
                edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("start_depth"))
                edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("end_depth"))
                edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("depth_unit"))
            ' Changing the validated flag refreshes all three qualifier columns plus
            ' validation_level.
            Case "validated_yn"
                edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("interpreted_qualifiers"))
                edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("validation_level"))
                edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("validator_qualifiers"))
                edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("lab_qualifiers"))
            ' The three qualifier columns refresh one another, so an edit to any one of them
            ' re-runs the other two.
            Case "validator_qualifiers"
                edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("interpreted_qualifiers"))
                edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("lab_qualifiers"))
        End Select
    End Sub

#End Region
End Class
