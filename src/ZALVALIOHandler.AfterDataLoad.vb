' Validation hooks for a custom EDD handler. One routine re-runs row checks across whole tables
' after a table finishes loading. A family of column-change handlers maps each edited column name
' to the error checks that depend on it. The post-load pass builds a DataColumnChangeEventArgs
' from each row's current value, so the same check routines serve both the bulk pass and single
' edits. A batch row-change handler keeps ERR65 in step with matching TestResultQC rows, and a
' lookup helper fills blank lithology codes from the rt_remap_detail table.
Imports EarthSoft.EDP
Imports System.Xml
Imports EarthSoft.Common


Partial Public Class ZALVALIOHandler
    Inherits EddCustomHandler

#Region "Event Handlers"

    ''' <summary>
    ''' Runs once a table has loaded, keyed on that table's name. Several blocks reach into other
    ''' tables: loading Well or WellConstruction re-checks Location rows, and loading
    ''' VI_Bldg_Address re-checks Subfacility rows. Every loop skips comment rows except the
    ''' lithology fill.
    ''' </summary>
    Private Sub AfterDataLoad(ByVal eddTable As EarthSoft.EDP.EddTable)
        If eddTable.TableName = Location.TableName Then
            For Each row As DataRow In Location.Rows
                If (Not IsCommentRow(row)) Then
                    ' The args pass the row's existing loc_type as the proposed value, so each
                    ' check sees the row as if that column had just been set.
                    ERR72(New DataColumnChangeEventArgs(row, row.Table.Columns("loc_type"), row("loc_type")))
                    ERR152(New DataColumnChangeEventArgs(row, row.Table.Columns("loc_type"), row("loc_type")))
                End If
            Next
        End If
        ' Well loads re-run only ERR72, over Location rows rather than over the Well rows just
        ' loaded.
        If eddTable.TableName = Well.TableName Then
            For Each row As DataRow In Location.Rows
                If (Not IsCommentRow(row)) Then
                    ERR72(New DataColumnChangeEventArgs(row, row.Table.Columns("loc_type"), row("loc_type")))
                End If
            Next
        End If
        If eddTable.TableName = WellConstruction.TableName Then
            For Each row As DataRow In Location.Rows
                If (Not IsCommentRow(row)) Then
                    ERR72(New DataColumnChangeEventArgs(row, row.Table.Columns("loc_type"), row("loc_type")))
                End If
            Next
        End If

        ' The loop runs over Subfacility rows, not over the building address rows that triggered
        ' it.
        If eddTable.TableName = VI_Bldg_Address.TableName Then
            For Each row As DataRow In Subfacility.Rows
                If (Not IsCommentRow(row)) Then
                    ERR370(New DataColumnChangeEventArgs(row, row.Table.Columns("subfacility_code"), row("subfacility_code")))
                End If
            Next
        End If

        ' VI_Locations also has a case in the Select Case below, so a VI_Locations load passes
        ' through both places.
        If eddTable.TableName = VI_Locations.TableName Then
            For Each row As DataRow In VI_Locations.Rows
                If (Not IsCommentRow(row)) Then
                    ERR152(New DataColumnChangeEventArgs(row, row.Table.Columns("loc_type"), row("loc_type")))
                    ' ERR78 gets the loc_type column object of VI_Outdoor_Locations, while the row
                    ' and value come from VI_Locations.
                    ERR78(New DataColumnChangeEventArgs(row, VI_Outdoor_Locations.Columns("loc_type"), row("loc_type")))
                    ERR152vi(New DataColumnChangeEventArgs(row, row.Table.Columns("sys_loc_code"), row("sys_loc_code")))
                End If
            Next
        End If
        ' Loading outdoor locations re-checks VI_Locations rows, not the outdoor rows themselves.
        If eddTable.TableName = VI_Outdoor_Locations.TableName Then
            For Each row As DataRow In VI_Locations.Rows
                If (Not IsCommentRow(row)) Then
                    ERR78(New DataColumnChangeEventArgs(row, VI_Outdoor_Locations.Columns("loc_type"), row("loc_type")))
                End If
            Next
        End If

        ' Only one case here can apply, and every matching If block above has already run by the
        ' time this is reached.
        Select Case eddTable.TableName
            Case BasicChemistry.TableName
                For Each row As DataRow In eddTable.Rows
                    If (Not IsCommentRow(row)) Then
                        ERR24(New DataColumnChangeEventArgs(row, eddTable.Columns("parent_sample_code"), row("parent_sample_code")))
                    End If
                Next
            Case Sample.TableName
                'ERR20 now invalidates sys_loc_code and location_type not existing on Location table on Sample estimated depth 
                For Each row As DataRow In Location.Rows
                    If (Not IsCommentRow(row)) Then
                        ' The column passed is eddTable's sys_loc_code, meaning the Sample
                        ' table's, while the row and value come from Location.
                        ERR190(New DataColumnChangeEventArgs(row, eddTable.Columns("sys_loc_code"), row("sys_loc_code")))
                    End If
                Next
            ' Two passes are made: ERR244 on each loaded VI_Sample row, then ERR190 over the
            ' VI_Locations rows.
            Case VI_Sample.TableName
                For Each row As DataRow In eddTable.Rows
                    If (Not IsCommentRow(row)) Then
                        ERR244(New DataColumnChangeEventArgs(row, eddTable.Columns("parent_sample_code"), row("parent_sample_code")))
                    End If
                Next
                For Each row As DataRow In VI_Locations.Rows
                    If (Not IsCommentRow(row)) Then
                        ERR190(New DataColumnChangeEventArgs(row, eddTable.Columns("sys_loc_code"), row("sys_loc_code")))
                    End If
                Next

            ' Each of the three code columns is filled only where it is null, so values supplied
            ' in the file are kept. Every other cell is set to whatever GetUnitCode returns.
            Case Lithology.TableName
                For Each row As DataRow In eddTable.Rows
                    If row.IsNull("MAJOR_DIVISION") Then
                        row("MAJOR_DIVISION") = GetUnitCode("MAJOR_DIVISION", row)
                    End If

                    If row.IsNull("USGS_GWSI_CODES") Then
                        row("USGS_GWSI_CODES") = GetUnitCode("USGS_GWSI_CODES", row)
                    End If

                    If row.IsNull("HIGH_LEVEL_STRATUM") Then
                        row("HIGH_LEVEL_STRATUM") = GetUnitCode("HIGH_LEVEL_STRATUM", row)
                    End If
                Next
            Case VI_Locations.TableName
                For Each row As DataRow In VI_Locations.Rows
                    If IsCommentRow(row) Then Continue For
                Next

        End Select

        ' Cleared after the post-load pass for any table, whichever table it was.
        isLoading = False
    End Sub


    '''<summary>
    '''  Retrieves the specific unit code associated with the text describing the material type on the lithology table.
    '''</summary> 
    Private Function GetUnitCode(ByVal unitCode As String, ByVal eddRow As DataRow) As String
        ' Without the remap table in the package, or without material text on the row, no code can
        ' be found and the caller stores Nothing.
        If Not _formatDefinition.package.Tables.Contains("rt_remap_detail") Then Return Nothing
        If eddRow.IsNull("material_type") Then Return Nothing

        'Grab all possible row matches from rt_remap_detail.
        Dim matches() As DataRow = _formatDefinition.package.Tables("rt_remap_detail").Select(String.Format("remap_code='ZALVALIO_Lithology' and external_field='{0}' and external_value like '%{1}%'", unitCode, System.Text.RegularExpressions.Regex.Replace(eddRow("material_type").ToString.Replace("'", "''"), "[*%\[\]]", "[$0]")))

        'Sort out results - make sure that the external_value(s) being passed are exactly what are matched.
        Dim lineMaterial As String = eddRow("material_type").ToString.ToLowerInvariant
        ' The LIKE query above is only a coarse filter. Quotes in the material are doubled, and
        ' any *, %, [ or ] is wrapped in brackets so that it matches literally. A substring hit
        ' such as 'sand' inside 'sandstone|clay' still gets through, so this loop demands an
        ' exact, case-insensitive item match.
        For Each r As DataRow In matches
            ' external_value may list several materials separated by '|'. For material 'Silty
            ' Sand' and external_value 'Sand|Silty sand', the items are 'sand' and 'silty sand';
            ' the second equals 'silty sand', so that row's internal_value is returned. The first
            ' match, in the order Select returned the rows, wins.
            Dim items() As String = r("external_value").ToString.ToLowerInvariant.Split("|"c)
            For Each item As String In items
                'Explicit match.
                If item = lineMaterial Then Return r("internal_value").ToString
            Next
        Next

        ' No candidate row held an item exactly equal to the material.
        Return Nothing
    End Function

    ''' <summary>
    ''' When all six key fields are filled, ERR65 is added if no TestResultQC row matches the built
    ''' filter and removed if one does. When any key field is null, ERR65 is removed.
    ''' </summary>
    Private Sub Batch_RowChanged(ByVal sender As Object, ByVal e As DataRowChangeEventArgs)
        Dim tr As DataRow = e.Row

        'Record will be deleted - no error.
        If e.Row.RowState = DataRowState.Detached Then Exit Sub

        'Several fields are not filled in and are needed to verify TestResultQC rows.
        If Not tr.IsNull("sys_sample_code") AndAlso _
            Not tr.IsNull("lab_anl_method_name") AndAlso _
            Not tr.IsNull("analysis_date") AndAlso _
            Not tr.IsNull("fraction") AndAlso _
            Not tr.IsNull("test_type") AndAlso _
            Not tr.IsNull("column_number") Then

            ' TEST_CRITERIA is filled in this order: sample code, method, analysis date, fraction,
            ' test type, column number. Each value has its single quotes doubled for the filter
            ' syntax, and the date goes in as its ToString text.
            Dim RowFilter As String = String.Format(TEST_CRITERIA, tr("sys_sample_code").ToString.Replace("'", "''"), tr("lab_anl_method_name").ToString.Replace("'", "''"), tr("analysis_date").ToString.Replace("'", "''"), tr("fraction").ToString.Replace("'", "''"), tr("test_type").ToString.Replace("'", "''"), tr("column_number").ToString.Replace("'", "''"))

            'This error should not be thrown for comment rows.
            For Each key As String In _formatDefinition.CommentIndicator
                ' A comment row leaves the method before ERR65 is touched, so any ERR65 already on
                ' that row stays as it was.
                If tr("sys_sample_code").ToString.StartsWith(key) Then
                    Exit Sub
                End If
            Next

            If TestResultQC.Select(RowFilter).Length > 0 Then
                RemoveError(e.Row, EddErrors.ERR65)
            Else
                AddError(e.Row, EddErrors.ERR65)
            End If


        Else
            ' Key fields that are null cannot be matched, so no ERR65 is kept on the row.
            RemoveError(e.Row, EddErrors.ERR65)
        End If

    End Sub

#Region "BasicChemistry"

    ''' <summary>
    ''' Dispatches on the lower-cased column name, so header case does not matter. One column can
    ''' feed several checks, and one check can be reached from several columns; ERR14, for example,
    ''' runs from cas_rn, lab_anl_method_name, reportable_result and fraction. Columns not listed
    ''' run nothing.
    ''' </summary>
    Private Sub BasicChemistry_ColumnChanged(ByVal sender As Object, ByVal e As System.Data.DataColumnChangeEventArgs)
        Select Case e.Column.ColumnName.ToLower
            Case "analysis_date"
                ERR08ForBasicChem(e)
            Case "cas_rn"
                'ERR16 (does not need to the error triggered, as part of DB logic)
                PopulateChemicalName(e)
                ' Runs after PopulateChemicalName has had the new CAS number.
                ERR14(e)
            Case "chemical_name"
                'ERR15 (does need to be flagged, as part of DB logic, review if necessary)
                PopulateCasRn(e)
            ' A change to any of the three depth fields re-runs ERR11, which sample_matrix_code
            ' and sample_type_code also trigger.
            Case "depth_unit", "start_depth", "end_depth"
                ERR11(e)
            ' detect_flag feeds eight checks, and the qualifier and validation columns below share
            ' much of the same set.
            Case "detect_flag"
                ERR22(e)
                ERR23(e)
                ERR26(e)
                ERR30(e)
                ERR42(e)
                ERR51(e)
                ERR73(e)
                ERR74(e)
            Case "interpreted_qualifiers"
                ERR51(e)
                ERR73(e)
                ERR74(e)
                ERR86(e)
                ERR88(e)
                ERR89(e)
                ERR90(e)
                ERR91(e)
                ERR91A(e)
                ' VerifyQualifiers runs for interpreted and validator qualifiers but not for
                ' lab_qualifiers.
                VerifyQualifiers(e)
            Case "lab_anl_method_name"
                ERR14(e)
            Case "lab_qualifiers"
                ERR73(e)
                ERR74(e)
                ERR86(e)
                ERR88(e)
                ERR89(e)
                ERR90(e)
                ERR91(e)
                ERR91A(e)
            ' Any of the three limit fields re-runs ERR02, which reporting_detection_limit also
            ' runs.
            Case "method_detection_limit", "quantitation_limit", "detection_limit_unit"
                ERR02(e)
            Case "parent_sample_code"
                ERR21(e)
                ERR24(e)
            Case "sample_date"
                ' This is the same check as for analysis_date, so a change to either date re-runs
                ' it.
                ERR08ForBasicChem(e)
            Case "sys_sample_code"
                'ERR18-In the load code XML, it catches the ERR18 and logs it properly...sample_code is not in samples table.
                ERR55(e)
            Case "sys_loc_code"
                'ERR20 now invalidates sys_loc_code and location_type not existing on Location table on Sample estimated depth 
                ERR19(e)
                ERR55(e)
            Case "sample_matrix_code"
                ERR11(e)
            Case "sample_type_code"
                'ERR17 (does not need to the error triggered, as part of DB logic)
                ERR11(e)
                ERR19(e)
                ERR21(e)
            Case "result_unit"
                ERR13(e)
            Case "result_value"
                ERR13(e)
                ERR22(e)
                ERR26(e)
            Case "result_type_code"
                ERR23(e)
            Case "reportable_result", "fraction"
                ERR14(e)
            Case "reporting_detection_limit"
                ERR02(e)
                ERR23(e)
            Case "validated_yn"
                ERR12(e)
                ERR30(e)
                ERR43(e)
                ERR73(e)
                ERR74(e)
                ERR86(e)
                ERR88(e)
                ERR90(e)
                ERR91(e)
                ERR91A(e)
            Case "validation_level"
                ERR12(e)
            Case "validator_qualifiers"
                ERR30(e)
                ERR73(e)
                ERR74(e)
                ERR86(e)
                ERR88(e)
                ERR89(e)
                ERR90(e)
                ERR91(e)
                ERR91A(e)
                VerifyQualifiers(e)
        End Select

    End Sub

#End Region

#Region "BasicGeology"

    ''' <summary>
    ''' Only sys_loc_code is checked on this table.
    ''' </summary>
    Private Sub BasicGeology_ColumnChanged(ByVal sender As Object, ByVal e As System.Data.DataColumnChangeEventArgs)
        Select Case e.Column.ColumnName.ToLower
            Case "sys_loc_code"
                ERR55(e)
        End Select
    End Sub

