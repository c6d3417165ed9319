' Row-level validation checks for a data-import handler: each method reads fields of a changed row
' and, for every column it checks, calls AddError or RemoveError with one fixed error code, so
' running a check again after an edit can clear an old error as well as raise a new one. Most
' checks look only at the changed row. Some query other tables through the private fields at the
' end: the parent relation, VI_Building_Inspection, dt_building, rt_sample_type, BasicChemistry,
' VI_Sample and Location. Their results therefore depend on what those tables hold when the check
' runs. Those fields, the sampleRow cache and the DbBuildingCodes set are shared by every call.
' Those fields must be assigned before any check that reads them. A few paths return without
' calling either method, and the row then keeps its earlier state.
Imports EarthSoft.EDP
Imports EarthSoft.Common.Data
Imports EarthSoft.Common

Partial Public Class ZALVALIOHandler
    Inherits EddCustomHandler
    ''' <summary>
    ''' Checks to see if surface elevation falls outside all of the surface elevation bounds.
    ''' </summary>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Friend Sub ERR06A(e As System.Data.DataColumnChangeEventArgs)
        With e.Row
            'only do the check if it is a number.
            Dim surfElev As Double
            ' surf_elev must be non-null, must parse as a Double and must not be on a comment row;
            ' otherwise Err176 is cleared, so a value such as "abc" never raises it.
            If Not .IsNull("surf_elev") AndAlso Double.TryParse(.Item("surf_elev").ToString, surfElev) AndAlso Not IsCommentRow(e.Row) Then
                Dim shouldBeError As Boolean = False
                ' A zero elevation skips the bounds loop, so shouldBeError stays False and Err176
                ' is cleared.
                If surfElev <> 0 Then
                    ' Each bound outside the value sets True, and the first bound containing it
                    ' sets False and stops the loop, so only a value outside every bound is
                    ' flagged. With bounds 0–100 and 200–300, 150 ends True and 250 ends False. An
                    ' empty SurfElevBounds leaves False.
                    For Each bound_obj As surfElevLimits In SurfElevBounds
                        If surfElev < bound_obj.surf_Elev_min OrElse surfElev > bound_obj.surf_Elev_max Then
                            shouldBeError = True
                        Else
                            shouldBeError = False
                            Exit For
                        End If
                    Next
                End If
                If shouldBeError Then
                    AddError(e.Row, e.Row.Table.Columns("surf_elev"), EddErrors.Err176)
                Else
                    RemoveError(e.Row, e.Row.Table.Columns("surf_elev"), EddErrors.Err176)
                End If
            Else
                RemoveError(e.Row, e.Row.Table.Columns("surf_elev"), EddErrors.Err176)
            End If
        End With
    End Sub

    ''' <summary>
    ''' Checks the sample type and sample matrix to see if the combination is not allowed (error 32).
    ''' </summary>
    ''' <param name="e">row being checked</param>
    ''' <remarks></remarks>
    Friend Sub ERR07(e As System.Data.DataColumnChangeEventArgs)
        ' Codes are compared in upper case.
        Static blankSampleTypes As List(Of String) = New List(Of String)(New String() {"TB", "EB", "FB"})
        Static matrixCodes As List(Of String) = New List(Of String)(New String() {"WG", "WP", "WS", "SE", "SO"})
        With e.Row
            ' Both codes are upper-cased before the lookups, so "tb" with "wg" raises Err32 on
            ' sample_matrix_code. A blank type with a matrix not in the list, such as "TB" with
            ' "SW", clears it. Static keeps both lists between calls, so each handler instance
            ' builds them once.
            If blankSampleTypes.Contains(.Item("sample_type_code").ToString.ToUpper) AndAlso matrixCodes.Contains(.Item("sample_matrix_code").ToString.ToUpper) Then
                AddError(e.Row, e.Row.Table.Columns("sample_matrix_code"), EddErrors.Err32)
            Else
                RemoveError(e.Row, e.Row.Table.Columns("sample_matrix_code"), EddErrors.Err32)
            End If
        End With
    End Sub

    ''' <summary>
    ''' Checks to see if certain date fields are less than the samples start date.
    ''' </summary>
    ''' <param name="e">row being checked.</param>
    ''' <param name="date_field">field name in the remote table to check the start date against.</param>
    ''' <param name="relation">the relation being checked.</param>
    ''' <remarks></remarks>
    Private Sub ERR08_09_10(e As System.Data.DataColumnChangeEventArgs, _
                                    date_field As String, _
                                    relation As EarthSoft.EDP.EddRelation)
        'get the parent table start date
        If relation.ParentTable.Rows.Count > 0 Then
            ' With an empty parent table nothing is called, and any Err09 already on date_field
            ' stays.
            With e.Row
                ' Any exception, such as CDate failing on a non-date value, is swallowed and
                ' clears Err09, as a date that is not there.
                Try
                    ' The parent row is cached in sampleRow and looked up again when the relation's
                    ' parent table or sys_sample_code changes, or when the cached row was deleted.
                    If sampleRow Is Nothing OrElse sampleRow.Table IsNot relation.ParentTable OrElse sampleRow.RowState = DataRowState.Deleted OrElse sampleRow.RowState = DataRowState.Detached OrElse Not sampleRow.Item("sys_sample_code").ToString.Equals(.Item("sys_sample_code")) Then
                        ' The relation's parent row is fetched only on a cache miss. If the row
                        ' has no parent, the method returns without touching Err09.
                        sampleRow = relation.GetParentRow(e.Row)
                        If sampleRow Is Nothing Then Return
                    End If
                    Dim start_date_col_name As String
                    ' The parent table decides which start column is used: VI_Sample rows carry
                    ' sample_start_date, and any other parent is read from sample_date.
                    Select Case relation.ParentTable.TableName
                        Case VI_Sample.TableName
                            start_date_col_name = "sample_start_date"
                        Case Else
                            start_date_col_name = "sample_date"
                    End Select
                    ' The comparison is strict, so a date equal to the start date passes. A null
                    ' on either side also clears Err09.
                    If Not .IsNull(date_field) AndAlso Not sampleRow.IsNull(start_date_col_name) AndAlso CDate(.Item(date_field)) < CDate(sampleRow.Item(start_date_col_name)) Then
                        'date is in error
                        AddError(e.Row, .Table.Columns(date_field), EddErrors.Err09)
                    Else
                        RemoveError(e.Row, .Table.Columns(date_field), EddErrors.Err09)
                    End If
                Catch ex As Exception
                    RemoveError(e.Row, .Table.Columns(date_field), EddErrors.Err09)
                End Try

            End With
        End If
    End Sub
    ''' <summary>
    ''' analysis_date gets Err34 when both dates are present, both parse, and analysis_date is
    ''' earlier than sample_date. An analysis one day before the sample is flagged; a missing or
    ''' unparseable date clears it.
    ''' </summary>
    Friend Sub ERR08ForBasicChem(e As System.Data.DataColumnChangeEventArgs)
        With e.Row
            ' Any exception, for example from a missing column name, is swallowed without calling
            ' either method, so the row keeps its previous Err34 state.
            Try
                Dim analysisDateChkDt As DateTime
                Dim sampleDate As DateTime
                If Not .IsNull("sample_date") AndAlso Not .IsNull("analysis_date") AndAlso _
                    DateTime.TryParse(.Item("analysis_date").ToString, analysisDateChkDt) AndAlso _
                    DateTime.TryParse(.Item("sample_date").ToString, sampleDate) AndAlso
                    analysisDateChkDt < sampleDate Then
                    'analysis date is in error
                    AddError(e.Row, .Table.Columns("analysis_date"), EddErrors.Err34)
                Else
                    RemoveError(e.Row, .Table.Columns("analysis_date"), EddErrors.Err34)
                End If
            Catch ex As Exception

            End Try
        End With
    End Sub
    ''' <summary>
    ''' When surf_elev has a value on a non-comment row, each of the four elevation metadata columns
    ''' that is null gets its own Err17. Otherwise all four are cleared together.
    ''' </summary>
    Private Sub ERR10(e As System.Data.DataColumnChangeEventArgs)
        With e.Row
            If Not .IsNull("surf_elev") AndAlso Not IsCommentRow(e.Row) Then
                If .IsNull("elev_collect_method_code") Then
                    AddError(e.Row, e.Row.Table.Columns("elev_collect_method_code"), EddErrors.Err17)
                Else
                    RemoveError(e.Row, e.Row.Table.Columns("elev_collect_method_code"), EddErrors.Err17)
                End If
                If .IsNull("elev_accuracy_value") Then
                    AddError(e.Row, e.Row.Table.Columns("elev_accuracy_value"), EddErrors.Err17)
                Else
                    RemoveError(e.Row, e.Row.Table.Columns("elev_accuracy_value"), EddErrors.Err17)
                End If
                If .IsNull("elev_accuracy_unit") Then
                    AddError(e.Row, e.Row.Table.Columns("elev_accuracy_unit"), EddErrors.Err17)
                Else
                    RemoveError(e.Row, e.Row.Table.Columns("elev_accuracy_unit"), EddErrors.Err17)
                End If
                If .IsNull("elev_datum_code") Then
                    AddError(e.Row, e.Row.Table.Columns("elev_datum_code"), EddErrors.Err17)
                Else
                    RemoveError(e.Row, e.Row.Table.Columns("elev_datum_code"), EddErrors.Err17)
                End If
            Else
                RemoveError(e.Row, e.Row.Table.Columns("elev_collect_method_code"), EddErrors.Err17)
                RemoveError(e.Row, e.Row.Table.Columns("elev_accuracy_value"), EddErrors.Err17)
                RemoveError(e.Row, e.Row.Table.Columns("elev_accuracy_unit"), EddErrors.Err17)
                RemoveError(e.Row, e.Row.Table.Columns("elev_datum_code"), EddErrors.Err17)
            End If
        End With
    End Sub
    ''' <summary>
    ''' Both codes are upper-cased, so "so" with "fd" requires the three depth columns. Any other
    ''' matrix or type clears Err18 on all three.
    ''' </summary>
    Private Sub ERR11(e As System.Data.DataColumnChangeEventArgs)
        With e.Row
            Dim matrix_code As String = .Item("sample_matrix_code").ToString.ToUpper
            Dim type_code As String = .Item("sample_type_code").ToString.ToUpper
            If (matrix_code = "SO" OrElse matrix_code = "WG" OrElse matrix_code = "SE") AndAlso (type_code = "N" OrElse type_code = "FD") Then
                If .IsNull("start_depth") Then
                    AddError(e.Row, e.Row.Table.Columns("start_depth"), EddErrors.Err18)
                Else
                    RemoveError(e.Row, e.Row.Table.Columns("start_depth"), EddErrors.Err18)
                End If
                If .IsNull("end_depth") Then
                    AddError(e.Row, e.Row.Table.Columns("end_depth"), EddErrors.Err18)
                Else
                    RemoveError(e.Row, e.Row.Table.Columns("end_depth"), EddErrors.Err18)
                End If
                If .IsNull("depth_unit") Then
                    AddError(e.Row, e.Row.Table.Columns("depth_unit"), EddErrors.Err18)
                Else
                    RemoveError(e.Row, e.Row.Table.Columns("depth_unit"), EddErrors.Err18)
                End If
            Else
                RemoveError(e.Row, e.Row.Table.Columns("start_depth"), EddErrors.Err18)
                RemoveError(e.Row, e.Row.Table.Columns("end_depth"), EddErrors.Err18)
                RemoveError(e.Row, e.Row.Table.Columns("depth_unit"), EddErrors.Err18)
            End If
        End With
    End Sub
    Private Sub ERR12(e As System.Data.DataColumnChangeEventArgs)
        With e.Row
            ' validated_yn is compared case-insensitively, so "y" with no validation_level raises
            ' Err66.
            If .IsNull("validation_level") AndAlso .Item("validated_yn").ToString.ToUpper = "Y" Then
                AddError(e.Row, e.Row.Table.Columns("validation_level"), EddErrors.Err66)
            Else
                RemoveError(e.Row, e.Row.Table.Columns("validation_level"), EddErrors.Err66)
            End If
        End With
    End Sub
    Private Sub ERR13(e As System.Data.DataColumnChangeEventArgs)
        With e.Row
            ' Err01 is put on whichever of the value/unit pair is empty and cleared on the other.
            ' DBNull.ToString gives an empty string, so null and empty are treated alike here. A
            ' result_value of 5 with no unit flags result_unit only.
            If .Item("result_unit").ToString.Length = 0 AndAlso Not .IsNull("result_value") Then
                AddError(e.Row, e.Row.Table.Columns("result_unit"), EddErrors.Err01)
                RemoveError(e.Row, e.Row.Table.Columns("result_value"), EddErrors.Err01)
            ElseIf .Item("result_value").ToString.Length = 0 AndAlso Not .IsNull("result_unit") Then
                AddError(e.Row, e.Row.Table.Columns("result_value"), EddErrors.Err01)
                RemoveError(e.Row, e.Row.Table.Columns("result_unit"), EddErrors.Err01)
            Else
                RemoveError(e.Row, e.Row.Table.Columns("result_unit"), EddErrors.Err01)
                RemoveError(e.Row, e.Row.Table.Columns("result_value"), EddErrors.Err01)
            End If
        End With
    End Sub
    Private Sub ERR14(e As System.Data.DataColumnChangeEventArgs)
        With e.Row
            ' Only TRG results marked reportable "yes" (any case) with sys_sample_code, fraction
            ' and cas_rn present are searched. Every other row clears Err20.
            If Not .IsNull("sys_sample_code") AndAlso _
                Not .IsNull("fraction") AndAlso Not .IsNull("cas_rn") AndAlso _
                .Item("result_type_code").ToString.ToLower = "trg" AndAlso _
                .Item("reportable_result").ToString.ToLower = "yes" Then

                ' Comment rows clear Err20 and return before the search.
                If IsCommentRow(e.Row) Then RemoveError(e.Row, e.Row.Table.Columns("reportable_result"), EddErrors.Err20) : Return

                Dim dt As DataTable = .Table
                ' The filter looks in the same table for another line with the same sample,
                ' fraction, method and CAS number that is also reportable. Single quotes in the
                ' values are doubled so they stay inside the filter's string literals.
                Dim dr() As DataRow = dt.Select(String.Format("sys_sample_code='{0}' and fraction='{1}' and lab_anl_method_name='{2}' and cas_rn='{3}' and line<>'{4}' and reportable_result='Yes'", _
                                                              .Item("sys_sample_code").ToString.Replace("'", "''"), _
                                                              .Item("fraction").ToString.Replace("'", "''"), _
                                                              .Item("lab_anl_method_name").ToString.Replace("'", "''"), _
                                                              .Item("cas_rn").ToString.Replace("'", "''"), _
                                                              .Item("line").ToString))
                ' Only the changed row is updated. A duplicate row that was already there keeps
                ' its own Err20 state until its own check runs.
                If dr.Length > 0 Then
                    AddError(e.Row, e.Row.Table.Columns("reportable_result"), EddErrors.Err20)
                Else
                    RemoveError(e.Row, e.Row.Table.Columns("reportable_result"), EddErrors.Err20)
                End If
            Else
                RemoveError(e.Row, e.Row.Table.Columns("reportable_result"), EddErrors.Err20)
            End If
        End With
    End Sub
    Private Sub ERR15(e As System.Data.DataColumnChangeEventArgs)
        With e.Row
            ' Either diameter being filled in requires diameter_unit.
            If .IsNull("diameter_unit") AndAlso (Not .IsNull("inner_diameter") OrElse _
               Not .IsNull("outer_diameter")) Then
                AddError(e.Row, e.Row.Table.Columns("diameter_unit"), EddErrors.Err21)
            Else
                RemoveError(e.Row, e.Row.Table.Columns("diameter_unit"), EddErrors.Err21)
            End If
        End With
    End Sub
    ''' <summary>
    ''' The caller names the value and unit columns. Err66 always lands on the unit column, so the
    ''' same check serves any value/unit pair.
    ''' </summary>
    Private Sub ERR16(e As System.Data.DataColumnChangeEventArgs, valColumn As String, unitCol As String)
        With e.Row
            If .IsNull(unitCol) AndAlso Not .IsNull(valColumn) Then
                AddError(e.Row, e.Row.Table.Columns(unitCol), EddErrors.Err66)
            Else
                RemoveError(e.Row, e.Row.Table.Columns(unitCol), EddErrors.Err66)
            End If
        End With
    End Sub
    Friend Sub ERR17(e As System.Data.DataColumnChangeEventArgs)
        With e.Row
            ' building_code is resolved in order: non-comment rows of VI_Building_Inspection,
            ' then, when a connection exists, the package's dt_building table, then the
            ' DbBuildingCodes cache, then a database query. The first match clears Err26.
            If Not .IsNull("building_code") Then
                Dim found As Boolean = False
                Dim buildCode As String = .Item("building_code").ToString
                Dim dr() As DataRow = VI_Building_Inspection.Select(String.Format("building_code='{0}'", buildCode.Replace("'", "''")))
                If dr.Length > 0 Then
                    For Each row As DataRow In dr
                        ' Comment rows in VI_Building_Inspection do not count as a definition of
                        ' the building.
                        If Not IsCommentRow(row) Then
                            found = True
                            Exit For
                        End If
                    Next
                End If
                If Not found Then
                    ' Without a connection, a code not found in the file is flagged at once, with
                    ' no further lookups.
                    If _formatDefinition.package.Connection Is Nothing Then
                        AddError(e.Row, e.Row.Table.Columns("building_code"), EddErrors.Err26)
                    Else
                        ' facility_id is inserted without quotes, as a number, while the building
                        ' code is quoted with its quotes doubled.
                        If _formatDefinition.package.Tables("dt_building").Select(String.Format("facility_id={0} and subfacility_code='{1}'", _
                                                                                                   _formatDefinition.package.Connection.FacilityId, _
                                                                                                   buildCode.Replace("'", "''"))).Length = 0 Then
                            ' Codes the database confirmed are added to DbBuildingCodes, so each
                            ' found code is queried at most once. Codes that are not found are not
                            ' cached and are queried again on every check.
                            If Not DbBuildingCodes.Contains(buildCode) Then
                                Dim buildingCodeInDb = _formatDefinition.package.Connection.ExecuteScalar(String.Format("select subfacility_code from dt_building where facility_id={0} and subfacility_code='{1}'", _
                                                                                                            _formatDefinition.package.Connection.FacilityId, _
                                                                                                            buildCode.Replace("'", "''")))
                                ' A Nothing result from ExecuteScalar raises Err26. Any other
                                ' result counts as found and is cached.
                                If buildingCodeInDb Is Nothing Then
                                    AddError(e.Row, e.Row.Table.Columns("building_code"), EddErrors.Err26)
                                Else
                                    DbBuildingCodes.Add(buildCode)
                                    RemoveError(e.Row, e.Row.Table.Columns("building_code"), EddErrors.Err26)
                                End If
                            Else
                                RemoveError(e.Row, e.Row.Table.Columns("building_code"), EddErrors.Err26)
                            End If
                        Else
                            RemoveError(e.Row, e.Row.Table.Columns("building_code"), EddErrors.Err26)
                        End If
                    End If
                Else
                    RemoveError(e.Row, e.Row.Table.Columns("building_code"), EddErrors.Err26)
                End If
            Else
                RemoveError(e.Row, e.Row.Table.Columns("building_code"), EddErrors.Err26)
            End If
        End With
    End Sub

    Friend Sub ERR18(e As System.Data.DataColumnChangeEventArgs)
        With e.Row
            ' result_type_code is upper-cased, so a "tic" result with no tic_retention_time raises
            ' Err15.
            If .IsNull("tic_retention_time") AndAlso .Item("result_type_code").ToString.ToUpper = "TIC" Then
                AddError(e.Row, e.Row.Table.Columns("tic_retention_time"), EddErrors.Err15)
            Else
                RemoveError(e.Row, e.Row.Table.Columns("tic_retention_time"), EddErrors.Err15)
            End If
        End With
    End Sub
    Friend Sub ERR19(e As System.Data.DataColumnChangeEventArgs)
        With e.Row
            Dim sampType As String = .Item("sample_type_code").ToString.ToUpperInvariant
            ' Only the FD and N sample types, after upper-casing, require sys_loc_code for Err08.
            If .IsNull("sys_loc_code") AndAlso Not .IsNull("sample_type_code") AndAlso sampType.Length > 0 AndAlso _
                (sampType = "FD" Or sampType = "N") Then
                AddError(e.Row, e.Row.Table.Columns("sys_loc_code"), EddErrors.Err08)
            Else
                RemoveError(e.Row, e.Row.Table.Columns("sys_loc_code"), EddErrors.Err08)
            End If
        End With
    End Sub
    ''' <summary>
    ''' Row-change handler rather than column-change. Err04 is recorded against the whole row, with
    ''' no column passed.
    ''' </summary>
    Public Sub ERR20(sender As Object, e As System.Data.DataRowChangeEventArgs)
        ' A detached row is no longer in its table, so it is skipped without touching Err04.
        If e.Row.RowState = DataRowState.Detached Then
            Exit Sub
        End If
        ' When TestResultQC has no rows at all, no sample is required to have QC children, and
        ' Err04 is cleared for every row checked.
        If TestResultQC.Rows.Count = 0 Then
            RemoveError(e.Row, EddErrors.Err04)
        Else
            ' A null first column or a comment row is exempt. Otherwise at least one child row
            ' through Sample_TestResultQC is required.
            If e.Row.IsNull(0) OrElse IsCommentRow(e.Row) Then
                RemoveError(e.Row, EddErrors.Err04)
            Else
                ' The children are found through the Sample_TestResultQC relation. One child is
                ' enough to clear Err04.
                Dim QCRows() As DataRow = Sample_TestResultQC.GetChildRows(e.Row)
                If QCRows.Length > 0 Then
                    RemoveError(e.Row, EddErrors.Err04)
                Else
                    AddError(e.Row, EddErrors.Err04)
                End If
            End If
        End If
    End Sub
    Friend Sub ERR21(e As System.Data.DataColumnChangeEventArgs)
        With e.Row
            If Not .IsNull("sample_type_code") Then
                ' Rows.Find searches rt_sample_type by its primary key using the sample type code.
                ' A code not found in it returns Nothing, and that path ends in RemoveError.
                Dim row As DataRow = _formatDefinition.package.Tables("rt_sample_type").Rows.Find(.Item("sample_type_code").ToString)
                ' needs_parent_sample "Y" requires parent_sample_code and "N" forbids it. Both
                ' raise Err10, and any other flag value clears it.
                If row IsNot Nothing AndAlso .IsNull("parent_sample_code") AndAlso _
                (row.Item("needs_parent_sample").ToString.ToUpperInvariant = "Y") Then
                    AddError(e.Row, e.Row.Table.Columns("parent_sample_code"), EddErrors.Err10)
                ElseIf row IsNot Nothing AndAlso Not .IsNull("parent_sample_code") AndAlso _
                (row.Item("needs_parent_sample").ToString.ToUpperInvariant = "N") Then
                    AddError(e.Row, e.Row.Table.Columns("parent_sample_code"), EddErrors.Err10)
                Else
                    RemoveError(e.Row, e.Row.Table.Columns("parent_sample_code"), EddErrors.Err10)
                End If
            Else
                RemoveError(e.Row, e.Row.Table.Columns("parent_sample_code"), EddErrors.Err10)
            End If
        End With
    End Sub
    Friend Sub ERR22(e As System.Data.DataColumnChangeEventArgs)
        With e.Row
            ' A detected ("Y") TRG or TIC result needs result_value. Other result types, or a null
            ' detect_flag, clear Err06.
            If Not .IsNull("detect_flag") AndAlso Utilities.String.ToUpper(.Item("detect_flag")) = "Y" AndAlso .IsNull("result_value") AndAlso _
                Not .IsNull("result_type_code") AndAlso (Utilities.String.ToUpper(.Item("result_type_code")) = "TRG" Or Utilities.String.ToUpper(.Item("result_type_code")) = "TIC") Then
                AddError(e.Row, e.Row.Table.Columns("result_value"), EddErrors.Err06)
            Else
                RemoveError(e.Row, e.Row.Table.Columns("result_value"), EddErrors.Err06)
            End If
        End With
    End Sub
    Friend Sub ERR23(e As System.Data.DataColumnChangeEventArgs)
        Dim resultType As String = String.Empty
        With e.Row
            ' resultType stays empty when the column is null, so a null type never matches TRG,
            ' TIC or SC and Err05 is cleared.
            If Not .IsNull("result_type_code") Then
                resultType = Utilities.String.ToUpper(.Item("result_type_code").ToString)
            End If
            ' A non-detect ("N") needs reporting_detection_limit for TRG, TIC and SC results.
            If Not .IsNull("detect_flag") AndAlso Utilities.String.ToUpper(.Item("detect_flag")) = "N" AndAlso (resultType = "TRG" OrElse resultType = "TIC" OrElse resultType = "SC") AndAlso .IsNull("reporting_detection_limit") Then
                AddError(e.Row, e.Row.Table.Columns("reporting_detection_limit"), EddErrors.Err05)
            Else
                RemoveError(e.Row, e.Row.Table.Columns("reporting_detection_limit"), EddErrors.Err05)
            End If
        End With
    End Sub
    Friend Sub ERR24(e As System.Data.DataColumnChangeEventArgs)
        ' While isLoading is set, the check returns without touching Err65, so it can run once
        ' loading ends.
        If isLoading Then
            Return
        End If
        If e.Row.Item("parent_sample_code").ToString <> "" Then
            ' parent_sample_code must match an existing sys_sample_code in BasicChemistry. Its
            ' quotes are doubled for the filter.
            If BasicChemistry.Select("sys_sample_code='" & e.Row.Item("parent_sample_code").ToString.Replace("'", "''") & "'").Length = 0 Then
                AddError(e.Row, e.Row.Table.Columns("parent_sample_code"), EddErrors.Err65)
            Else
                RemoveError(e.Row, e.Row.Table.Columns("parent_sample_code"), EddErrors.Err65)
            End If
        Else
            RemoveError(e.Row, e.Row.Table.Columns("parent_sample_code"), EddErrors.Err65)
        End If
    End Sub
    ''' <summary>
    ''' Same rule as ERR24, but the parent sample is looked up in VI_Sample, and it is also
    ''' suspended while isLoading.
    ''' </summary>
    Friend Sub ERR244(e As System.Data.DataColumnChangeEventArgs)
        If isLoading Then
            Return
        End If
        If e.Row.Item("parent_sample_code").ToString <> "" Then
            If VI_Sample.Select("sys_sample_code='" & e.Row.Item("parent_sample_code").ToString.Replace("'", "''") & "'").Length = 0 Then
                AddError(e.Row, e.Row.Table.Columns("parent_sample_code"), EddErrors.Err65)
            Else
                RemoveError(e.Row, e.Row.Table.Columns("parent_sample_code"), EddErrors.Err65)
            End If
        Else
            RemoveError(e.Row, e.Row.Table.Columns("parent_sample_code"), EddErrors.Err65)
        End If
    End Sub
    Friend Sub ERR240(e As System.Data.DataColumnChangeEventArgs)
        ' An empty parent_loc_code or a comment row clears Err65. Otherwise the code must exist as
        ' a sys_loc_code in Location.
        If e.Row.Item("parent_loc_code").ToString <> "" AndAlso Not IsCommentRow(e.Row) Then
            If Location.Select("sys_loc_code='" & e.Row.Item("parent_loc_code").ToString.Replace("'", "''") & "'").Length = 0 Then
                AddError(e.Row, e.Row.Table.Columns("parent_loc_code"), EddErrors.Err65)
            Else
                RemoveError(e.Row, e.Row.Table.Columns("parent_loc_code"), EddErrors.Err65)
            End If
        Else
            RemoveError(e.Row, e.Row.Table.Columns("parent_loc_code"), EddErrors.Err65)
        End If
    End Sub
    Friend Sub ERR25(e As System.Data.DataColumnChangeEventArgs)
        ' A null analysis_location, or any value other than "FI" (any case), makes all five lab
        ' columns required, each flagged separately with Err11. "FI" clears all five.
        If e.Row.Item("analysis_location") Is DBNull.Value OrElse _
           Not e.Row.Item("analysis_location").ToString.ToUpper.Equals("FI") Then
            If e.Row.IsNull("lab_name_code") Then
                AddError(e.Row, e.Row.Table.Columns("lab_name_code"), EddErrors.Err11)
            Else
                RemoveError(e.Row, e.Row.Table.Columns("lab_name_code"), EddErrors.Err11)
            End If
            If e.Row.IsNull("qc_level") Then
                AddError(e.Row, e.Row.Table.Columns("qc_level"), EddErrors.Err11)
            Else
                RemoveError(e.Row, e.Row.Table.Columns("qc_level"), EddErrors.Err11)
            End If
            If e.Row.IsNull("lab_sample_id") Then
                AddError(e.Row, e.Row.Table.Columns("lab_sample_id"), EddErrors.Err11)
            Else
                RemoveError(e.Row, e.Row.Table.Columns("lab_sample_id"), EddErrors.Err11)
            End If
            If e.Row.IsNull("lab_matrix_code") Then
                AddError(e.Row, e.Row.Table.Columns("lab_matrix_code"), EddErrors.Err11)
            Else
                RemoveError(e.Row, e.Row.Table.Columns("lab_matrix_code"), EddErrors.Err11)
            End If
            If e.Row.IsNull("dilution_factor") Then
                AddError(e.Row, e.Row.Table.Columns("dilution_factor"), EddErrors.Err11)
            Else
                RemoveError(e.Row, e.Row.Table.Columns("dilution_factor"), EddErrors.Err11)
            End If
        Else
            RemoveError(e.Row, e.Row.Table.Columns("lab_name_code"), EddErrors.Err11)
            RemoveError(e.Row, e.Row.Table.Columns("qc_level"), EddErrors.Err11)
            RemoveError(e.Row, e.Row.Table.Columns("lab_sample_id"), EddErrors.Err11)
            RemoveError(e.Row, e.Row.Table.Columns("lab_matrix_code"), EddErrors.Err11)
            RemoveError(e.Row, e.Row.Table.Columns("dilution_factor"), EddErrors.Err11)
        End If
    End Sub
    Friend Sub ERR26(e As System.Data.DataColumnChangeEventArgs)
        With e.Row
            ' A detect_flag of "N" (any case) together with a result_value raises Err19 on
            ' result_value.
            If Not .IsNull("result_value") AndAlso .Item("detect_flag").ToString.ToUpper = "N" Then
                AddError(e.Row, .Table.Columns("result_value"), EddErrors.Err19)
            Else
                RemoveError(e.Row, .Table.Columns("result_value"), EddErrors.Err19)
            End If
        End With
    End Sub
    Friend Sub ERR27(e As System.Data.DataColumnChangeEventArgs)
        With e.Row
            ' Any one of the five datum detail columns being filled makes datum_start_date
            ' required (Err66).
            If (.Item("datum_value") IsNot DBNull.Value OrElse .Item("datum_unit") IsNot DBNull.Value OrElse _
                .Item("step_or_linear") IsNot DBNull.Value OrElse .Item("datum_collection_method_code") IsNot DBNull.Value OrElse _
                .Item("datum_desc") IsNot DBNull.Value) AndAlso .Item("datum_start_date") Is DBNull.Value Then
                AddError(e.Row, .Table.Columns("datum_start_date"), EddErrors.Err66)
            Else
                RemoveError(e.Row, .Table.Columns("datum_start_date"), EddErrors.Err66)
            End If
        End With
    End Sub
    Friend Sub ERR28(e As System.Data.DataColumnChangeEventArgs)
        With e.Row
            ' A bottom-of-screen depth without a top-of-screen depth flags the top column. A top
            ' depth given alone passes.
            If .Item("depth_to_bottom_of_screen") IsNot DBNull.Value AndAlso .Item("depth_to_top_of_screen") Is DBNull.Value Then
                AddError(e.Row, .Table.Columns("depth_to_top_of_screen"), EddErrors.Err66)
            Else
                RemoveError(e.Row, .Table.Columns("depth_to_top_of_screen"), EddErrors.Err66)
            End If
        End With
    End Sub
    Friend Sub ERR29(e As System.Data.DataColumnChangeEventArgs)
        With e.Row
            ' Any of the fifteen location-detail columns being filled requires coord_sys_desc on a
            ' non-comment row. For example, a latitude alone is enough to raise Err66.
            If (.Item("observation_date") IsNot DBNull.Value OrElse .Item("longitude") IsNot DBNull.Value OrElse _
            .Item("latitude") IsNot DBNull.Value OrElse .Item("source_scale") IsNot DBNull.Value OrElse _
            .Item("subcontractor_name_code") IsNot DBNull.Value OrElse .Item("horz_accuracy_value") IsNot DBNull.Value OrElse _
            .Item("horz_accuracy_unit") IsNot DBNull.Value OrElse .Item("horz_datum_code") IsNot DBNull.Value OrElse _
            .Item("horz_collect_method_code") IsNot DBNull.Value OrElse .Item("elev_accuracy_value") IsNot DBNull.Value OrElse _
            .Item("elev_accuracy_unit") IsNot DBNull.Value OrElse .Item("elev_datum_code") IsNot DBNull.Value OrElse _
            .Item("elev_collect_method_code") IsNot DBNull.Value OrElse .Item("verification_code") IsNot DBNull.Value OrElse _
            .Item("reference_point") IsNot DBNull.Value) AndAlso _
            .Item("coord_sys_desc") Is DBNull.Value AndAlso Not IsCommentRow(e.Row) Then
                AddError(e.Row, .Table.Columns("coord_sys_desc"), EddErrors.Err66)
            Else
                RemoveError(e.Row, .Table.Columns("coord_sys_desc"), EddErrors.Err66)
            End If
        End With
    End Sub
    Friend Sub ERR30(e As System.Data.DataColumnChangeEventArgs)
        With e.Row
            Dim detectFlag As String = (.Item("detect_flag").ToString.ToUpperInvariant)
            ' validator_qualifiers is flagged with Err44 when validated_yn is "N" and the detect
            ' flag is "Y" or "N". Any other detect value, including empty, clears it.
            If Not .IsNull("validator_qualifiers") AndAlso (.Item("validated_yn").ToString.ToUpperInvariant = "N") AndAlso (detectFlag = "Y" OrElse detectFlag = "N") Then
                AddError(e.Row, .Table.Columns("validator_qualifiers"), EddErrors.Err44)
            Else
                RemoveError(e.Row, .Table.Columns("validator_qualifiers"), EddErrors.Err44)
            End If
        End With
    End Sub
    Private Connection As EarthSoft.Common.Data.Connection
    ''' <summary>
    ''' Supplies the package tables (dt_building, rt_sample_type) and the connection used by ERR17
    ''' and ERR21.
    ''' </summary>
    Private _formatDefinition As EddFormatDefinition
    ''' <summary>
    ''' Searched by ERR240 for parent location codes.
    ''' </summary>
    Private Location As EddTable
    ''' <summary>
    ''' ERR20 waives the QC-child rule for every sample when this table has no rows.
    ''' </summary>
    Private TestResultQC As DataTable
    ''' <summary>
    ''' Searched by ERR17 for building codes defined in the file.
    ''' </summary>
    Private VI_Building_Inspection As DataTable
    ''' <summary>
    ''' Searched by ERR244, and compared by reference with the relation's parent table in
    ''' ERR08_09_10 to pick the start-date column.
    ''' </summary>
    Private VI_Sample As DataTable
    ''' <summary>
    ''' Searched by ERR24 for parent sample codes.
    ''' </summary>
    Private BasicChemistry As EarthSoft.EDP.EddTable
    ''' <summary>
    ''' Gives ERR20 the QC child rows of a sample row.
    ''' </summary>
    Private Sample_TestResultQC As EddRelation
    ''' <summary>
    ''' The last parent row found by ERR08_09_10, reused across rows while its table and
    ''' sys_sample_code still match, so consecutive rows of one sample skip the relation lookup.
    ''' </summary>
    Private sampleRow As DataRow

End Class
