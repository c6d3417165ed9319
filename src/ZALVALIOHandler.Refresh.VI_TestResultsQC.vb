' When a cell in a grid row changes, this handler calls edp.AfterCellUpdate again on other cells
' in the same row. That way their values or checks are worked out afresh against the new value.
' The edited column's key picks one branch of a single If/ElseIf chain, and each branch names the
' sibling cells to refresh. Nothing outside the row is touched, and a column that matches no
' branch causes no calls. Many columns point at each other, for example result_value and
' result_unit, so an edit on either side refreshes its partner.
Imports log4net
Imports EarthSoft.EDP

Partial Public Class ZALVALIOHandler
    Inherits EddCustomHandler
#Region "Vai Forms"
    ''' <summary>
    ''' The parameters are typed as Object and reached by late binding. e must expose
    ''' Cell.Column.Key and Cell.Row.Cells, and edp must expose AfterCellUpdate taking the sender
    ''' and a cell. sender is passed through unchanged on every call.
    ''' </summary>
    Private Sub VI_TestResultsQC_Refresh(sender As Object, e As Object, edp As Object)

        ' Lowercasing the key lets the all-lowercase literals below match whatever case the grid
        ' uses, so "Analysis_Date" also takes the first branch.
        Dim columnName = e.Cell.Column.Key.ToLower
        ' The prep_date cell is refreshed before the edited analysis_date cell, so any check on
        ' the edited cell runs only after its partner has been revisited.
        If columnName = "analysis_date" Then
            edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("prep_date"))
            edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("analysis_date"))
        ElseIf columnName = "analysis_location" Then
            ' A new analysis location is followed by refreshes of five lab-related cells, in the
            ' order listed.
            edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("lab_name_code"))
            edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("qc_level"))
            edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("lab_sample_id"))
            edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("lab_matrix_code"))
            edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("dilution_factor"))
        ElseIf columnName = "cas_rn" Then
            edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("chemical_name"))
            edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("reportable_result"))
        ElseIf columnName = "chemical_name" Then
            edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("cas_rn"))
        ElseIf columnName = "counting_error" Then
            ' Counting_error, critical_value, minimum_detectable_conc and uncertainty all refresh
            ' interpreted_qualifiers and reporting_detection_limit; counting_error also refreshes
            ' the uncertainty cell.
            edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("interpreted_qualifiers"))
            edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("uncertainty"))
            edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("reporting_detection_limit"))
        ElseIf columnName = "critical_value" Then
            edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("interpreted_qualifiers"))
            edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("reporting_detection_limit"))
        ElseIf columnName = "detect_flag" Then
            ' Detect_flag has the widest fan-out after analysis_location and validated_yn,
            ' covering both qualifier columns, the result value and the reporting limit.
            edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("validator_qualifiers"))
            edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("reporting_detection_limit"))
            edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("result_value"))
            edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("interpreted_qualifiers"))
            edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("lab_qualifiers"))
        ElseIf columnName = "detection_limit_unit" Then
            ' The detection limit unit refreshes all three limit cells. In turn, each of those
            ' limits refreshes the unit, through the branches for method_detection_limit,
            ' quantitation_limit and reporting_detection_limit.
            edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("method_detection_limit"))
            edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("reporting_detection_limit"))
            edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("quantitation_limit"))
        ElseIf columnName = "final_volume" Then
            ' Each amount is paired with its unit: final_volume refreshes final_volume_unit and
            ' the reverse, and subsample_amount works the same way.
            edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("final_volume_unit"))
        ElseIf columnName = "final_volume_unit" Then
            edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("final_volume"))
        ElseIf columnName = "interpreted_qualifiers" Then
            edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("validator_qualifiers"))
            edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("lab_qualifiers"))
            edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("validated_yn"))
        ElseIf columnName = "lab_anl_method_name" Then
            edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("reportable_result"))
        ElseIf columnName = "lab_qualifiers" Then
            edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("interpreted_qualifiers"))
            edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("validator_qualifiers"))
        ElseIf columnName = "method_detection_limit" OrElse columnName = "quantitation_limit" Then
            edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("detection_limit_unit"))
        ElseIf columnName = "minimum_detectable_conc" Then
            edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("interpreted_qualifiers"))
            edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("reporting_detection_limit"))
        ElseIf columnName = "prep_method" Then
            edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("prep_date"))
        ElseIf columnName = "result_type_code" Then
            edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("tic_retention_time"))
            edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("reporting_detection_limit"))
            edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("detect_flag"))
            edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("reportable_result"))
        ElseIf columnName = "result_unit" Then
            edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("result_value"))
        ElseIf columnName = "result_value" Then
            edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("result_unit"))
        ElseIf columnName = "reportable_result" OrElse columnName = "sys_sample_code" OrElse columnName = "fraction" Then
            edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("reportable_result"))
        ElseIf columnName = "reporting_detection_limit" Then
            edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("detection_limit_unit"))
        ElseIf columnName = "subsample_amount" Then
            edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("subsample_amount_unit"))
        ElseIf columnName = "subsample_amount_unit" Then
            edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("subsample_amount"))
        ElseIf columnName = "tic_retention_time" Then
            edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("result_type_code"))
        ElseIf columnName = "uncertainty" Then
            edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("interpreted_qualifiers"))
            edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("reporting_detection_limit"))
        ElseIf columnName = "validated_yn" Then
            ' Validated_yn refreshes validation_level and the three qualifier columns.
            ' Validation_level and validator_qualifiers point back at validated_yn.
            edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("interpreted_qualifiers"))
            edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("validation_level"))
            edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("validator_qualifiers"))
            edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("lab_qualifiers"))
        ElseIf columnName = "validation_level" Then
            edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("validated_yn"))
        ElseIf columnName = "validator_qualifiers" Then
            ' Validator_qualifiers refreshes the other two qualifier columns and the validated
            ' flag. Interpreted_qualifiers and lab_qualifiers refresh it in return.
            edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("interpreted_qualifiers"))
            edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("validated_yn"))
            edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("lab_qualifiers"))
        End If
    End Sub
#End Region
End Class