#End Region

#Region "BasicLoc"

    Private Sub BasicLoc_ColumnChanged(ByVal sender As Object, ByVal e As System.Data.DataColumnChangeEventArgs)
        Select Case e.Column.ColumnName.ToLower
            ' The coordinate system and both coordinates share ERR39; only latitude and longitude
            ' also run ERR48.
            Case "coord_sys_desc"
                ERR39(e)
            Case "surf_elev"
                ERR06A(e)
            Case "depth_to_bottom_of_screen", "depth_to_top_of_screen"
                ERR28(e)
            Case "horz_datum_code"
                ERR01(e)
            ' Listed so that remark edits run no check.
            Case "remark"
                'no error
            Case "longitude", "latitude"
                ERR39(e)
                ERR48(e)
        End Select
    End Sub

#End Region

#Region "BasicWaterLevel"

    ''' <summary>
    ''' Only sys_loc_code is checked, through ERR55.
    ''' </summary>
    Private Sub BasicWaterLevel_ColumnChanged(ByVal sender As Object, ByVal e As System.Data.DataColumnChangeEventArgs)
        Select Case e.Column.ColumnName.ToLower
            Case "sys_loc_code"
                ERR55(e)
        End Select
    End Sub

#End Region

#Region "Batch"

    ''' <summary>
    ''' Only sys_sample_code is checked, through ERR55.
    ''' </summary>
    Private Sub Batch_ColumnChanged(ByVal sender As Object, ByVal e As System.Data.DataColumnChangeEventArgs)
        Select Case e.Column.ColumnName.ToLower
            Case "sys_sample_code"
                ERR55(e)
        End Select
    End Sub

