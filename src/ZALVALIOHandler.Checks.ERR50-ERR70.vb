' Validation checks for one row field or field pair, each run when a column value changes. Each
' check reads the changed row from the DataColumnChangeEventArgs and then adds or removes one
' EddErrors code on a column. Because the flag is rebuilt from the row's current values, the
' checks can be re-run in any order. Some checks compare against reference tables in
' _formatDefinition.package, such as rt_matrix, rt_sample_type and dt_subfacility. The
' subfacility, location and equipment checks also query a database connection and keep
' handler-level caches (dbSubfacilities, dbLocationLookups, dbEquipmentLookups, dbSysLocCodes) so
' the same code is not queried repeatedly.
Imports EarthSoft.Common.Data
Imports EarthSoft.EDP

Partial Public Class ZALVALIOHandler
    Inherits EddCustomHandler

    'Added for HREQUIPMENT

    Friend Sub ERR193(ByVal e As DataColumnChangeEventArgs, ByVal parentTable As DataTable)
        Dim row As DataRow
        row = e.Row

        ' Checks subfacility_code against several sources and stops at the first hit: the
        ' dbSubfacilities cache, then non-comment rows of parentTable, then the package's
        ' dt_subfacility rows for this facility, and finally a database query. A null, empty or
        ' comment-row value clears NO_SUBFACILITY_DB.
        If Not row.IsNull("subfacility_code") AndAlso row("subfacility_code").ToString.Length > 0 AndAlso Not IsCommentRow(e.Row) Then
            Dim subfacilityCode As String = row("subfacility_code").ToString
            Dim found As Boolean = False
            ' dbSubfacilities only receives codes confirmed by the database query below, so a code
            ' that was not found is looked up again on every change.
            If dbSubfacilities.Contains(subfacilityCode) Then found = True
            Dim rows As DataRow()
            If Not found AndAlso parentTable.Rows.Count > 0 Then
                ' Single quotes are doubled so a code such as A'B stays one string literal in the
                ' Select filter. A matching parent row that is a comment row does not count.
                rows = parentTable.Select(String.Format("subfacility_code='{0}'", subfacilityCode.Replace("'", "''")))
                For Each parentRow As DataRow In rows
                    If Not IsCommentRow(parentRow) Then
                        found = True
                        Exit For
                    End If
                Next
            End If
            ' Without a connection the database lookups cannot run, so the outcome depends only on
            ' parentTable. If it has rows, an unmatched code is an error. If it is empty, the
            ' error is cleared and the code is accepted.
            If Not found AndAlso _formatDefinition.package.Connection Is Nothing Then
                If parentTable.Rows.Count > 0 Then
                    AddError(e.Row, e.Row.Table.Columns("subfacility_code"), EddErrors.NO_SUBFACILITY_DB)
                Else
                    RemoveError(e.Row, e.Row.Table.Columns("subfacility_code"), EddErrors.NO_SUBFACILITY_DB)
                End If
                Return
            End If
            ' The cached dt_subfacility rows are filtered by the connection's FacilityId, so the
            ' same code under another facility does not count as found.
            If Not found AndAlso _formatDefinition.package.Tables("dt_subfacility").Rows.Count > 0 Then
                rows = _formatDefinition.package.Tables("dt_subfacility").Select(String.Format("facility_id={0} and subfacility_code='{1}'", _formatDefinition.package.Connection.FacilityId, subfacilityCode.Replace("'", "''")))
                If rows.Length > 0 Then found = True
            End If
            If Not found Then
                Dim subfacilities As New DataSet()
                ' Final lookup, a query for this facility and code. A hit is added to
                ' dbSubfacilities so later rows with the same code skip the query.
                _formatDefinition.package.Connection.Fill(subfacilities, "dt_subfacility", New SafeSqlString(String.Format("select subfacility_code from dt_subfacility where facility_id={0} and subfacility_code='{1}'", _formatDefinition.package.Connection.FacilityId, subfacilityCode.Replace("'", "''"))))
                If subfacilities.Tables("dt_subfacility").Rows.Count > 0 Then
                    found = True
                    dbSubfacilities.Add(subfacilityCode)
                End If
            End If
            If Not found Then
                AddError(e.Row, e.Row.Table.Columns("subfacility_code"), EddErrors.NO_SUBFACILITY_DB)
            Else
                RemoveError(e.Row, e.Row.Table.Columns("subfacility_code"), EddErrors.NO_SUBFACILITY_DB)
            End If
        Else
            RemoveError(e.Row, e.Row.Table.Columns("subfacility_code"), EddErrors.NO_SUBFACILITY_DB)
        End If
    End Sub

    ''' <summary>
    ''' Checks sys_loc_code against the file's Location table, then the dbLocationLookups cache,
    ''' then the database. With no Connection, or with a null or empty code, NO_LOCATION_DB is
    ''' cleared.
    ''' </summary>
    Private Sub ERR190(ByVal e As DataColumnChangeEventArgs)
        Dim row As DataRow
        row = e.Row

        If Connection IsNot Nothing AndAlso Not row.IsNull("sys_loc_code") AndAlso row("sys_loc_code").ToString.Length > 0 Then
            Dim sysLocCode As String = row("sys_loc_code").ToString
            If Location.Rows.Count > 0 Then
                ' Rows.Find searches the Location table's primary key, so that table needs a key
                ' set. A match here returns before the cache is read, so it overrides a cached
                ' miss.
                If Location.Rows.Find(sysLocCode) IsNot Nothing Then
                    RemoveError(e.Row, e.Column, EddErrors.NO_LOCATION_DB)
                    Return
                End If
            End If
            ' dbLocationLookups keeps misses as well as hits for the life of the handler. A location
            ' that failed once keeps failing here even if it is added to the database later. A
            ' match in the file's Location table is checked first and still overrides it.
            If dbLocationLookups.ContainsKey(sysLocCode) Then
                If dbLocationLookups(sysLocCode) Then
                    RemoveError(e.Row, e.Column, EddErrors.NO_LOCATION_DB)
                Else
                    AddError(e.Row, e.Column, EddErrors.NO_LOCATION_DB)
                End If
                Return
            End If
            ' count(*) returns a single value. Quotes in the code are doubled for the SQL literal.
            Dim sql As String = String.Format("select count(*) from dt_location where facility_id={0} and sys_loc_code='{1}'", Connection.FacilityId, sysLocCode.Replace("'", "''"))
            Dim count As Object = Connection.ExecuteScalar(sql)
            ' A Nothing result is treated the same as a zero count, so the code is flagged.
            If count IsNot Nothing AndAlso CInt(count) > 0 Then
                RemoveError(e.Row, e.Column, EddErrors.NO_LOCATION_DB)
                ' Both outcomes are cached, so each distinct code reaches the database at most
                ' once for this handler.
                dbLocationLookups.Add(sysLocCode, True)
            Else
                AddError(e.Row, e.Column, EddErrors.NO_LOCATION_DB)
                dbLocationLookups.Add(sysLocCode, False)
            End If
        Else
            RemoveError(e.Row, e.Column, EddErrors.NO_LOCATION_DB)
        End If
    End Sub

    ''' <summary>
    ''' Same order as ERR190: the file's Equipment table first, then the dbEquipmentLookups cache of hits
    ''' and misses, then one count query per code not seen before.
    ''' </summary>
    Private Sub ERR191(ByVal e As DataColumnChangeEventArgs)
        Dim row As DataRow
        row = e.Row

        ' Uses the handler's Connection, not the package connection that ERR193 uses. With no
        ' connection, or with a null or empty equipment_code, NO_EQUIPMENT_DB is cleared.
        If Connection IsNot Nothing AndAlso Not row.IsNull("equipment_code") AndAlso row("equipment_code").ToString.Length > 0 Then
            Dim equipmentCode As String = row("equipment_code").ToString
            If Equipment.Rows.Count > 0 Then
                ' Find uses the Equipment table's primary key. A match clears the flag before the
                ' cache or the database is read.
                If Equipment.Rows.Find(equipmentCode) IsNot Nothing Then
                    RemoveError(e.Row, e.Column, EddErrors.NO_EQUIPMENT_DB)
                    Return
                End If
            End If
            If dbEquipmentLookups.ContainsKey(equipmentCode) Then
                If dbEquipmentLookups(equipmentCode) Then
                    RemoveError(e.Row, e.Column, EddErrors.NO_EQUIPMENT_DB)
                Else
                    AddError(e.Row, e.Column, EddErrors.NO_EQUIPMENT_DB)
                End If
                Return
            End If
            Dim sql As String = String.Format("select count(*) from dt_equipment where facility_id={0} and equipment_code='{1}'", Connection.FacilityId, equipmentCode.Replace("'", "''"))
            Dim count As Object = Connection.ExecuteScalar(sql)
            ' As in ERR190, a Nothing or zero count is a miss, and either result is cached under
            ' the code.
            If count IsNot Nothing AndAlso CInt(count) > 0 Then
                RemoveError(e.Row, e.Column, EddErrors.NO_EQUIPMENT_DB)
                dbEquipmentLookups.Add(equipmentCode, True)
            Else
                AddError(e.Row, e.Column, EddErrors.NO_EQUIPMENT_DB)
                dbEquipmentLookups.Add(equipmentCode, False)
            End If
        Else
            RemoveError(e.Row, e.Column, EddErrors.NO_EQUIPMENT_DB)
        End If
    End Sub

    ''' <summary>
    ''' Requires start_depth, end_depth and depth_unit when the matrix is SO, SS, WG or SE and the
    ''' sample type is N or FD. Each column is flagged on its own.
    ''' </summary>
    Private Sub ERR50(ByVal e As DataColumnChangeEventArgs)
        Dim row As DataRow
        Dim SampleMatrix As String
        Dim SampleType As String

        row = e.Row

        ' A null cell's ToString gives an empty string, so a null matrix or type falls to the Else
        ' branch. Example: matrix "so", type "fd", start_depth 1.5, end_depth null, depth_unit
        ' "ft" flags only end_depth.
        SampleMatrix = row("sample_matrix_code").ToString().ToUpper
        SampleType = row("sample_type_code").ToString().ToUpper

        ' Check if both the start depth and end depth are present for sample types N or FD if the sample matrix is SO, SS, WG, or SE.
        If (SampleMatrix = "SO" OrElse SampleMatrix = "SS" OrElse SampleMatrix = "WG" OrElse SampleMatrix = "SE") AndAlso (SampleType = "N" OrElse SampleType = "FD") Then
            If row.IsNull("start_depth") Then
                AddError(e.Row, e.Row.Table.Columns("start_depth"), EddErrors.DEPTH_NULL)
            Else
                ' if start depth is present for sample matrix SO, SS, WG, or SE for sample types N or FD, clear the error
                RemoveError(e.Row, e.Row.Table.Columns("start_depth"), EddErrors.DEPTH_NULL)
            End If
            If row.IsNull("end_depth") Then
                AddError(e.Row, e.Row.Table.Columns("end_depth"), EddErrors.DEPTH_NULL)
            Else
                ' if end depth is present for sample matrix SO, SS, WG, or SE for sample types N or FD, clear the error
                RemoveError(e.Row, e.Row.Table.Columns("end_depth"), EddErrors.DEPTH_NULL)
            End If
            If row.IsNull("depth_unit") Then
                AddError(e.Row, e.Row.Table.Columns("depth_unit"), EddErrors.DEPTH_NULL)
            Else
                ' If the depth unit is present for sample matrix SO, SS, WG, or SE for sample types N or FD, clear the error
                RemoveError(e.Row, e.Row.Table.Columns("depth_unit"), EddErrors.DEPTH_NULL)
            End If
        Else
            ' All three are cleared so that a row moved out of the qualifying matrix or type set
            ' drops flags left from an earlier change.
            RemoveError(e.Row, e.Row.Table.Columns("start_depth"), EddErrors.DEPTH_NULL)
            RemoveError(e.Row, e.Row.Table.Columns("end_depth"), EddErrors.DEPTH_NULL)
            RemoveError(e.Row, e.Row.Table.Columns("depth_unit"), EddErrors.DEPTH_NULL)
        End If
    End Sub

    ''' <summary>
    ''' Flags a non-detect whose interpreted qualifiers contain neither U nor R.
    ''' </summary>
    Private Sub ERR51(ByVal e As DataColumnChangeEventArgs)
        Dim row As DataRow
        row = e.Row

        ' Comparisons are case-insensitive, and a null qualifier becomes an empty string. Example:
        ' detect_flag "n" with qualifiers "J" is flagged. "UJ" or "r" passes, and a null qualifier
        ' is flagged.
        If row("detect_flag").ToString().ToUpperInvariant() = "N" AndAlso _
           (Not row("interpreted_qualifiers").ToString.ToUpperInvariant.Contains("U") AndAlso Not row("interpreted_qualifiers").ToString.ToUpperInvariant.Contains("R")) Then
            AddError(e.Row, e.Row.Table.Columns("interpreted_qualifiers"), EddErrors.WRONG_DETECTION)
        Else
            RemoveError(e.Row, e.Row.Table.Columns("interpreted_qualifiers"), EddErrors.WRONG_DETECTION)
        End If
    End Sub


    ''' <summary>
    ''' Flags a detected result (detect_flag Y) that carries a U qualifier but has none of
    ''' minimum_detectable_conc, counting_error, uncertainty or critical_value.
    ''' </summary>
    Private Sub ERR52(ByVal e As DataColumnChangeEventArgs)
        Dim row As DataRow
        row = e.Row

        ' Any one of the four value columns being filled clears the error. A null qualifier also
        ' clears it.
        If (row("detect_flag").ToString().ToUpperInvariant() = "Y" _
            AndAlso Not row.IsNull("interpreted_qualifiers") _
            AndAlso row("interpreted_qualifiers").ToString.ToUpperInvariant.Contains("U") _
            AndAlso row.IsNull("minimum_detectable_conc") _
            AndAlso row.IsNull("counting_error") _
            AndAlso row.IsNull("uncertainty") _
            AndAlso row.IsNull("critical_value")) Then
            AddError(e.Row, e.Row.Table.Columns("interpreted_qualifiers"), EddErrors.WRONG_DETECTION_AND_MDC_NULL)
        Else
            RemoveError(e.Row, e.Row.Table.Columns("interpreted_qualifiers"), EddErrors.WRONG_DETECTION_AND_MDC_NULL)
        End If
    End Sub

    ''' <summary>
    ''' A prep_method without a prep_date flags prep_date. A date without a method passes.
    ''' </summary>
    Private Sub ERR53(ByVal e As DataColumnChangeEventArgs)
        Dim row As DataRow
        row = e.Row

        If row.IsNull("prep_date") AndAlso Not row.IsNull("prep_method") Then
            AddError(e.Row, e.Row.Table.Columns("prep_date"), EddErrors.PREPDATE_NULL)
        Else
            RemoveError(e.Row, e.Row.Table.Columns("prep_date"), EddErrors.PREPDATE_NULL)
        End If
    End Sub

    Private Sub ERR54(ByVal e As DataColumnChangeEventArgs)
        Dim row As DataRow
        row = e.Row

        ' err54DataProviders is a list of values that are not allowed. The value is uppercased
        ' with the invariant culture first, so only uppercase entries in that collection can
        ' match. Comment rows are never flagged.
        If Not row.IsNull("data_provider") AndAlso err54DataProviders.Contains(row("data_provider").ToString.ToUpperInvariant) AndAlso Not IsCommentRow(e.Row) Then
            AddError(e.Row, e.Row.Table.Columns("data_provider"), EddErrors.DATA_PROVIDER_WRONG)
        Else
            RemoveError(e.Row, e.Row.Table.Columns("data_provider"), EddErrors.DATA_PROVIDER_WRONG)
        End If
    End Sub

    ''' <summary>
    ''' Rejects a double quote or any character in the regex class in the changed column. Comment
    ''' rows and null values pass.
    ''' </summary>
    Private Sub ERR55(ByVal e As DataColumnChangeEventArgs)
        Dim row As DataRow
        row = e.Row

        ' Inside square brackets the pipe is a literal, not an alternation. So "A|B", "50%" and
        ' "x/y" are all flagged, as are $ @ & # ! = + * < > ' \ ? [ and ].
        If Not row.IsNull(e.Column) AndAlso Not IsCommentRow(e.Row) AndAlso (row(e.Column).ToString.Contains("""") OrElse Text.RegularExpressions.Regex.Matches(row(e.Column).ToString(), "[$|@|&|#|%|!|=|\+|\*|<|>|'|\||/|\\|\?|\[|\]]").Count > 0) Then
            AddError(e.Row, e.Column, EddErrors.INVALID_CHARACTER)
        Else
            RemoveError(e.Row, e.Column, EddErrors.INVALID_CHARACTER)
        End If
    End Sub
    Friend Sub ERR108(ByVal e As DataColumnChangeEventArgs)
        Dim row As DataRow
        row = e.Row

        ' Same test as ERR55 with one more character in the class. It reports INVALID_CHARACTER_2,
        ' so the two checks can be attached to different columns with their own code.
        If Not row.IsNull(e.Column) AndAlso Not IsCommentRow(e.Row) AndAlso (row(e.Column).ToString.Contains("""") OrElse Text.RegularExpressions.Regex.Matches(row(e.Column).ToString(), "[$|@|&|#|%|!|=|\+|\*|<|>|'|\||/|\\|\?|\[|\]|o]").Count > 0) Then
            AddError(e.Row, e.Column, EddErrors.INVALID_CHARACTER_2)
        Else
            RemoveError(e.Row, e.Column, EddErrors.INVALID_CHARACTER_2)
        End If
    End Sub
    Private Sub ERR56(ByVal e As DataColumnChangeEventArgs)
        Dim row As DataRow
        row = e.Row

        ' An elev_accuracy_value with no elev_accuracy_unit flags the unit. The reverse case is
        ' not checked, and comment rows are skipped.
        If row.IsNull("elev_accuracy_unit") AndAlso Not row.IsNull("elev_accuracy_value") AndAlso Not IsCommentRow(e.Row) Then
            AddError(e.Row, e.Row.Table.Columns("elev_accuracy_unit"), EddErrors.REQUIRED_FIELD_NULL)
        Else
            RemoveError(e.Row, e.Row.Table.Columns("elev_accuracy_unit"), EddErrors.REQUIRED_FIELD_NULL)
        End If
    End Sub
    ''HREMA
    Friend Sub ERR152(ByVal e As DataColumnChangeEventArgs)
        ' loc_type values that this check rejects. The list is rebuilt on every call, and
        ' List.Contains is case-sensitive, so "INDOOR" is flagged but "Indoor" is not.
        Dim viLocTypes As List(Of String) = New List(Of String) From {
            "BASEMENT",
            "CRAWLSPACE",
            "FIRST FLOOR",
            "IA",
            "INDOOR",
            "OUTDOOR",
            "SUBSLAB",
            "UPPER FLOOR",
            "VAPOR"
        }
        Dim row As DataRow
        row = e.Row

        ' A null loc_type, or any value not in the list, clears HREMA_loc_type.
        If Not row.IsNull("loc_type") AndAlso viLocTypes.Contains(row("loc_type").ToString) Then
            AddError(e.Row, e.Row.Table.Columns("loc_type"), EddErrors.HREMA_loc_type)
        Else
            RemoveError(e.Row, e.Row.Table.Columns("loc_type"), EddErrors.HREMA_loc_type)
        End If
    End Sub

    Friend Sub ERR152vi(ByVal e As DataColumnChangeEventArgs)
        Dim row As DataRow
        row = e.Row
        ' Any exception is caught and ignored, so a failed lookup leaves the row's
        ' HREMA_sys_loc_code flag as it was.
        Try
            ' Read before the null test. A null becomes an empty string here, and the IsNull
            ' checks below guard its use.
            Dim sysLocCode As String = row("sys_loc_code").ToString
            ' On a VI_Locations_v5 row the flag is set when exactly one Location row shares the
            ' sys_loc_code. Zero matches, or two or more, clear it.
            If row.Table.TableName = "VI_Locations_v5" Then
                If Not row.IsNull("sys_loc_code") AndAlso Location.Select(String.Format("sys_loc_code='{0}'", row("sys_loc_code").ToString.Replace("'", "''"))).Length = 1 Then
                    AddError(e.Row, e.Row.Table.Columns("sys_loc_code"), EddErrors.HREMA_sys_loc_code)
                Else
                    RemoveError(e.Row, e.Row.Table.Columns("sys_loc_code"), EddErrors.HREMA_sys_loc_code)
                End If
            Else
                'Note that this section addresses a special case in which the user updates the VI tab but neglects to change the corresponding locations
                'This is done after the autocopy on the EDD has been executed so this case is handled manually
                If Not row.IsNull("sys_loc_code") AndAlso Location.Rows.Find(sysLocCode) IsNot Nothing Then
                    Dim locationRow = Location.Rows.Find(sysLocCode)
                    ' For any other table, the check is re-run against the matching Location row.
                    ' A synthetic change event is built whose proposed value is that row's current
                    ' sys_loc_code, so the flag is re-evaluated on that row.
                    Dim locationChange As DataColumnChangeEventArgs = New DataColumnChangeEventArgs(locationRow, Location.Columns("sys_loc_code"), locationRow("sys_loc_code"))
                    ERR152vi(locationChange)
                End If
            End If
        Catch ex As Exception

        End Try
    End Sub
    Friend Sub ERR158(ByVal e As DataColumnChangeEventArgs)
        Dim row As DataRow = e.Row
        Try
            ' Accepts a subfacility_code that is either a Location key or a known subfacility for
            ' this facility. A null code clears NO_SUBLOC_DB.
            If Not row.IsNull("subfacility_code") Then
                Dim subfacilityCode = row("subfacility_code")
                ' Find and Contains both use Location's primary key. A match also clears
                ' NO_SUBLOC_DB on this row's sys_loc_code column.
                Dim locationRow = Location.Rows.Find(subfacilityCode)
                Dim isLocationKey = Location.Rows.Contains(subfacilityCode)
                Dim passed As Boolean = False

                If locationRow IsNot Nothing Then
                    RemoveError(e.Row, e.Row.Table.Columns("sys_loc_code"), EddErrors.NO_SUBLOC_DB)
                End If
                ' Without a package connection no lookups run and passed stays False. In that case
                ' only a Location key match avoids the error below.
                If _formatDefinition.package.Connection IsNot Nothing Then
                    If _formatDefinition.package.Tables("dt_subfacility").Select(String.Format("facility_id={0} and subfacility_code='{1}'", _formatDefinition.package.Connection.FacilityId, subfacilityCode.Replace("'", "''"))).Length = 0 Then
                        ' dbSysLocCodes only records codes confirmed by the query, so a miss is
                        ' queried again on the next change.
                        If Not dbSysLocCodes.Contains(subfacilityCode) Then
                            Dim dbSysLocCode = _formatDefinition.package.Connection.ExecuteScalar(String.Format("select sys_loc_code from dt_subfacility where facility_id={0} and subfacility_code='{1}'", _formatDefinition.package.Connection.FacilityId, subfacilityCode.Replace("'", "''")))

                            ' ExecuteScalar gives Nothing when no dt_subfacility row matches,
                            ' which is treated as not found.
                            If dbSysLocCode Is Nothing Then
                                AddError(e.Row, e.Row.Table.Columns("subfacility_code"), EddErrors.NO_SUBLOC_DB)
                            Else
                                dbSysLocCodes.Add(subfacilityCode)
                                passed = True
                                RemoveError(e.Row, e.Row.Table.Columns("subfacility_code"), EddErrors.NO_SUBLOC_DB)
                            End If
                        Else
                            passed = True
                            RemoveError(e.Row, e.Row.Table.Columns("subfacility_code"), EddErrors.NO_SUBLOC_DB)
                        End If
                    Else
                        passed = True
                        RemoveError(e.Row, e.Row.Table.Columns("subfacility_code"), EddErrors.NO_SUBLOC_DB)
                    End If
                End If

                ' This final test decides the subfacility_code flag and overrides the Add or
                ' Remove above. Example: the code is absent from the database but equals a
                ' Location key, so the earlier AddError is undone by RemoveError here.
                If Not isLocationKey And Not passed Then
                    AddError(e.Row, e.Row.Table.Columns("subfacility_code"), EddErrors.NO_SUBLOC_DB)
                Else
                    RemoveError(e.Row, e.Row.Table.Columns("subfacility_code"), EddErrors.NO_SUBLOC_DB)
                End If
            Else
                RemoveError(e.Row, e.Row.Table.Columns("subfacility_code"), EddErrors.NO_SUBLOC_DB)
            End If
        Catch ex As Exception

        End Try
    End Sub
    'no well with staus active check

    Private Sub ERR58(ByVal e As DataColumnChangeEventArgs)
        Dim row As DataRow
        row = e.Row

        ' An ACTIVE well (case-insensitive) with no top_casing_elev is flagged on top_casing_elev.
        ' Any other status, including null, clears it.
        If row.IsNull("top_casing_elev") AndAlso row("well_status").ToString.ToUpperInvariant() = "ACTIVE" Then
            AddError(e.Row, e.Row.Table.Columns("top_casing_elev"), EddErrors.GROUND_ELEVATION_NULL)
        Else
            RemoveError(e.Row, e.Row.Table.Columns("top_casing_elev"), EddErrors.GROUND_ELEVATION_NULL)
        End If
    End Sub

    Private Sub ERR59(ByVal e As DataColumnChangeEventArgs)
        Dim row As DataRow
        row = e.Row

        ' diameter and diameter_unit must be both present or both absent. The missing side is
        ' flagged, and the other side is cleared so a flag from an earlier state does not remain.
        If row.IsNull("diameter") AndAlso Not row.IsNull("diameter_unit") Then
            RemoveError(e.Row, e.Row.Table.Columns("diameter_unit"), EddErrors.DIAMETER_UNIT_NULL)

            AddError(e.Row, e.Row.Table.Columns("diameter"), EddErrors.DIAMETER_UNIT_NULL)
        ElseIf row.IsNull("diameter_unit") AndAlso Not row.IsNull("diameter") Then
            RemoveError(e.Row, e.Row.Table.Columns("diameter"), EddErrors.DIAMETER_UNIT_NULL)
            AddError(e.Row, e.Row.Table.Columns("diameter_unit"), EddErrors.DIAMETER_UNIT_NULL)
        Else
            ' Both present or both null: neither column is flagged.
            RemoveError(e.Row, e.Row.Table.Columns("diameter"), EddErrors.DIAMETER_UNIT_NULL)
            RemoveError(e.Row, e.Row.Table.Columns("diameter_unit"), EddErrors.DIAMETER_UNIT_NULL)
        End If
    End Sub

    Private Sub ERR60(ByVal e As DataColumnChangeEventArgs)
        Dim row As DataRow
        row = e.Row

        ' Same pairing rule as ERR59 for stickup_height and stickup_unit. Example: unit "ft" with
        ' no height flags stickup_height only.
        If row.IsNull("stickup_height") AndAlso Not row.IsNull("stickup_unit") Then
            RemoveError(e.Row, e.Row.Table.Columns("stickup_unit"), EddErrors.HEIGHT_UNIT_NULL)

            AddError(e.Row, e.Row.Table.Columns("stickup_height"), EddErrors.HEIGHT_UNIT_NULL)
        ElseIf row.IsNull("stickup_unit") AndAlso Not row.IsNull("stickup_height") Then
            RemoveError(e.Row, e.Row.Table.Columns("stickup_height"), EddErrors.HEIGHT_UNIT_NULL)
            AddError(e.Row, e.Row.Table.Columns("stickup_unit"), EddErrors.HEIGHT_UNIT_NULL)
        Else
            RemoveError(e.Row, e.Row.Table.Columns("stickup_height"), EddErrors.HEIGHT_UNIT_NULL)
            RemoveError(e.Row, e.Row.Table.Columns("stickup_unit"), EddErrors.HEIGHT_UNIT_NULL)
        End If
    End Sub

    Private Sub ERR61(ByVal e As DataColumnChangeEventArgs)
        Dim row As DataRow
        row = e.Row

        ' Same pairing rule for sump_length and sump_unit, using SUMP_LENGTH_NULL on whichever
        ' side is empty.
        If row.IsNull("sump_length") AndAlso Not row.IsNull("sump_unit") Then
            RemoveError(e.Row, e.Row.Table.Columns("sump_unit"), EddErrors.SUMP_LENGTH_NULL)
            AddError(e.Row, e.Row.Table.Columns("sump_length"), EddErrors.SUMP_LENGTH_NULL)
        ElseIf row.IsNull("sump_unit") AndAlso Not row.IsNull("sump_length") Then
            RemoveError(e.Row, e.Row.Table.Columns("sump_length"), EddErrors.SUMP_LENGTH_NULL)
            AddError(e.Row, e.Row.Table.Columns("sump_unit"), EddErrors.SUMP_LENGTH_NULL)
        Else
            RemoveError(e.Row, e.Row.Table.Columns("sump_length"), EddErrors.SUMP_LENGTH_NULL)
            RemoveError(e.Row, e.Row.Table.Columns("sump_unit"), EddErrors.SUMP_LENGTH_NULL)
        End If
    End Sub

    Private Sub ERR62(ByVal e As DataColumnChangeEventArgs)
        Dim row As DataRow
        row = e.Row

        ' Flags a normal (N) sample whose matrix appears in rt_matrix with class LAB or no class.
        ' A matrix not listed in rt_matrix passes.
        If Not row.IsNull("sample_matrix_code") AndAlso row("sample_type_code").ToString.ToUpperInvariant = "N" AndAlso _
             _formatDefinition.package.Tables("rt_matrix").Select(String.Format("matrix_code = '{0}' and (matrix_class = 'LAB' or matrix_class is null)", row("sample_matrix_code").ToString())).Length > 0 Then 'infra
            AddError(e.Row, e.Row.Table.Columns("sample_matrix_code"), EddErrors.SAMPLE_MATRIX_WRONG)
        Else
            RemoveError(e.Row, e.Row.Table.Columns("sample_matrix_code"), EddErrors.SAMPLE_MATRIX_WRONG)
        End If
    End Sub

    Private Sub ERR63(ByVal e As DataColumnChangeEventArgs)
        Dim row As DataRow
        row = e.Row

        ' Applies to whichever column raised the change. Its value is compared case-insensitively
        ' with AO, AI and AS, and any of the three is flagged.
        If Not row.IsNull(e.Column) AndAlso ((row(e.Column).ToString.ToUpperInvariant = "AO" OrElse _
                                            row(e.Column).ToString.ToUpperInvariant = "AI") OrElse _
                                            row(e.Column).ToString.ToUpperInvariant = "AS") Then
            AddError(e.Row, e.Column, EddErrors.SAMPLE_SOURCE_WRONG)
        Else
            RemoveError(e.Row, e.Column, EddErrors.SAMPLE_SOURCE_WRONG)
        End If
    End Sub


    Private Sub ERR64(ByVal e As DataColumnChangeEventArgs)
        Dim row As DataRow
        row = e.Row

        ' For a FIELD sample of any type except TB, the type must have class FQ or NF in
        ' rt_sample_type. Example: type "LR" listed only as LQ is flagged, and an unlisted type is
        ' also flagged.
        If Not row.IsNull("sample_type_code") AndAlso row("sample_type_code").ToString.ToUpperInvariant <> "TB" AndAlso _
            row("sample_source").ToString.ToUpperInvariant = "FIELD" AndAlso _
             _formatDefinition.package.Tables("rt_sample_type").Select(String.Format("sample_type_code = '{0}' and (sample_type_class = 'FQ' or sample_type_class = 'NF')", row("sample_type_code").ToString())).Length = 0 Then
            AddError(e.Row, e.Row.Table.Columns("sample_type_code"), EddErrors.SAMPLE_TYPE_FIELD_WRONG)
        Else
            RemoveError(e.Row, e.Row.Table.Columns("sample_type_code"), EddErrors.SAMPLE_TYPE_FIELD_WRONG)
        End If
    End Sub

    Private Sub ERR65(ByVal e As DataColumnChangeEventArgs)
        Dim row As DataRow
        row = e.Row

        ' Counterpart of ERR64 for LAB samples: a type other than TB must have class LQ in
        ' rt_sample_type.
        If Not row.IsNull("sample_type_code") AndAlso row("sample_type_code").ToString.ToUpperInvariant <> "TB" AndAlso _
         row("sample_source").ToString.ToUpperInvariant = "LAB" AndAlso _
         _formatDefinition.package.Tables("rt_sample_type").Select(String.Format("sample_type_code = '{0}' and sample_type_class = 'LQ'", row("sample_type_code").ToString())).Length = 0 Then 'infra
            AddError(e.Row, e.Row.Table.Columns("sample_type_code"), EddErrors.SAMPLE_TYPE_LAB_WRONG)
        Else
            RemoveError(e.Row, e.Row.Table.Columns("sample_type_code"), EddErrors.SAMPLE_TYPE_LAB_WRONG)
        End If
    End Sub

    Private Sub ERR66(ByVal e As DataColumnChangeEventArgs)
        Dim row As DataRow
        row = e.Row

        ' A parent_sample_code is not allowed when rt_sample_type marks the type with
        ' needs_parent_sample = 'N'. Types missing from rt_sample_type pass.
        If Not row.IsNull("parent_sample_code") AndAlso Not row.IsNull("sample_type_code") AndAlso _
           _formatDefinition.package.Tables("rt_sample_type").Select(String.Format("sample_type_code = '{0}' and needs_parent_sample = 'N'", row("sample_type_code").ToString())).Length > 0 Then 'infra
            AddError(e.Row, e.Row.Table.Columns("parent_sample_code"), EddErrors.PARENT_SAMPLE_NOT_NULL)
        Else
            RemoveError(e.Row, e.Row.Table.Columns("parent_sample_code"), EddErrors.PARENT_SAMPLE_NOT_NULL)
        End If
    End Sub

    Private Sub ERR67(ByVal e As DataColumnChangeEventArgs)
        Dim row As DataRow
        row = e.Row

        ' Uppercased once and used both for the exemptions and in the filter. A null type becomes
        ' empty and passes the Length test.
        Dim sampleType As String = row("sample_type_code").ToString.ToUpperInvariant

        ' A location is flagged for LQ or FQ sample types unless the type is MS, MSD or FD.
        ' Example: "LR" classed LQ with a sys_loc_code is flagged, while "FD" is exempt.
        If Not row.IsNull("sys_loc_code") AndAlso sampleType.Length > 0 AndAlso _
            sampleType <> "MS" AndAlso _
            sampleType <> "MSD" AndAlso _
            sampleType <> "FD" AndAlso _
            _formatDefinition.package.Tables("rt_sample_type").Select(String.Format("sample_type_code = '{0}' and (sample_type_class = 'LQ' or sample_type_class= 'FQ')", sampleType)).Length > 0 Then 'infra
            AddError(e.Row, e.Row.Table.Columns("sys_loc_code"), EddErrors.SYS_LOC_CODE_WRONG)
        Else
            RemoveError(e.Row, e.Row.Table.Columns("sys_loc_code"), EddErrors.SYS_LOC_CODE_WRONG)
        End If
    End Sub

    Private Sub ERR68(ByVal e As DataColumnChangeEventArgs)
        Dim row As DataRow
        row = e.Row

        ' TCLP fractions need both leachate_method and leachate_date. Each is flagged separately
        ' under the same LEACHATE_METHOD_NULL code.
        If row("fraction").ToString.ToUpperInvariant = "TCLP" Then
            If row.IsNull("leachate_method") Then
                AddError(e.Row, e.Row.Table.Columns("leachate_method"), EddErrors.LEACHATE_METHOD_NULL)
            Else
                RemoveError(e.Row, e.Row.Table.Columns("leachate_method"), EddErrors.LEACHATE_METHOD_NULL)
            End If

            If row.IsNull("leachate_date") Then
                AddError(e.Row, e.Row.Table.Columns("leachate_date"), EddErrors.LEACHATE_METHOD_NULL)
            Else
                RemoveError(e.Row, e.Row.Table.Columns("leachate_date"), EddErrors.LEACHATE_METHOD_NULL)
            End If
        Else
            ' For any other fraction both flags are cleared, so switching a row away from TCLP
            ' drops earlier errors.
            RemoveError(e.Row, e.Row.Table.Columns("leachate_method"), EddErrors.LEACHATE_METHOD_NULL)
            RemoveError(e.Row, e.Row.Table.Columns("leachate_date"), EddErrors.LEACHATE_METHOD_NULL)
        End If
    End Sub

    Private Sub ERR69(ByVal e As DataColumnChangeEventArgs)
        Dim row As DataRow
        row = e.Row

        ' Amount and unit must come together. The empty side gets SUBSAMPLE_UNIT_NULL and the
        ' filled side is cleared.
        If Not row.IsNull("subsample_amount") AndAlso row.IsNull("subsample_amount_unit") Then
            RemoveError(e.Row, e.Row.Table.Columns("subsample_amount"), EddErrors.SUBSAMPLE_UNIT_NULL)
            AddError(e.Row, e.Row.Table.Columns("subsample_amount_unit"), EddErrors.SUBSAMPLE_UNIT_NULL)
        ElseIf Not row.IsNull("subsample_amount_unit") AndAlso row.IsNull("subsample_amount") Then
            RemoveError(e.Row, e.Row.Table.Columns("subsample_amount_unit"), EddErrors.SUBSAMPLE_UNIT_NULL)
            AddError(e.Row, e.Row.Table.Columns("subsample_amount"), EddErrors.SUBSAMPLE_UNIT_NULL)
        Else
            RemoveError(e.Row, e.Row.Table.Columns("subsample_amount"), EddErrors.SUBSAMPLE_UNIT_NULL)
            RemoveError(e.Row, e.Row.Table.Columns("subsample_amount_unit"), EddErrors.SUBSAMPLE_UNIT_NULL)
        End If
    End Sub

    Private Sub ERR70(ByVal e As DataColumnChangeEventArgs)
        Dim row As DataRow
        row = e.Row

        ' Same pairing rule for final_volume and final_volume_unit. Example: volume 250 with a
        ' null unit flags final_volume_unit only.
        If Not row.IsNull("final_volume") AndAlso row.IsNull("final_volume_unit") Then
            RemoveError(e.Row, e.Row.Table.Columns("final_volume"), EddErrors.FINAL_VOLUME_UNIT_NULL)
            AddError(e.Row, e.Row.Table.Columns("final_volume_unit"), EddErrors.FINAL_VOLUME_UNIT_NULL)
        ElseIf Not row.IsNull("final_volume_unit") AndAlso row.IsNull("final_volume") Then
            RemoveError(e.Row, e.Row.Table.Columns("final_volume_unit"), EddErrors.FINAL_VOLUME_UNIT_NULL)
            AddError(e.Row, e.Row.Table.Columns("final_volume"), EddErrors.FINAL_VOLUME_UNIT_NULL)
        Else
            RemoveError(e.Row, e.Row.Table.Columns("final_volume"), EddErrors.FINAL_VOLUME_UNIT_NULL)
            RemoveError(e.Row, e.Row.Table.Columns("final_volume_unit"), EddErrors.FINAL_VOLUME_UNIT_NULL)
        End If
    End Sub

End Class
