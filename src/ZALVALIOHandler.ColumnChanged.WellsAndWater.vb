Imports EarthSoft.EDP
Imports EarthSoft.Common
Imports EarthSoft.EDP.Checks

Partial Public Class ZALVALIOHandler
    Inherits EddCustomHandler

#Region "ColumnChanged Event"

#Region "VI_Test Table"
    ''' <summary>
    ''' VI_TestResults changed event.  Checks for:
    '''           ERR02(e)
    '''           ERR04(e)
    '''           ERR08_09_10(e)
    '''           ERR12(e)
    '''           ERR13(e)
    '''           ERR14(e)
    '''           ERR18(e)
    '''           ERR22(e)
    '''           ERR23(e)
    '''           ERR25(e)
    '''           ERR26(e)
    '''           ERR30(e)
    '''           ERR32(e)
    '''           ERR41(e)
    '''           ERR42(e)
    '''           ERR43(e)
    '''           ERR44(e)
    '''           ERR51(e)
    '''           ERR52(e)
    '''           ERR53(e)
    '''           ERR55(e)
    '''           ERR69(e)
    '''           ERR70(e)
    '''           ERR71(e)
    '''           ERR73(e)
    '''           ERR74(e)
    '''           ERR83a(e)
    '''           ERR86(e)
    '''           ERR88(e)
    '''           ERR89(e)
    '''           ERR90(e)
    '''           ERR91(e)
    '''           ERR91A(e)
    '''           ERR107(e)
    '''           VerifyQualifiers(e)
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub VI_TestResultsQC_ColumnChanged(ByVal sender As Object, ByVal e As System.Data.DataColumnChangeEventArgs)

        ' Column names are lowercased before matching, so every Case label must be lowercase. Only
        ' the first matching Case runs, so listing a column under a second Case would have no
        ' effect.
        Select Case e.Column.ColumnName.ToLower()
            Case "analysis_date"
                ' The column name and the sample relation are passed in so the date checks can
                ' compare this row with its related sample.
                ERR08_09_10(e, e.Column.ColumnName, VISample_VITestResultsQC)
                ERR41(e, VISample_VITestResultsQC)
                ERR107(e, VI_TestResultsQC)
            Case "analysis_location", "lab_name_code", "qc_level", "lab_sample_id", "lab_matrix_code", "dilution_factor"
                'Check lookups.
                ERR25(e)
            Case "cas_rn"
                'Required.
                ERR14(e)

                'Populate chemical names.
                PopulateChemicalName(e)

            Case "chemical_name"
                'Populate cas number.
                PopulateCasRn(e)
            Case "counting_error", "uncertainty"
                'Requires Minimum_Detectable_Conc, Critical_Value
                ERR04(e)
                'Fields required.
                ERR32(e)
                'Numeric check
                ERR52(e)
            Case "critical_value", "minimum_detectable_conc"
                'Requires Minimum_Detectable_Conc
                ERR04(e)

                'Fields must be numeric.
                ERR52(e)

            Case "detect_flag"
                'Cannot be V.
                ERR22(e)
                'Requires a unit.
                ERR23(e)
                'Reportable and MDL if detect flag = R
                ERR26(e)

                ERR30(e)
                ERR42(e)
                ERR51(e)
                ERR52(e)
                ERR73(e)
                ERR74(e)
                ERR14(e)
            Case "detection_limit_unit"
                'Requires detection_limit_unit when a detection limit is filled.
                ERR02(e)

                'Requires detection_limit.
                ERR44(e)

                'If detection_limit_unit = PCI/M3 then MDL and RDL should = 99999999
                ERR83a(e)
            Case "final_volume", "final_volume_unit"
                ERR70(e)
            Case "interpreted_qualifiers"
                'Check for Reportable/Non-reportable.
                ERR51(e)
                ERR52(e)

                'Must be Reportable.
                ERR73(e)
                'Cannot have both A and B qualifiers.
                ERR74(e)
                'Only TR qualifier.
                ERR86(e)

                'Cannot have a B flag* with a CCC qualifier
                ERR88(e)

                'Cannot have a B flag* with a SSC qualifier
                ERR89(e)

                'Cannot have a B flag* with a IC qualifier
                ERR90(e)

                ERR91(e)

                'Cannot have a I flag* with a B flag and must have at least 1 hold time qualifier with a I flag.
                ERR91A(e)

                'Populates the R/N in qualifiers if needed.
                VerifyQualifiers(e)
            Case "lab_anl_method_name"
                'Required
                ERR14(e)

            Case "lab_qualifiers"
                'I Flag
                ERR73(e)
                'B Flag
                ERR74(e)

                'Only TR qualifier.
                ERR86(e)

                'Cannot have a B flag* with a CCC qualifier
                ERR88(e)
                'Cannot have a B flag* with a SSC qualifier
                ERR89(e)
                'Cannot have a B flag* with a IC qualifier
                ERR90(e)
                'Cannot have a I flag* with a B flag and must have at least 1 hold time qualifier with a I flag.
                ERR91(e)

                'Cannot have a I flag* with a B flag and must have at least 1 hold time qualifier with a I flag.
                ERR91A(e)
            Case "method_detection_limit", "quantitation_limit"
                'Requires detection_limit_unit when a detection limit is filled.
                ERR02(e)

                'Requires detect_flag.
                ERR44(e)
            Case "prep_date"
                ERR41(e, VISample_VITestResultsQC)
                'Required when detect flag = R
                ERR53(e)
            Case "prep_method"
                'Required when detect flag = R
                ERR53(e)
            Case "result_unit"
                ERR13(e)
                'If detection_limit_unit = PCI/M3 then MDL and RDL should = 99999999
                ERR83a(e)
            Case "result_value"
                ERR13(e)
                'Cannot be V.
                ERR22(e)

                'Reportable and MDL if detect flag = R
                ERR26(e)

                'Must be numeric when no detect qualifier.
                ERR42(e)

            Case "result_type_code"
                'Cannot be blank.
                ERR18(e)
                ERR23(e)
                ERR71(e)
                ERR14(e)
            Case "reportable_result", "fraction"
                'Check R/N
                ERR14(e)
            Case "reporting_detection_limit"
                ERR02(e)

                ERR04(e)

                ERR23(e)
                'Reportable and MDL if detect flag = R
                ERR44(e)
            Case "subsample_amount", "subsample_amount_unit"
                ERR69(e)
            Case "sys_sample_code"
                'If pQAPP_yn is filled then dup must = true.
                ERR14(e)
                ERR55(e)
            Case "tic_retention_time"
                'TIC result = NAP
                ERR18(e)
                ERR71(e)
            Case "validation_level"
                ERR12(e)
                ERR43(e)
            Case "validator_qualifiers"
                'Reportable and MDL if detect flag = R
                ERR30(e)
                'I Flag
                ERR73(e)
                'B Flag
                ERR74(e)

                'Only TR qualifier.
                ERR86(e)

                'Cannot have a B flag* with a CCC qualifier
                ERR88(e)
                'Cannot have a B flag* with a SSC qualifier
                ERR89(e)
                'Cannot have a B flag* with a IC qualifier
                ERR90(e)
                'Cannot have a H flag* with a B flag and must have at least 1 hold time qualifier with a H flag.
                ERR91A(e)

                'Populates the R/N in qualifiers if needed.
                VerifyQualifiers(e)
            Case "validated_yn"
                'Validated_yn
                ERR43(e)

                'Reportable and MDL if detect flag = R
                ERR30(e)

                ERR12(e)
                'I Flag
                ERR73(e)
                'B Flag
                ERR74(e)

                'Only TR qualifier.
                ERR86(e)

                'Cannot have a B flag* with a CCC qualifier
                ERR88(e)
                'Cannot have a B flag* with a IC qualifier
                ERR90(e)
                'Cannot have a I flag* with a B flag and must have at least 1 hold time qualifier with a I flag.
                ERR91(e)
                'Cannot have a I flag* with a B flag and must have at least 1 hold time qualifier with a I flag.
                ERR91A(e)
        End Select

    End Sub

#End Region

#Region "Water Level Table"

    ''' <summary>
    ''' WaterLevel Table ColumnChanged event.  Checks:
    '''           ERR33(e)
    '''           ERR93WL(e)
    '''           ERR55(e)
    '''           ERR89WL(e)
    '''           ERR90WL(e)
    '''           ERR91WL(e)
    '''           ERR92WL(e)
    '''           ERR94WL(e)
    '''           ERR192(e)
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks>
    '''         Water Level Table
    '''         ERR33
    '''         ERR55
    '''         ERR89WL 
    '''         ERR90WL 
    '''         ERR91WL 
    '''         ERR92WL 
    '''         ERR93WL 
    '''         ERR94WL 
    ''' </remarks>
    Private Sub WaterLevel_ColumnChanged(ByVal sender As Object, ByVal e As System.Data.DataColumnChangeEventArgs)
        Select Case e.Column.ColumnName.ToLower()
            Case "corrected_depth", "corrected_elev", "measured_depth_of_well", "depth_unit", "lnapl_depth", "dnapl_depth", "historical_reference_elev"
                'Sample Master
                ERR33(e)
                'Water Level
                ERR93WL(e)
            Case "sys_loc_code"
                ERR55(e)
            Case "water_level_depth", "water_level_elev", "dry_indicator_yn"
                'Required fields depending on values.
                ERR33(e)
                'Water Level
                ERR89WL(e)
                ERR90WL(e)
                ERR91WL(e)
                ERR92WL(e)
                ERR93WL(e)
            Case "measurement_method"
                'Required field along with Water_Level_Depth and Dry_Indicator_YN
                ERR89WL(e)
                ERR92WL(e)
                'Required is Non-reportable.
                ERR93WL(e)
                ERR94WL(e)
            Case "remark"
                'Required field with certain measurement methods.
                ERR94WL(e)
            Case "equipment_code"
                ' Equipment is passed in so equipment_code can be checked against that table.
                ERR192(e, Equipment)
        End Select
    End Sub