#End Region

#Region "Equipment"

    Private Sub Equipment_ColumnChanged(ByVal sender As Object, ByVal e As System.Data.DataColumnChangeEventArgs)
        Select Case e.Column.ColumnName.ToLower
            ' ERR103 and ERR104 depend on status and removal date, and ERR105 and ERR106 on status
            ' and location, so a change to either field of a pair re-runs both checks.
            Case "operation_status"
                ERR103(e)
                ERR104(e)
                ERR105(e)
                ERR106(e)
            Case "om_system_removal_date"
                ERR103(e)
                ERR104(e)
            Case "sys_loc_code"
                ERR105(e)
                ERR106(e)
                ' ERR49 is handed the Location table along with the change args.
                ERR49(e, Location)
        End Select
    End Sub

#End Region

#Region "EquipmentParameter"

    Private Sub EquipmentParameter_ColumnChanged(ByVal sender As Object, ByVal e As System.Data.DataColumnChangeEventArgs)
        Select Case e.Column.ColumnName.ToLower
            Case "equipment_code"
                ' ERR192 is handed the Equipment table along with the change args.
                ERR192(e, Equipment)
            Case "sys_loc_code"
                ERR49(e, Location)
        End Select
    End Sub

#End Region
    ''' <summary>
    ''' Uses the same dispatch as EquipmentParameter.
    ''' </summary>
    Private Sub EquipmentLocations_ColumnChanged(ByVal sender As Object, ByVal e As System.Data.DataColumnChangeEventArgs)
        Select Case e.Column.ColumnName.ToLower
            Case "equipment_code"
                ERR192(e, Equipment)
            Case "sys_loc_code"
                ERR49(e, Location)
        End Select
    End Sub


#Region "TreatmentFlowVolume"

    ''' <summary>
    ''' Adds ERR170 on treatment_code to the equipment and location checks used by
    ''' EquipmentParameter.
    ''' </summary>
    Private Sub TreatmentFlowVolume_ColumnChanged(ByVal sender As Object, ByVal e As System.Data.DataColumnChangeEventArgs)
        Select Case e.Column.ColumnName.ToLower
            Case "equipment_code"
                ERR192(e, Equipment)
            Case "sys_loc_code"
                ERR49(e, Location)
            Case "treatment_code"
                ERR170(e)
        End Select
    End Sub

#End Region

#Region "TreatmentCost"

    ''' <summary>
    ''' Only treatment_code is checked, through ERR170, as in the other treatment tables.
    ''' </summary>
    Private Sub TreatmentCost_ColumnChanged(ByVal sender As Object, ByVal e As System.Data.DataColumnChangeEventArgs)
        Select Case e.Column.ColumnName.ToLower
            Case "treatment_code"
                ERR170(e)
        End Select
    End Sub

