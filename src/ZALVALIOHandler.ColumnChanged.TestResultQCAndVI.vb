' Sends column-change events from the QC test-result table and the vapor-intrusion tables to
' validation routines, keyed on the lower-cased column name. A change to one column re-runs every
' check that reads that column, so several checks appear under more than one column. A few columns
' also fill in a companion column: cas_rn and chemical_name fill each other, and county fills
' state. The batch row handler checks the whole row against VI_TestResultsQC and sets or clears
' the UnmatchedChildren error. These handlers rely on shared members of the partial class, such as
' Sample_TestResultQC, TEST_CRITERIA and _formatDefinition.
Imports System.Data
Imports System.Data.SqlClient
Imports EarthSoft.EDP

Partial Public Class ZALVALIOHandler
	Inherits EddCustomHandler

#Region "ColumnChanged Event"
	''' <summary>
	''' ToLower makes the match case-insensitive, so every Case label must be lower case. A column
	''' with no Case label runs no check.
	''' </summary>
	Private Sub TestResultQC_ColumnChanged(ByVal sender As Object, ByVal e As DataColumnChangeEventArgs)
		Select Case e.Column.ColumnName.ToLower
			' ERR08_09_10 and ERR41 compare this date against the Sample_TestResultQC table.
			' ERR107 is given TestResultQC instead.
			Case "analysis_date" : Call ERR08_09_10(e, e.Column.ColumnName, Sample_TestResultQC) : Call ERR41(e, Sample_TestResultQC) : Call ERR107(e, TestResultQC)
			Case "analysis_location", "lab_name_code", "qc_level", "lab_sample_id", "dilution_factor" : Call ERR25(e)
			' The chemical name is filled in before ERR14 runs on the changed cas_rn.
			Case "cas_rn" : Call PopulateChemicalName(e) : Call ERR14(e)
			Case "chemical_name" : Call PopulateCasRn(e)
			Case "counting_error" : Call ERR04(e) : Call ERR32(e) : Call ERR52(e)
			Case "critical_value", "minimum_detectable_conc" : Call ERR04(e) : Call ERR52(e)
			Case "detect_flag" : Call ERR26(e) : Call ERR30(e) : Call ERR42(e) : Call ERR51(e) : Call ERR52(e) : Call ERR73(e) : Call ERR74(e) : Call ERR96(e) : Call ERR95(e)
			Case "detection_limit_unit" : Call ERR02(e) : Call ERR44(e) : Call ERR83a(e)
			Case "final_volume", "final_volume_unit" : Call ERR70(e)
			Case "fraction" : Call ERR14(e) : Call ERR68(e)
			Case "interpreted_qualifiers" : Call ERR51(e) : Call ERR52(e) : Call ERR73(e) : Call ERR74(e) : Call ERR86(e) : Call ERR88(e) : Call ERR89(e) : Call ERR90(e) : Call ERR91(e) : Call ERR91A(e) : Call VerifyQualifiers(e)
			Case "lab_anl_method_name" : Call ERR14(e)
			Case "lab_qualifiers" : Call ERR73(e) : Call ERR74(e) : Call ERR86(e) : Call ERR88(e) : Call ERR89(e) : Call ERR90(e) : Call ERR91(e) : Call ERR91A(e) : Call ERR95(e)
			Case "lab_matrix_code" : Call ERR25(e) : Call ERR63(e)
			Case "leachate_date" : Call ERR08_09_10(e, e.Column.ColumnName, Sample_TestResultQC) : Call ERR68(e)
			Case "leachate_method" : Call ERR68(e)
			Case "method_detection_limit", "quantitation_limit" : Call ERR02(e) : Call ERR44(e)
			Case "prep_date" : Call ERR41(e, Sample_TestResultQC) : Call ERR53(e)
			Case "prep_method" : Call ERR53(e)
			Case "result_unit" : Call ERR13(e) : Call ERR83a(e)
			Case "result_value" : Call ERR13(e) : Call ERR26(e) : Call ERR42(e) : Call ERR95(e)
			Case "reportable_result" : Call ERR14(e)
			Case "reporting_detection_limit" : Call ERR02(e) : Call ERR04(e) : Call ERR44(e) : Call ERR96(e)
			Case "result_type_code" : Call ERR18(e) : Call ERR71(e) : Call ERR96(e) : Call ERR23(e) : Call ERR14(e)
			Case "subsample_amount" : Call ERR69(e)
			Case "subsample_amount_unit" : Call ERR69(e)
			Case "sys_sample_code" : Call ERR14(e) : Call ERR55(e)
			Case "tic_retention_time" : Call ERR18(e) : Call ERR71(e)
			Case "uncertainty" : Call ERR04(e) : Call ERR32(e) : Call ERR52(e)
			Case "validated_yn" : Call ERR30(e) : Call ERR12(e) : Call ERR43(e) : Call ERR73(e) : Call ERR74(e) : Call ERR86(e) : Call ERR88(e) : Call ERR90(e) : Call ERR91(e) : Call ERR91A(e)
			Case "validation_level" : Call ERR12(e) : Call ERR43(e)
			Case "validator_qualifiers" : Call ERR30(e) : Call ERR73(e) : Call ERR74(e) : Call ERR86(e) : Call ERR88(e) : Call ERR89(e) : Call ERR90(e) : Call ERR91(e) : Call ERR91A(e) : Call VerifyQualifiers(e)
		End Select
	End Sub
	''' <summary>
	''' Only sys_sample_code is checked per column here. Whether a batch row has a matching test
	''' result is decided once the whole row has changed, in VI_Batch_RowChanged.
	''' </summary>
	Private Sub VI_Batch_ColumnChanged(ByVal sender As Object, ByVal e As DataColumnChangeEventArgs)
		Select Case e.Column.ColumnName.ToLower
			Case "sys_sample_code" : Call ERR55(e)
		End Select
	End Sub

	Private Sub VI_Batch_RowChanged(ByVal sender As Object, ByVal e As DataRowChangeEventArgs)
		Dim row As DataRow = e.Row
		' Detached rows are not in the table, so they get no UnmatchedChildren check.
		If e.Row.RowState <> DataRowState.Detached Then
			' All six key columns must be set before a match is tried. If any is null, the error
			' is cleared instead, so a half-filled row is not reported as unmatched.
			If Not row.IsNull("sys_sample_code") AndAlso Not row.IsNull("lab_anl_method_name") AndAlso Not row.IsNull("analysis_date") AndAlso Not row.IsNull("fraction") AndAlso Not row.IsNull("test_type") AndAlso Not row.IsNull("column_number") Then
				' Single quotes are doubled because DataTable.Select filter literals are quoted
				' with them. For example, O'Neil becomes O''Neil. This keeps the value from ending
				' the literal early.
				Dim criteria As String = String.Format(TEST_CRITERIA, row("sys_sample_code").ToString.Replace("'", "''"), row("lab_anl_method_name").ToString.Replace("'", "''"), row("analysis_date").ToString.Replace("'", "''"), row("fraction").ToString.Replace("'", "''"), row("test_type").ToString.Replace("'", "''"), row("column_number").ToString.Replace("'", "''"))
				' A row whose sys_sample_code starts with any comment indicator is left alone: its
				' existing error state is neither added nor removed.
				For Each s As String In _formatDefinition.CommentIndicator
					If row("sys_sample_code").ToString.StartsWith(s) Then Exit Sub
				Next
				' One matching QC test result is enough to clear the error.
				If VI_TestResultsQC.Select(criteria).Length > 0 Then
					Call Me.RemoveError(e.Row, EarthSoft.EDP.EddErrors.UnmatchedChildren)
				Else
					Call Me.AddError(e.Row, EarthSoft.EDP.EddErrors.UnmatchedChildren)
				End If
			Else
				Call Me.RemoveError(e.Row, EarthSoft.EDP.EddErrors.UnmatchedChildren)
			End If
		End If
	End Sub

	Private Sub VI_Bldg_Address_ColumnChanged(ByVal sender As Object, ByVal e As DataColumnChangeEventArgs)
		Select Case e.Column.ColumnName.ToLower
			Case "building_code" : Call ERR370(e)
			Case "subfacility_code" : Call ERR193(e, Subfacility)
			' ERR03 always gets county first and state second, whether county or state changed.
			' PopulateState runs after both checks.
			Case "county" : Call ERR01(e) : Call ERR03(e, e.Column.ColumnName, "state") : Call PopulateState(e)
			' A change to state checks the same county/state pair as a change to county.
			Case "state" : Call ERR03(e, "county", e.Column.ColumnName)
		End Select
	End Sub

	Private Sub VI_Building_Inspection_ColumnChanged(ByVal sender As Object, ByVal e As DataColumnChangeEventArgs)
		Select Case e.Column.ColumnName.ToLower
			Case "foundation_depth", "foundation_depth_unit" : Call ERR75(e)
			Case "foundation_wall_thickness", "foundation_floor_thickness", "foundation_thickness_unit" : Call ERR76(e)
			Case "building_code" : Call ERR37(e)
		End Select
	End Sub

	Private Sub VI_Locations_ColumnChanged(ByVal sender As Object, ByVal e As DataColumnChangeEventArgs)
		Select Case e.Column.ColumnName.ToLower
			' ERR108 runs for both the latitude/longitude columns and the alternate-coordinate
			' columns, so a change to either set re-runs it.
			Case "latitude", "longitude" : Call ERR39(e) : Call ERR48(e) : Call ERR102(e) : Call ERR108(e)
			Case "coord_sys_desc" : Call ERR39(e)
			Case "alt_x_coord", "alt_y_coord", "alt_coord_type_code", "alt_identifier" : Call ERR77(e) : Call ERR108(e)
			Case "loc_type" : Call ERR78(e)
			' sys_loc_code feeds ERR78 as well as loc_type, so changing either value re-runs that
			' check.
			Case "sys_loc_code" : Call ERR55(e) : Call ERR78(e) : Call ERR152vi(e)
			Case "building_code" : Call ERR37(e)
			Case "county" : Call PopulateState(e)
			Case "subfacility_code" : Call ERR193(e, Subfacility)
		End Select
	End Sub

	Private Sub VI_Outdoor_Locations_ColumnChanged(ByVal sender As Object, ByVal e As DataColumnChangeEventArgs)
		Select Case e.Column.ColumnName.ToLower
			Case "building_code" : Call ERR37(e)
			Case "building_loc_type_code" : Call ERR79(e)
			Case "sys_loc_code" : Call ERR55(e) : Call ERR36(e)
		End Select
	End Sub

	Private Sub VI_Building_Parameters_ColumnChanged(ByVal sender As Object, ByVal e As DataColumnChangeEventArgs)
		Select Case e.Column.ColumnName.ToLower
			Case "building_code" : Call ERR37(e)
		End Select
	End Sub

	Private Sub VI_Sample_ColumnChanged(ByVal sender As Object, ByVal e As DataColumnChangeEventArgs)
		Select Case e.Column.ColumnName.ToLower
			' parent_sample_code and sample_type_code share ERR21 and ERR66, so the check re-runs
			' whichever of the two changes.
			Case "parent_sample_code" : Call ERR21(e) : Call ERR45(e) : Call ERR66(e) : Call ERR244(e)
			Case "purge_pid", "purge_pid_unit" : Call ERR83(e)
			Case "sample_duration" : Call ERR80(e) : Call ERR81(e)
			Case "sample_duration_unit" : Call ERR81(e)
			Case "sample_matrix_code" : Call ERR62(e) : Call ERR80(e)
			Case "sample_source" : Call ERR46(e) : Call ERR64(e) : Call ERR65(e)
			Case "sample_type_code" : Call ERR19(e) : Call ERR21(e) : Call ERR62(e) : Call ERR64(e) : Call ERR65(e) : Call ERR66(e) : Call ERR67(e)
			Case "sample_method" : Call ERR46(e)
			' ERR49 checks the sample's location against the VI_Locations table.
			Case "sys_loc_code" : Call ERR19(e) : Call ERR55(e) : Call ERR38(e) : Call ERR49(e, VI_Locations) : Call ERR67(e)
			Case "seal_adequate_yn" : Call ERR82(e)
			Case "sys_sample_code" : Call ERR38(e) : Call ERR45(e) : Call ERR55(e)
			Case "tracer_test_conducted_yn" : Call ERR82(e)
			Case "vac_gauge_initial", "vac_gauge_final", "vac_gauge_unit" : Call ERR84(e)
			' Unlike in the QC handler, ERR107 is given the VI_Sample table here.
			Case "sample_start_date" : Call ERR107(e, VI_Sample)
		End Select
	End Sub

#End Region

End Class