#End Region

#Region "Water Table"

    ''' <summary>
    ''' Water Table ColumnChanged event.  Checks:
    '''           ERR16
    '''           ERR55
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks>
    '''         WaterTable
    '''         ERR55
    '''         ERR16
    ''' </remarks>
    Private Sub WaterTable_ColumnChanged(ByVal sender As Object, ByVal e As System.Data.DataColumnChangeEventArgs)
        Select Case e.Column.ColumnName.ToLower()
            Case "capped_pressure", "capped_pressure_unit"
                'Value and unit required.
                ERR16(e, "capped_pressure", "capped_pressure_unit")
            Case "sys_loc_code"
                'Lookup.
                ERR55(e)
            Case "temperature", "temperature_unit"
                'Value and unit required.
                ERR16(e, "temperature", "temperature_unit")
        End Select
    End Sub

#End Region

#Region "Well Table"

    ''' <summary>
    ''' Well Table changed event.  Checks:
    '''           ERR42w
    '''           ERR35
    '''           ERR60
    '''           ERR61
    '''           ERR55
    '''           ERR72
    '''           ERR58
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub Well_ColumnChanged(ByVal sender As Object, ByVal e As System.Data.DataColumnChangeEventArgs)
        Select Case e.Column.ColumnName.ToLower
            Case "abandonment_date"
                'Abandonment date cannot be after today's date.
                ERR42w(e)
            Case "depth_of_well", "depth_measure_method", "depth_unit"
                'If one filled then all should be filled.
                ERR35(e)
            Case "stickup_height", "stickup_unit"
                'Both value and unit must be filled.
                ERR60(e)
            Case "sump_length", "sump_unit"
                'Both value and unit must be filled.
                ERR61(e)
            Case "sys_loc_code"
                'Lookup on sys_loc_code.
                ERR55(e)
                'Well tied to Facility Site by SYS_LOC_CODE.
                ERR72(e)
            Case "top_casing_elev", "well_status"
                'If one filled then all should be filled.
                ERR58(e)
                'Abandonment date cannot be after today's date.
                ERR42w(e)
        End Select
    End Sub

#End Region


#Region "Well_Construction table"
    ''' <summary>
    ''' Well_Construction changed event.  Checks:
    '''           ERR15
    '''           ERR16
    '''           ERR55
    '''           ERR72
    '''           ERR100
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks>
    ''' ERR15 (Well_Construction)
    ''' ERR16 (Well_Construction)
    ''' ERR55 (Well_Construction)
    ''' ERR72 (Well_Construction)
    ''' ERR100 (Well_Construction)
    ''' </remarks>
    Private Sub WellConstruction_ColumnChanged(ByVal sender As Object, ByVal e As System.Data.DataColumnChangeEventArgs)
        Select Case e.Column.ColumnName.ToLower()
            Case "diameter_unit", "inner_diameter", "outer_diameter"
                'If the value is filled then a unit must also be filled.
                ERR15(e)
            Case "slot_size", "slot_size_unit"
                'Both value and unit must be filled.
                ERR16(e, "slot_size", "slot_size_unit")
            Case "sys_loc_code"
                'Lookup.
                ERR55(e)

                'Well tied to Facility Site by SYS_LOc_CODE.
                ERR72(e)
            Case "thickness", "thickness_unit"
                'Both value and unit must be filled.
                ERR16(e, "thickness", "thickness_unit")
            Case "end_depth", "start_depth"
                'End Depth (>) Start Depth but not for vaults, insert caps, or control structures.
                ERR100(e)
        End Select
    End Sub

