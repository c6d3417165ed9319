' When a cell in a test-result QC row changes, this picks the other cells in the same row that
' depend on it and passes each one to edp.AfterCellUpdate with the original sender. The method
' keeps no state of its own. The edited cell's column key selects a fixed list of sibling column
' keys, and all further work is left to edp. Columns not named in the Select make no call. Several
' pairs point at each other, such as result_value and result_unit, so an edit to either side
' brings the other through the same path.
Imports System.Resources
Imports System.Resources.ResourceManager

Imports EarthSoft.EDP

Partial Public Class ZALVALIOHandler
    Inherits EarthSoft.EDP.EddCustomHandler


    ''' <summary>
    ''' The parameters are typed Object, so e.Cell, the Row.Cells lookups and edp.AfterCellUpdate
    ''' are bound late, at run time. A wrong argument shape fails only when a line runs, not at
    ''' compile time.
    ''' </summary>
    Private Sub TestResultQC_Refresh(ByVal sender As Object, ByVal e As Object, ByVal edp As Object)
    ' Lowercasing the key makes the match case-insensitive against the all-lowercase labels below.
    ' For example, a column keyed "Analysis_Date" becomes "analysis_date" and hits the first case.
    Select Case e.Cell.Column.Key.ToLower
    Case "analysis_date"
    edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("prep_date"))
    Case "analysis_location"
    ' A change of analysis location reaches five lab-side fields, which are handed over in the
    ' listed order.
    edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("lab_name_code"))
    edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("qc_level"))
    edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("lab_sample_id"))
    edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("lab_matrix_code"))
    edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("dilution_factor"))
    Case "cas_rn"
    edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("chemical_name"))
    edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("reportable_result"))
    Case "chemical_name"
    edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("cas_rn"))
    ' Counting error, critical value, minimum detectable conc and uncertainty each pass on
    ' interpreted_qualifiers and reporting_detection_limit. Counting error also passes on
    ' uncertainty.
    Case "counting_error"
    edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("interpreted_qualifiers"))
    edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("uncertainty"))
    edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("reporting_detection_limit"))
    Case "critical_value"
    edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("interpreted_qualifiers"))
    edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("reporting_detection_limit"))
    ' detect_flag has the widest reach: the detection limit, the result value and all three
    ' qualifier columns.
    Case "detect_flag"
    edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("reporting_detection_limit"))
    edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("result_value"))
    edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("interpreted_qualifiers"))
    edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("validator_qualifiers"))
    edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("lab_qualifiers"))
    Case "detection_limit_unit"
    edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("method_detection_limit"))
    edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("reporting_detection_limit"))
    edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("quantitation_limit"))
    Case "final_volume"
    edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("final_volume_unit"))
    Case "final_volume_unit"
    edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("final_volume"))
    Case "fraction"
    edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("leachate_date"))
    edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("leachate_method"))
    edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("reportable_result"))
    edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("result_type_code"))
    ' The qualifier columns form a web. Interpreted, lab and validator qualifiers, plus
    ' validated_yn, each name some of the others, so one edit can reach all four.
    Case "interpreted_qualifiers"
    edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("validator_qualifiers"))
    edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("lab_qualifiers"))
    edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("validated_yn"))
    Case "lab_anl_method_name"
    edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("reportable_result"))
    Case "lab_qualifiers"
    edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("interpreted_qualifiers"))
    edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("result_value"))
    edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("validator_qualifiers"))
    Case "leachate_date"
    edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("leachate_method"))
    Case "leachate_method"
    edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("leachate_date"))
    ' Both limit columns share one target, detection_limit_unit, which in turn names all three
    ' limits.
    Case "method_detection_limit", "quantitation_limit"
    edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("detection_limit_unit"))
    Case "minimum_detectable_conc"
    edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("interpreted_qualifiers"))
    edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("reporting_detection_limit"))
    Case "prep_method"
    edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("prep_date"))
    Case "result_type_code"
    edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("tic_retention_time"))
    edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("reporting_detection_limit"))
    edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("detect_flag"))
    edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("reportable_result"))
    Case "result_unit"
    edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("result_value"))
    Case "result_value"
    edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("result_unit"))
    ' An edit to the sample code is treated like an edit to reportable_result. Because
    ' reportable_result is itself in the list, that cell is passed on even when it was the one
    ' edited.
    Case "reportable_result", "sys_sample_code"
    edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("reportable_result"))
    edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("result_type_code"))
    Case "reporting_detection_limit"
    edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("detection_limit_unit"))
    Case "subsample_amount"
    edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("subsample_amount_unit"))
    Case "subsample_amount_unit"
    edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("subsample_amount"))
    Case "tic_retention_time"
    edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("result_type_code"))
    Case "uncertainty"
    edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("interpreted_qualifiers"))
    edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("reporting_detection_limit"))
    ' validated_yn and validation_level point to each other. validated_yn also passes on the three
    ' qualifier columns.
    Case "validated_yn"
    edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("interpreted_qualifiers"))
    edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("validation_level"))
    edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("validator_qualifiers"))
    edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("lab_qualifiers"))
    Case "validation_level"
    edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("validated_yn"))
    Case "validator_qualifiers"
    edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("interpreted_qualifiers"))
    edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("validated_yn"))
    edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("lab_qualifiers"))
    End Select
    End Sub

End Class