#End Region

#Region "CostUnitBreakdown"

    ''' <summary>
    ''' Only treatment_code is checked, through ERR170.
    ''' </summary>
    Private Sub CostUnitBreakdown_ColumnChanged(ByVal sender As Object, ByVal e As System.Data.DataColumnChangeEventArgs)
        Select Case e.Column.ColumnName.ToLower
            Case "treatment_code"
                ERR170(e)
        End Select
    End Sub

#End Region

#Region "TreatmentSystem"

    Private Sub TreatmentSystem_ColumnChanged(ByVal sender As Object, ByVal e As System.Data.DataColumnChangeEventArgs)
        Select Case e.Column.ColumnName.ToLower
            Case "subfacility_code"
                ' ERR193 is handed the Subfacility table along with the change args.
                ERR193(e, Subfacility)
        End Select
    End Sub

#End Region

#Region "TreatmentSysComponents"

    ''' <summary>
    ''' Only treatment_code is checked, through ERR170.
    ''' </summary>
    Private Sub TreatmentSysComponents_ColumnChanged(ByVal sender As Object, ByVal e As System.Data.DataColumnChangeEventArgs)
        Select Case e.Column.ColumnName.ToLower
            Case "treatment_code"
                ERR170(e)
        End Select
    End Sub

#End Region

#Region "TreatmentSysLocations"

    ''' <summary>
    ''' Runs the treatment code and location checks of TreatmentFlowVolume, without its equipment
    ''' check.
    ''' </summary>
    Private Sub TreatmentSysLocations_ColumnChanged(ByVal sender As Object, ByVal e As System.Data.DataColumnChangeEventArgs)
        Select Case e.Column.ColumnName.ToLower
            Case "treatment_code"
                ERR170(e)
            Case "sys_loc_code"
                ERR49(e, Location)
        End Select
    End Sub

#End Region

#Region "DownholePoint"

    ''' <summary>
    ''' Only sys_loc_code is checked, through ERR55, as on BasicGeology and BasicWaterLevel.
    ''' </summary>
    Private Sub DownholePoint_ColumnChanged(ByVal sender As Object, ByVal e As System.Data.DataColumnChangeEventArgs)
        Select Case e.Column.ColumnName.ToLower
            Case "sys_loc_code"
                ERR55(e)
        End Select
    End Sub

#End Region

#End Region


End Class