#End Region

#End Region


#Region "Verify Qualifiers"
    ''' <summary>
    ''' Delegates to resultChecker and then removes QualVerltB from the edited cell.
    ''' </summary>
    Private Sub VerifyQualifiers(ByVal e As DataColumnChangeEventArgs)
        'VerifyQualifiers.
        resultChecker.VerifyQualifiers(e)
        'Pass this error to the remove error routine.
        'The error is added in prebuild instead of VerifyQualifiers, so this ensures it is
        'removed.
        RemoveError(e.Row, e.Column, EddErrors.QualVerltB)
    End Sub
#End Region


#Region "Error ERR01 - Zero fill"
    ''' <summary>
    ''' Left-pads values with zeros, and only while isLoading is set. Null values, empty values and
    ''' comment rows are left as they are.
    ''' </summary>
    Private Sub ERR01(ByVal e As DataColumnChangeEventArgs)
        With e.Row
            If isLoading = True AndAlso _skipUpdate = False AndAlso
                    Not .IsNull(e.Column.ColumnName) AndAlso .Item(e.Column.ColumnName).ToString.Length <> 0 AndAlso
                    Not IsCommentRow(e.Row) Then
                Dim d As Double
                Dim strItem As String = .Item(e.Column.ColumnName).ToString
                Select Case e.Column.ColumnName.ToLower
                    ' These two columns are padded to three characters, and only when the text
                    ' parses as a non-negative number. For example, county "7" becomes "007", but
                    ' "-7" and "AB" are left unchanged.
                    Case "horz_datum_code", "county"
                        If strItem.Length < 3 AndAlso Double.TryParse(strItem, d) Then
                            If d >= 0 Then
                                ' The assignment below raises ColumnChanged again. The flag makes
                                ' the nested call fail the guard above, so it does not recurse.
                                _skipUpdate = True
                                .Item(e.Column.ColumnName) = CreateZeros(3 - strItem.Length) & strItem
                                _skipUpdate = False
                            End If
                        End If
                    ' All other columns are padded to the EddColumn's DefinedLength whether or not
                    ' the text is numeric. For example, "42" in a column of length 5 becomes
                    ' "00042". Plain DataColumns are not padded.
                    Case Else
                        If TypeOf e.Column Is EddColumn Then
                            Dim iColLength As Integer = DirectCast(e.Column, EddColumn).DefinedLength
                            If strItem.Length < iColLength Then
                                _skipUpdate = True
                                .Item(e.Column.ColumnName) = CreateZeros(iColLength - strItem.Length) & strItem
                                _skipUpdate = False
                            End If
                        End If
                End Select
            End If
        End With
    End Sub

    ''' <summary>
    ''' Returns a string of length zeros, for example 3 gives "000". Zero or a negative length gives
    ''' an empty string, so callers can pass a target width minus the current length without
    ''' checking it first.
    ''' </summary>
    Private Function CreateZeros(ByVal length As Integer) As String
        If length < 1 Then
            Return String.Empty
        End If

        Dim strZeros As String = "0"

        For i As Integer = 1 To length - 1
            strZeros &= "0"
        Next

        Return strZeros
    End Function


#End Region

#Region "Error ERR02 - Detection Limit Unit Required"
    ''' <summary>
    ''' Validation Error.
    ''' Detection_limit_unit is required when method_detection_limit, reporting_detection_limit or quantitation_limit is filled.
    ''' </summary>
    Private Sub ERR02(ByVal e As DataColumnChangeEventArgs)
        ' Adds the error only when detection_limit_unit is null and at least one of
        ' method_detection_limit, reporting_detection_limit or quantitation_limit is filled. In
        ' every other case the error is removed, so it clears once the unit is entered or all
        ' three limits are emptied.
        With e.Row
            If .IsNull("detection_limit_unit") AndAlso
                    (Not (.IsNull("method_detection_limit") AndAlso .IsNull("reporting_detection_limit")) OrElse
                    Not .IsNull("quantitation_limit")) Then
                ' The error is always attached to detection_limit_unit, whichever limit column was
                ' edited, so add and remove act on the same cell.
                AddError(e.Row, e.Row.Table.Columns("detection_limit_unit"), EddErrors.MissingFieldData)
            Else
                RemoveError(e.Row, e.Row.Table.Columns("detection_limit_unit"), EddErrors.MissingFieldData)
            End If
        End With
    End Sub

#End Region

#Region "ERR03 - County and State Check"
    ''' <summary>
    ''' Validation Error.
    ''' County and state must match.
    ''' </summary>
    Private Sub ERR03(ByVal e As DataColumnChangeEventArgs, ByVal countyName As String, ByVal stateName As String)
        With e.Row
            _Err.Parse(e.Row.GetColumnError(e.Row.Table.Columns(countyName)))
            ' Runs the lookup only when both state and county are filled. If either is empty, the
            ' lookup error is removed instead of being reported.
            If (Not .IsNull(stateName) AndAlso Not .IsNull(countyName)) AndAlso Not _Err.Check(EddErrors.QualVerltB) Then
                ' County codes are checked against the rt_county reference table held in the
                ' format package DataSet.
                Dim countyView As New DataView(_formatDefinition.package.Tables("rt_county"))
                Dim filter As String = countyView.RowFilter
                ' Single quotes are doubled because the values are placed inside quoted literals
                ' in a DataView filter expression. A value such as O'Brien would otherwise end the
                ' literal early.
                countyView.RowFilter = String.Format("county_code = '{0}' and state_code = '{1}'", e.Row.Item(countyName).ToString.Replace("'", "''"), e.Row.Item(stateName).ToString.Replace("'", "''"))
                ' Any matching county_code and state_code pair is enough. Duplicate reference rows
                ' do not matter.
                If countyView.ToTable.Rows.Count > 0 Then
                    RemoveError(e.Row, e.Row.Table.Columns(countyName), EddErrors.InvalidLookup)
                Else
                    AddError(e.Row, e.Row.Table.Columns(countyName), EddErrors.InvalidLookup)
                End If
                countyView.RowFilter = filter
            Else
                RemoveError(e.Row, e.Row.Table.Columns(countyName), EddErrors.InvalidLookup)
            End If
        End With
    End Sub

#End Region

#Region "Error ERR04 - Minumum Detectable Conc Required"
    ''' <summary>
    ''' Validation Error.
    ''' If reporting_detection_limit <> NULL then eu_counting_error, counting_uncertainty, critical_value, and minimum_detectable_conc must be filled.
    ''' </summary>
    Private Sub ERR04(ByVal e As DataColumnChangeEventArgs)
        With e.Row
            Dim reportLimit As Double
            If Not .IsNull("reporting_detection_limit") AndAlso .IsNull("minimum_detectable_conc") AndAlso
                    .IsNull("counting_error") AndAlso .IsNull("uncertainty") AndAlso
                    .IsNull("critical_value") AndAlso Double.TryParse(.Item("reporting_detection_limit").ToString, reportLimit) AndAlso
                    reportLimit < 0 Then
                ' The error is placed on reporting_detection_limit, so edits to any of the related
                ' columns re-evaluate it on that one cell.
                AddError(e.Row, e.Row.Table.Columns("reporting_detection_limit"), EddErrors.ERR_NEGATIVE_OTHER_RADIOLOGICAL)
            Else
                RemoveError(e.Row, e.Row.Table.Columns("reporting_detection_limit"), EddErrors.ERR_NEGATIVE_OTHER_RADIOLOGICAL)
            End If
        End With
    End Sub

#End Region

#Region "ERR05 (EDD-127) - Must supply alternate coordinates"
    ''' <summary>
    ''' If ALT_X_COORD is filled then ALT_Y_COORD, ALT_IDENTIFIER, and ALT_COORD_TYPE_CODE must be filled
    ''' </summary>
    ''' <param name="e"></param>

    Friend Sub ERR05(ByVal e As System.Data.DataColumnChangeEventArgs)
        ' The four alternate-coordinate columns must be either all empty or all filled. Each empty
        ' column gets its own XYCoord error while any of the other three is filled, so the user
        ' sees every field still missing.
        Dim row As DataRow = e.Row
        If row.IsNull("alt_x_coord") AndAlso (Not row.IsNull("alt_y_coord") OrElse Not row.IsNull("alt_identifier") OrElse Not row.IsNull("alt_coord_type_code")) _
            AndAlso Not IsCommentRow(e.Row) Then
            AddError(e.Row, e.Row.Table.Columns("alt_x_coord"), EddErrors.XYCoord)
        Else
            RemoveError(e.Row, e.Row.Table.Columns("alt_x_coord"), EddErrors.XYCoord)
        End If
        If row.IsNull("alt_y_coord") AndAlso (Not row.IsNull("alt_x_coord") OrElse Not row.IsNull("alt_identifier") OrElse
            Not row.IsNull("alt_coord_type_code")) Then
            AddError(e.Row, e.Row.Table.Columns("alt_y_coord"), EddErrors.XYCoord)
        Else
            RemoveError(e.Row, e.Row.Table.Columns("alt_y_coord"), EddErrors.XYCoord)
        End If
        If row.IsNull("alt_identifier") AndAlso (Not row.IsNull("alt_y_coord") OrElse Not row.IsNull("alt_x_coord") OrElse
            Not row.IsNull("alt_coord_type_code")) Then
            AddError(e.Row, e.Row.Table.Columns("alt_identifier"), EddErrors.XYCoord)
        Else
            RemoveError(e.Row, e.Row.Table.Columns("alt_identifier"), EddErrors.XYCoord)
        End If
        If row.IsNull("alt_coord_type_code") AndAlso (Not row.IsNull("alt_y_coord") OrElse Not row.IsNull("alt_identifier") OrElse Not row.IsNull("alt_x_coord")) Then
            AddError(e.Row, e.Row.Table.Columns("alt_coord_type_code"), EddErrors.XYCoord)
        Else
            RemoveError(e.Row, e.Row.Table.Columns("alt_coord_type_code"), EddErrors.XYCoord)
        End If
    End Sub


#End Region

#Region "ERR06 - Lat/Long Must be in range."
    ''' <summary>
    ''' Lat/Long in range lookup.
    ''' </summary>
    ''' <param name="e"></param>

    Friend Sub ERR06(ByVal e As System.Data.DataColumnChangeEventArgs)
        Dim dr As DataRow = e.Row
        Dim lat, longitude As Double
        ' The range check applies only when coord_sys_desc is "LAT LONG" (case-insensitive) and
        ' both latitude and longitude parse as numbers. In every other case the else branch clears
        ' any earlier NotInRef error, so a stale flag does not survive clearing a value or
        ' changing the coordinate system.
        If Not dr.IsNull("latitude") AndAlso Not dr.IsNull("longitude") _
            AndAlso dr("coord_sys_desc").ToString.ToUpper = "LAT LONG" AndAlso Double.TryParse(dr("latitude").ToString, lat) AndAlso Double.TryParse(dr("longitude").ToString, longitude) Then
            ' outOfRange ends True only when the point lies outside every bounding box. The first
            ' box that contains the point sets it False and stops the loop.
            Dim outOfRange As Boolean = False
            ' A point at exactly 0,0 skips the box test, so it is never flagged as out of range.
            If lat <> 0.0 OrElse longitude <> 0.0 Then
                For Each bounds As BoundingBox In CoordBounds
                    If lat < bounds.lat_min OrElse lat > bounds.lat_max OrElse longitude < bounds.long_min _
                            OrElse longitude > bounds.long_max Then
                        outOfRange = True
                    Else
                        outOfRange = False
                        Exit For
                    End If
                Next
            End If
            ' Both columns are flagged or cleared together because either value can place the
            ' point outside the boxes.
            If outOfRange = True Then
                AddError(e.Row, e.Row.Table.Columns("latitude"), EddErrors.NotInRef)
                AddError(e.Row, e.Row.Table.Columns("longitude"), EddErrors.NotInRef)
            Else
                RemoveError(e.Row, e.Row.Table.Columns("latitude"), EddErrors.NotInRef)
                RemoveError(e.Row, e.Row.Table.Columns("longitude"), EddErrors.NotInRef)
            End If
        Else
            RemoveError(e.Row, e.Row.Table.Columns("latitude"), EddErrors.NotInRef)
            RemoveError(e.Row, e.Row.Table.Columns("longitude"), EddErrors.NotInRef)
        End If
    End Sub

#End Region

End Class
