' Supplies the row-level helpers that an EDD handler calls while mapping EDD rows to target
' tables. Most members fall into three groups: predicates that decide whether a target table gets
' a row, value functions that derive a target column from an EDD row, and column-change routines
' that add or clear row errors or mark rows as edited. Reference lookups check the package's
' in-memory tables first and query the database only when nothing is found there. Several values
' persist between calls so that consecutive rows reuse earlier answers: the last test key and its
' id, companyCodes, dipOrElevationCase with caseLookedUp, and DbTreatmentCodes.
Option Strict Off
Option Explicit On
Imports EarthSoft.Common
Imports EarthSoft.Common.Data
Imports EarthSoft.EDP
Imports Microsoft.VisualBasic.FileIO

Partial Public Class ZALVALIOHandler
    Inherits EddCustomHandler

#Region "Table Cleared"

    ''' <summary>
    ''' Re-runs the loc_type handlers for every Location and VI_Locations row. Each row gets a
    ''' synthetic change event whose proposed value is the row's current loc_type, so the checks run
    ''' again without any value changing.
    ''' </summary>
    Private Sub GridRefreshTableCleared(ByVal sender As Object, ByVal e As DataTableClearEventArgs)

        For Each row As DataRow In Location.Rows
            ERR72(New DataColumnChangeEventArgs(row, row.Table.Columns("loc_type"), row("loc_type")))
        Next

        For Each row As DataRow In VI_Locations.Rows
            ERR78(New DataColumnChangeEventArgs(row, row.Table.Columns("loc_type"), row("loc_type")))
        Next
    End Sub

#End Region

#Region "Remap"

    ''' <summary>
    ''' Ignores all four arguments and returns the same constant for every column pair.
    ''' </summary>
    Public Overrides Function RemapCode(sourceColumn As String, eddRow As System.Data.DataRow, targetColumn As String, targetRow As System.Data.DataRow) As String
        Return "ZALVALIO"
    End Function


#End Region

    ''' <summary>
    ''' The test_id found by the last lookup, or -1 when that lookup failed or matched nothing. It
    ''' is returned unchanged while the key stays the same.
    ''' </summary>
    Private _cachedTestId As Integer
    ''' <summary>
    ''' Starts as the default structure value. After an exception it is set back to that default,
    ''' which has sample_id 0, Nothing strings and DateTime.MinValue.
    ''' </summary>
    Private _alternateKey As TestAlternateKey
    ''' <summary>
    ''' Builds the dt_test alternate key for an EDD row and returns the matching test_id, or -1.
    ''' Field results get a fixed method, fraction, test type and column number, and take their date
    ''' from GetResultDate. Other rows take these values from their own columns. The match is made
    ''' by filtering dt_test's shared DefaultView. For example, sample 12, method "EPA 8260" and
    ''' fraction "T" give the filter "sample_id = '12' AND analytic_method = 'EPA 8260' AND fraction
    ''' = 'T' ", plus the date clause when a date is set.
    ''' </summary>
    Public Function GetTestID(eddRow As DataRow, targetRow As DataRow) As Integer
        Try
            Dim tmpTest As TestAlternateKey
            ' GetSampleId returns -1 when the sample is unknown, and that -1 still goes into the
            ' filter as the sample_id.
            tmpTest.sample_id = GetSampleId(eddRow, targetRow)

            Select Case eddRow.Table.TableName
                Case FieldResults.TableName
                    tmpTest.analytic_method = "FIELD MEASURE"
                    tmpTest.analysis_date = GetResultDate(eddRow)
                    tmpTest.fraction = "NA"
                    tmpTest.test_type = "INITIAL"
                    tmpTest.column_number = "NA"
                Case Else
                    tmpTest.analytic_method = eddRow("lab_anl_method_name").ToString
                    tmpTest.analysis_date = CDate(eddRow("analysis_date").ToString)
                    ' ToString turns a DBNull into an empty string, so a null fraction, test_type
                    ' or column_number drops its condition from the filter below.
                    tmpTest.fraction = eddRow("fraction").ToString
                    tmpTest.test_type = eddRow("test_type").ToString
                    tmpTest.column_number = eddRow("column_number").ToString
            End Select

            ' The lookup runs again only when the key differs from the previous call. Consecutive
            ' rows for the same test reuse _cachedTestId without filtering dt_test again.
            If _alternateKey.Equals(tmpTest) = False Then
                _alternateKey = tmpTest
                Dim sb As New System.Text.StringBuilder(255)
                ' Apostrophes in text values are doubled so that a quote inside a method name
                ' cannot end the filter literal.
                sb.Append("sample_id = '" & _alternateKey.sample_id & "' AND analytic_method = '" & _alternateKey.analytic_method.Replace("'", "''") & "' ")

                ' DateTime.MinValue stands for "no date", which GetResultDate returns for a null
                ' result_date. Dates are written as #...# literals in a fixed year-month-day
                ' pattern, so the filter text does not depend on culture.
                If _alternateKey.analysis_date.Equals(DateTime.MinValue) = False Then sb.Append(" AND analysis_date = #" & _alternateKey.analysis_date.ToString("yyyy-MM-dd HH:mm:ss") & "# ")
                If _alternateKey.fraction.Length > 0 Then sb.Append(" AND fraction = '" & _alternateKey.fraction.Replace("'", "''") & "' ")
                If _alternateKey.test_type.Length > 0 Then sb.Append(" AND test_type = '" & _alternateKey.test_type.Replace("'", "''") & "' ")
                If _alternateKey.column_number.Length > 0 Then sb.Append(" AND column_number = '" & _alternateKey.column_number.Replace("'", "''") & "' ")

                Dim dv As DataView = targetRow.Table.DataSet.Tables("dt_test").DefaultView
                ' The view is shared through DefaultView. Its existing filter is saved here and
                ' restored below, so other code that uses the view keeps its own filter.
                Dim rowFilter As String = dv.RowFilter
                dv.RowFilter = sb.ToString

                If dv.Count > 0 Then
                    ' When several tests match, only the first row of the view is used.
                    _cachedTestId = dv(0)("test_id")
                Else
                    _cachedTestId = -1
                End If
                dv.RowFilter = rowFilter
            End If
        Catch ex As Exception
            ' Any failure, such as an analysis_date that CDate cannot convert, yields -1, the same
            ' value as no matching test. The key is forgotten, so the next row is looked up afresh.
            _cachedTestId = -1
            _alternateKey = Nothing
        End Try
        Return _cachedTestId
    End Function

    ''' <summary>
    ''' The sample_id of the dt_sample row, in the target row's DataSet, whose sys_sample_code is the EDD
    ''' row's, or -1 when there is none.
    ''' </summary>
    Private Function GetSampleId(eddRow As DataRow, targetRow As DataRow) As Integer
        ' A DBNull sys_sample_code becomes an empty string in the filter. When several samples
        ' share a code, the first selected row wins.
        Dim rows() As DataRow = targetRow.Table.DataSet.Tables("dt_sample").Select(String.Format("sys_sample_code='{0}'", eddRow("sys_sample_code").ToString.Replace("'", "''")))
        If rows.Length = 0 Then Return -1
        Return CInt(rows(0)("sample_id"))
    End Function

    ''' <summary>
    ''' The alternate key of a dt_test row, compared by value.
    ''' </summary>
    Private Structure TestAlternateKey
        ''' <summary>
        ''' Equals on this structure compares the fields by value. Two keys are therefore equal only
        ''' when all six fields match, including the date to the tick.
        ''' </summary>
        Dim sample_id As Integer
        Dim analytic_method As String
        Dim analysis_date As Date
        Dim fraction As String
        Dim test_type As String
        Dim column_number As String
    End Structure

#Region "Checks to see if the table will be populated "

    ''' <summary>
    ''' Returns True when at least one of the listed columns, or geologic_unit_code, holds a value.
    ''' It returns False only when every one of them is null. geo_sample_code is in the list, so a
    ''' row that has only geo_sample_code still returns True.
    ''' </summary>
    Public Function Populate_dt_static_props(ByVal eddRow As DataRow) As Boolean

        Return (Not (eddRow("geo_sample_code") Is DBNull.Value _
                    AndAlso eddRow("e") Is DBNull.Value _
                    AndAlso eddRow("e_max") Is DBNull.Value _
                    AndAlso eddRow("e_min") Is DBNull.Value _
                    AndAlso eddRow("n") Is DBNull.Value _
                    AndAlso eddRow("specific_gravity") Is DBNull.Value _
                    AndAlso eddRow("w") Is DBNull.Value _
                    AndAlso eddRow("opt_w") Is DBNull.Value _
                    AndAlso eddRow("s") Is DBNull.Value _
                    AndAlso eddRow("k") Is DBNull.Value _
                    AndAlso eddRow("k_unit") Is DBNull.Value _
                    AndAlso eddRow("unit_wt") Is DBNull.Value _
                    AndAlso eddRow("sat_unit_wt") Is DBNull.Value _
                    AndAlso eddRow("dry_unit_wt") Is DBNull.Value _
                    AndAlso eddRow("dry_unit_wt_max") Is DBNull.Value _
                    AndAlso eddRow("dry_unit_wt_min") Is DBNull.Value _
                    AndAlso eddRow("density_unit") Is DBNull.Value _
                    AndAlso eddRow("rel_density") Is DBNull.Value _
                    AndAlso eddRow("rel_compaction") Is DBNull.Value _
                    AndAlso eddRow("consistency") Is DBNull.Value _
                    AndAlso eddRow("organic_carbon") Is DBNull.Value _
                    AndAlso eddRow("organic_carbon_unit") Is DBNull.Value _
                    AndAlso eddRow("material_type") Is DBNull.Value _
                    ) OrElse eddRow("geologic_unit_code") IsNot DBNull.Value)

    End Function

    ''' <summary>
    ''' Uses the same rule as Populate_dt_static_props, applied to the Atterberg limit columns,
    ''' activity and geo_sample_code. A row with only geo_sample_code therefore also qualifies.
    ''' </summary>
    Public Function Populate_dt_atterberg(ByVal eddRow As DataRow) As Boolean

        Return (Not (eddRow("geo_sample_code") Is DBNull.Value _
         AndAlso eddRow("liquid_limit") Is DBNull.Value _
         AndAlso eddRow("plastic_limit") Is DBNull.Value _
         AndAlso eddRow("shrinkage_limit") Is DBNull.Value _
         AndAlso eddRow("flow_index") Is DBNull.Value _
         AndAlso eddRow("plasticity_index") Is DBNull.Value _
         ) OrElse eddRow("activity") IsNot DBNull.Value)

    End Function
    ''' <summary>
    ''' Unlike the other predicates, this one needs all four alt_ columns. A single null among them
    ''' gives False.
    ''' </summary>
    Public Function Populate_dt_coordinate(ByVal eddRow As DataRow) As Boolean

        Return Not eddRow.IsNull("alt_identifier") AndAlso _
            Not eddRow.IsNull("alt_x_coord") AndAlso _
            Not eddRow.IsNull("alt_y_coord") AndAlso _
            Not eddRow.IsNull("alt_coord_type_code")
    End Function


    ''' <summary>
    ''' This predicate and the Has... checks below each return True exactly when their one named
    ''' column is non-null.
    ''' </summary>
    Public Function Populate_rt_company(ByVal eddRow As DataRow) As Boolean
        Return Not eddRow.IsNull("subcontractor_name_code")
    End Function


    Public Function Populate_construct_contractor(ByVal eddRow As DataRow) As Boolean
        Return Not eddRow.IsNull("construct_contractor")
    End Function

    Public Function Populate_lab_name_code(ByVal eddRow As DataRow) As Boolean
        Return Not eddRow.IsNull("lab_name_code")
    End Function


    Public Function Populate_dt_well_segment(ByVal eddRow As DataRow) As Boolean
        Return Not eddRow.IsNull("depth_to_top_of_screen")
    End Function

    ''' <summary>
    ''' True when well_ID, top_casing_elev, depth_to_bottom_of_well or depth_to_top_of_screen is
    ''' present. Populate_dt_well_segment, by contrast, looks only at depth_to_top_of_screen.
    ''' </summary>
    Public Function Populate_dt_basic_well(ByVal eddRow As DataRow) As Boolean
        Return (Not (eddRow.IsNull("well_ID") _
AndAlso eddRow.IsNull("top_casing_elev") _
AndAlso eddRow.IsNull("depth_to_bottom_of_well") _
) OrElse Not eddRow.IsNull("depth_to_top_of_screen"))
    End Function

    Public Function HasCOC(ByVal eddRow As DataRow) As Boolean
        Return Not eddRow.IsNull("chain_of_custody")
    End Function

    Public Function HasTaskCode(ByVal eddRow As DataRow) As Boolean
        Return Not eddRow.IsNull("task_code")
    End Function

    Public Function HasEquipmentCode(ByVal eddRow As DataRow) As Boolean
        Return Not eddRow.IsNull("equipment_code")
    End Function

    Public Function HasLabSdg(ByVal eddRow As DataRow) As Boolean
        Return Not eddRow.IsNull("lab_sdg")
    End Function

    Public Function HasSampleDeliveryGroup(ByVal eddrow As DataRow) As Boolean
        Return Not eddrow.IsNull("sample_delivery_group")
    End Function
    Public Function HasSubfacilityTaskCode(ByVal eddRow As DataRow) As Boolean
        Return Not eddRow.IsNull("subfacility_task_code")
    End Function

    Public Function HasLnapl(ByVal eddRow As DataRow) As Boolean
        Return Not eddRow.IsNull("Lnapl_cas_rn")
    End Function
    Public Function HasDnapl(ByVal eddRow As DataRow) As Boolean
        Return Not eddRow.IsNull("Dnapl_cas_rn")
    End Function
#End Region

#Region "EDD File Load"

    ''' <summary>
    ''' Returns DateTime.MinValue for a null result_date, which GetTestID reads as "no date".
    ''' Otherwise it keeps only the date part of result_date and appends result_time as text, then
    ''' parses the result with the current culture. A result_time of "14:30" gives "yyyy-MM-dd
    ''' 14:30". A null result_time formats as an empty string and parses to midnight. Text that
    ''' cannot be parsed throws to the caller.
    ''' </summary>
    Public Function GetResultDate(ByVal eddRow As DataRow) As DateTime
        If eddRow.IsNull("result_date") Then
            Return DateTime.MinValue
        Else
            Return DateTime.Parse(String.Format("{0:yyyy-MM-dd} {1}", CDate(eddRow("result_date")), eddRow("result_time")))
        End If
    End Function

    ''' <summary>
    ''' Returns the original result_value object, not the parsed Double, but only when its text
    ''' parses as a Double in the current culture. "0.5" is returned as it stands, while "ND" or
    ''' "&lt;0.5" become DBNull.
    ''' </summary>
    Public Function GetNumericResult(ByVal eddRow As DataRow)
        Dim eddRowResultAsDouble As Double

        With eddRow

            If Not .IsNull("result_value") AndAlso Double.TryParse(.Item("result_value").ToString(), eddRowResultAsDouble) Then
                Return .Item("result_value")
            Else
                Return DBNull.Value
            End If
        End With

    End Function

    ''' <summary>
    ''' Gives "ft" whenever total_depth has any value. The depth itself is not examined.
    ''' </summary>
    Public Function GetLocationUnits(ByVal eddRow As DataRow)
        If eddRow.IsNull("total_depth") = False Then Return "ft" Else Return DBNull.Value
    End Function

    Public Function Populate_dt_measure_datum(ByVal eddRow As DataRow) As Boolean
        Return Not eddRow.IsNull("datum_start_date")
    End Function

    ''' <summary>
    ''' True when any of depth_to_bedrock, top_casing_elev, depth_to_top_of_screen or
    ''' datum_start_date is present.
    ''' </summary>
    Public Function Populate_dt_well(ByVal eddRow As DataRow) As Boolean
        With eddRow
            Return Not (.IsNull("depth_to_bedrock") AndAlso .IsNull("top_casing_elev") AndAlso .IsNull("depth_to_top_of_screen")) OrElse (Not .IsNull("datum_start_date"))
        End With
    End Function

    ''' <summary>
    ''' True only for a task_code that exists neither in the package's dt_task rows for the current
    ''' facility nor in the database. The in-memory check comes first so that a code already staged
    ''' needs no query. Nothing is cached here, so each call for a code missing from memory queries
    ''' the database again.
    ''' </summary>
    Public Function Populate_dt_task(ByVal eddRow As DataRow) As Boolean
        If eddRow.IsNull("task_code") = False Then
            Dim taskCode As String = eddRow("task_code").ToString

            If (_formatDefinition.package.Tables("dt_task").Select(String.Format("facility_id={0} and task_code='{1}'", _formatDefinition.package.Connection.FacilityId, taskCode.Replace("'", "''"))).Length > 0) Then
                Return False
            Else
                Dim ds As New DataSet
                _formatDefinition.package.Connection.Fill(ds, "dt_task", New SafeSqlString(String.Format("select task_code from dt_task where facility_id={0} and task_code='{1}'", _formatDefinition.package.Connection.FacilityId, taskCode.Replace("'", "''"))))
                If ds.Tables("dt_task").Rows.Count > 0 Then Return False

            End If
            Return True
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Caches company types in companyCodes, keyed by data_provider_code text, so each code is
    ''' queried at most once. A null code becomes the key "".
    ''' </summary>
    Public Function GetCompanyType(ByVal eddRow As DataRow) As String

        Dim code As String = eddRow("data_provider_code").ToString

        If companyCodes.ContainsKey(code) Then
            Return companyCodes(code)
        End If

        Dim result As Object = _formatDefinition.package.Connection.ExecuteScalar(String.Format("select company_type from rt_company where company_code='{0}'", code.Replace("'", "''")))

        ' A missing row (Nothing) or a non-string value such as DBNull falls back to "CONSULTANT".
        ' The fallback is cached too, so later rows with the same code skip the query.
        If result IsNot Nothing AndAlso TypeOf result Is String Then
            companyCodes.Add(code, result.ToString)
            Return result.ToString
        Else
            companyCodes.Add(code, "CONSULTANT")
            Return "CONSULTANT"
        End If

    End Function


    ''' <summary>
    ''' Makes sure the target DataSet's rt_company_type table holds a CONSULTANT row, adding one
    ''' when none exists. The added row's values are placed by column order: the type twice, "A",
    ''' then the target row's ebatch. The function always returns the constant. When the table is
    ''' absent, nothing is added.
    ''' </summary>
    Public Function CompanyType_CONSULTANT(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As String

        Dim dt As DataTable = targetRow.Table.DataSet.Tables("rt_company_type")

        If dt IsNot Nothing Then
            If dt.Select(" company_type = 'CONSULTANT' ").Length = 0 Then
                dt.Rows.Add(New Object() {"CONSULTANT", "CONSULTANT", "A", targetRow("ebatch")})
            End If
        End If

        Return "CONSULTANT"

    End Function

    ''' <summary>
    ''' Does the same as CompanyType_CONSULTANT, for SUBCONTRACTOR.
    ''' </summary>
    Public Function CompanyType_SUBCONTRACTOR(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As String

        Dim dt As DataTable = targetRow.Table.DataSet.Tables("rt_company_type")

        If dt IsNot Nothing Then
            If dt.Select(" company_type = 'SUBCONTRACTOR' ").Length = 0 Then
                dt.Rows.Add(New Object() {"SUBCONTRACTOR", "SUBCONTRACTOR", "A", targetRow("ebatch")})
            End If
        End If

        Return "SUBCONTRACTOR"

    End Function


    ''' <summary>
    ''' Does the same as CompanyType_CONSULTANT, for LABORATORY.
    ''' </summary>
    Public Function CompanyType_LABORATORY(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As String

        Dim dt As DataTable = targetRow.Table.DataSet.Tables("rt_company_type")

        If dt IsNot Nothing Then
            If dt.Select(" company_type = 'LABORATORY' ").Length = 0 Then
                dt.Rows.Add(New Object() {"LABORATORY", "LABORATORY", "A", targetRow("ebatch")})
            End If
        End If

        Return "LABORATORY"

    End Function


    ''' <summary>
    ''' Drops seconds and fractions of a second, so 10:15:42.7 becomes 10:15:00. A null file_date
    ''' gives DBNull.
    ''' </summary>
    Public Function GetFileDate(eddRow As DataRow) As Object
        If eddRow.IsNull("file_date") Then Return DBNull.Value

        Dim dt As Date = CDate(eddRow("file_date"))
        Return New Date(dt.Year, dt.Month, dt.Day, dt.Hour, dt.Minute, 0)
    End Function

    ''' <summary>
    ''' Builds a group code from the EDD file name up to its first dot, cut to 30 characters, or
    ''' from "Ebatch " plus the batch when there is no file name. When facility_id is set, "*" and
    ''' the facility are appended. For example, "Site_Q3.v2.zip" with facility 47 gives
    ''' "Site_Q3*47". The cut happens before the suffix is added, so the result can be longer than
    ''' 30 characters.
    ''' </summary>
    Public Function GetGroupCode(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As String
        Dim group_code As String = ""

        If _formatDefinition.EddFilename <> "" Then
            group_code = System.IO.Path.GetFileName(_formatDefinition.EddFilename)
            Dim len As Integer = 30
            group_code = group_code.Split(".")(0)


            If group_code.Length > len Then group_code = group_code.Substring(0, len)


        Else
            group_code = "Ebatch " & targetRow("ebatch").ToString
        End If

        If Not targetRow.IsNull("facility_id") Then group_code = group_code & "*" & targetRow("facility_id")

        Return group_code

    End Function

    ''' <summary>
    ''' Uses the same naming as GetGroupCode but applies no length cut and no facility suffix.
    ''' "a.b.txt" gives "a".
    ''' </summary>
    Public Function GetEddIdentifier(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As String

        Dim eddIdentifier As String = ""

        If _formatDefinition.EddFilename <> "" Then
            eddIdentifier = System.IO.Path.GetFileName(_formatDefinition.EddFilename)
            eddIdentifier = eddIdentifier.Split(".")(0)
        Else
            eddIdentifier = "Ebatch " & targetRow("ebatch").ToString
        End If

        Return eddIdentifier

    End Function
    ''' <summary>
    ''' A null or empty external_url returns the stored content unchanged. Otherwise the function
    ''' writes ".uri" into the target row's file_type as a side effect. It then returns the URL
    ''' text, encoded with the platform default encoding and converted to Base64.
    ''' </summary>
    Public Function GetFileContent(ByVal eddRow As DataRow, ByVal targetRow As DataRow)
        If eddRow.IsNull("external_url") OrElse String.IsNullOrEmpty(eddRow("external_url").ToString) Then
            Return eddRow("content")
        Else
            targetRow("file_type") = ".uri"
            Return Convert.ToBase64String(Text.Encoding.Default.GetBytes(eddRow("external_url").ToString))
        End If
    End Function

    Public Function GetAccuracyUnit(ByVal eddRow As DataRow, ByVal column As String)
        With eddRow
            ' Values of one character or less are returned as they stand even when accuracyUnits
            ' has them as keys. Longer values are translated only when their text is a key. A null
            ' value returns the DBNull itself.
            If .IsNull(column) = False AndAlso .Item(column).ToString.Length > 1 AndAlso accuracyUnits.ContainsKey(.Item(column).ToString) Then
                Return accuracyUnits(.Item(column).ToString)
            Else
                Return .Item(column)
            End If
        End With
    End Function

    ''' <summary>
    ''' True only when a connection exists and a group type "file_id" is found neither in the target
    ''' DataSet's st_group_type table nor in the database. Any exception, including a missing
    ''' st_group_type table, is swallowed and leaves the initial False.
    ''' </summary>
    Public Function Populate_st_group_type(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As Boolean
        Dim retval As Boolean = False
        If Not _formatDefinition.package.Connection Is Nothing Then
            Try
                Dim dt As DataTable = targetRow.Table.DataSet.Tables("st_group_type")
                Dim dr As DataRow() = dt.Select(String.Format("group_type = '{0}'", "file_id"))
                If dr.Length = 0 Then
                    Dim cmd As String = "select group_type from st_group_type where group_type='file_id'"
                    Dim ds As New DataSet
                    _formatDefinition.package.Connection.Fill(ds, "group_type", New SafeSqlString(cmd))

                    If ds.Tables("group_type").Rows.Count = 0 Then
                        retval = True
                    End If

                Else
                    retval = False
                End If
            Catch ex As Exception

            End Try
        End If

        Return retval

    End Function

#Region "BasicWaterLevel_Handler for dt_water_level records"

    ''' <summary>
    ''' Rows from BasicWaterLevel always give "dip". Other rows use their own dip_or_elevation, or
    ''' DBNull when it is null. The value is then upper- or lower-cased to match the database rule
    ''' once that rule is known.
    ''' </summary>
    Public Function GetDipOrElevation(ByVal eddrow As DataRow)
        Dim dip_or_elevation As String
        If eddrow.Table.TableName = BasicWaterLevel.TableName Then
            dip_or_elevation = "dip"

        Else
            If Not eddrow.IsNull("dip_or_elevation") Then
                dip_or_elevation = eddrow("dip_or_elevation").ToString
            Else
                Return DBNull.Value
            End If

        End If
        Try
            ' dipOrElevationCase must hold a string. The case rule is resolved once and reused for
            ' later rows.
            Select Case dipOrElevationCase.ToUpper()
                Case "UPPER"
                    Return dip_or_elevation.ToUpper
                Case "LOWER"
                    Return dip_or_elevation.ToLower
                Case Else
                    If caseLookedUp Then
                        Return dip_or_elevation
                    Else

                        Dim case_sensitivity As String = GetCaseSensitivity()
                        ' caseLookedUp is set only after GetCaseSensitivity returns. If the lookup
                        ' throws, the next row therefore tries again. An empty answer leaves
                        ' dipOrElevationCase unchanged, so every later row passes through as it
                        ' is.
                        caseLookedUp = True

                        Select Case case_sensitivity.ToUpper()

                            Case "UPPER"
                                dipOrElevationCase = "UPPER"
                                Return dip_or_elevation.ToUpper
                            Case "LOWER"
                                dipOrElevationCase = "LOWER"
                                Return dip_or_elevation.ToLower
                            Case Else
                                Return dip_or_elevation
                        End Select

                    End If
            End Select
        Catch ex As Exception
            Return dip_or_elevation
        End Try

    End Function
    ''' <summary>
    ''' SQL Server connections get "UPPER" with no query. Otherwise the function reads the
    ''' check-constraint text on DT_WATER_LEVEL.DIP_OR_ELEVATION from Oracle's all_constraints
    ''' views, using the connection's Database name as the owner. It returns "UPPER" or "LOWER" when
    ''' the text contains the option list in that case, and "" otherwise.
    ''' </summary>
    Private Function GetCaseSensitivity() As String
        Dim returnValue As String = String.Empty
        If TypeOf _formatDefinition.package.Connection Is SqlConnection Then
            Return "UPPER"
        End If
        Dim owner As String = _formatDefinition.package.Connection.Database
        If owner IsNot Nothing Then owner = owner.Replace("'", "''")
        Dim sql As String = String.Format("select c.search_condition from all_constraints c inner join all_cons_columns cc on c.constraint_name = cc.constraint_name and c.owner = cc.owner where c.owner='{0}' and cc.table_name='DT_WATER_LEVEL' and cc.column_name='DIP_OR_ELEVATION'", owner)

        Dim constraintText As Object = _formatDefinition.package.Connection.ExecuteScalar(sql)
        Dim stringOptions As String = "'dip', 'elevation'"
        'check to see if this column has a constraint
        If TypeOf constraintText Is String Then
            ' The match needs the exact spacing of "'dip', 'elevation'". "'DIP','ELEVATION'"
            ' matches neither case and gives "". ExecuteScalar reads only the first constraint row
            ' returned.
            If constraintText.ToString().Contains(stringOptions.ToUpper()) Then
                returnValue = "UPPER"
            ElseIf (constraintText.ToString().Contains(stringOptions.ToLower())) Then
                returnValue = "LOWER"
            End If
        End If
        Return returnValue
    End Function

#End Region

    Public Function GetGeoUnit5(ByVal eddRow As DataRow) As String
        ' Compares the upper-invariant MAJOR_DIVISION, so "sands" gives "OVERBURDEN" and "Igneous"
        ' gives "BEDROCK". Unlisted values, including null, return Nothing.
        Select Case eddRow("MAJOR_DIVISION").ToString.ToUpperInvariant
            Case "FILL"
                Return "FILL"
            Case "GRAVELS", "SANDS", "SILTS & CLAYS", "CLAYS & SILTS", "HIGHLY ORGANIC SOILS"
                Return "OVERBURDEN"
            Case "BEDROCK"
                Return "BEDROCK"
            Case "WATER"
                Return "WATER"
            Case "VOID"
                Return "VOID"
            Case "PAVEMENT"
                Return "PAVEMENT"
            Case "NO SAMPLE"
                Return "NO SAMPLE"
            Case "SEDIMENTARY", "IGNEOUS", "METAMORPHIC"
                Return "BEDROCK"
            Case Else
                Return Nothing
        End Select
    End Function

    Public Function HasSysSampleCode_Flow(ByVal eddRow As DataRow) As Boolean
        Return Not eddRow.IsNull("sys_sample_code")
    End Function

    Public Function HasSysLocCode_TreatmentParam(ByVal eddRow As DataRow) As Boolean
        ' A DBNull param_value becomes "", so only text equal to "sys_loc_code" in any case
        ' returns True.
        Return eddRow("param_value").ToString.ToLower.Equals("sys_loc_code")
    End Function

    Public Function Equipment_HasSysLocCode(ByVal eddRow As DataRow) As Boolean
        ' True exactly when both sys_loc_code and install_date are present. The inner test is
        ' always true once the outer condition has passed.
        If eddRow.IsNull("sys_loc_code") = False AndAlso eddRow.IsNull("install_date") = False Then
            Return eddRow.IsNull("sys_loc_code") = False
        End If
        Return False
    End Function

    Public Function Equipment_HasOM_System_RemovalDate(ByVal eddRow As DataRow) As Boolean
        ' Follows the same pattern as Equipment_HasSysLocCode, with OM_System_RemovalDate as the
        ' second required column.
        If eddRow.IsNull("sys_loc_code") = False AndAlso eddRow.IsNull("OM_System_RemovalDate") = False Then
            Return eddRow.IsNull("sys_loc_code") = False
        End If
        Return False
    End Function

    Public Function GetCostID(ByVal eddRow As DataRow) As String
        ' Searches only the package's in-memory dt_cost rows. start_date is compared as the EDD
        ' text. When GetTreatmentEuid finds no treatment, the euid is "". The result is "" when no
        ' cost matches.
        Dim rows As DataRow() = _formatDefinition.package.Tables("dt_cost").Select(String.Format("facility_id={0} And object_euid='{1}' and cost_type='{2}' and start_date='{3}'", _formatDefinition.package.Connection.FacilityId, GetTreatmentEuid(eddRow), eddRow("cost_type").ToString.Replace("'", "''"), eddRow("start_date").ToString.Replace("'", "''")))

        If rows.Length > 0 Then
            Return rows(0)("cost_id").ToString
        Else
            Return ""
        End If

    End Function

    ''' <summary>
    ''' Clears the UniqueKeyViolation on treatment_code when the code is null or refers to a known
    ''' treatment, and adds it otherwise. The checks run in order: non-comment TreatmentSystem rows
    ''' in the EDD, then the package's dt_treatment rows for the facility, then DbTreatmentCodes,
    ''' and finally a database query. A code that the query finds is added to DbTreatmentCodes so
    ''' that later rows skip the query. Without a connection, a code missing from the EDD is an
    ''' error at once.
    ''' </summary>
    Friend Sub ERR170(e As DataColumnChangeEventArgs)

        With e.Row

            If .IsNull("treatment_code") = False Then
                Dim found As Boolean = False
                Dim treatmentCode As String = .Item("treatment_code").ToString
                Dim treatmentRows As DataRow() = TreatmentSystem.Select(String.Format("treatment_code='{0}'", treatmentCode.Replace("'", "''")))
                If treatmentRows.Length > 0 Then
                    For Each treatmentRow As DataRow In treatmentRows
                        If Me.IsCommentRow(treatmentRow) = False Then
                            found = True
                            Exit For
                        End If
                    Next
                End If

                If found = True Then
                    RemoveError(e.Row, e.Row.Table.Columns("treatment_code"), EddErrors.UniqueKeyViolation)
                    Exit Sub
                End If

                If _formatDefinition.package.Connection Is Nothing Then
                    AddError(e.Row, e.Row.Table.Columns("treatment_code"), EddErrors.UniqueKeyViolation)
                    Exit Sub
                End If

                If Not _formatDefinition.package.Tables("dt_treatment").Select(String.Format("facility_id={0} and treatment_code='{1}'", _formatDefinition.package.Connection.FacilityId, treatmentCode.Replace("'", "''"))).Length > 0 Then
                    If Not DbTreatmentCodes.Contains(treatmentCode) Then
                        Dim dbTreatmentCode As Object = _formatDefinition.package.Connection.ExecuteScalar(String.Format("select treatment_code from dt_treatment where facility_id={0} and treatment_code='{1}'", _formatDefinition.package.Connection.FacilityId, treatmentCode.Replace("'", "''")))
                        If dbTreatmentCode Is Nothing Then
                            AddError(e.Row, e.Row.Table.Columns("treatment_code"), EddErrors.UniqueKeyViolation)
                        Else
                            DbTreatmentCodes.Add(treatmentCode)
                            RemoveError(e.Row, e.Row.Table.Columns("treatment_code"), EddErrors.UniqueKeyViolation)
                        End If
                    Else
                        RemoveError(e.Row, e.Row.Table.Columns("treatment_code"), EddErrors.UniqueKeyViolation)
                    End If
                Else
                    RemoveError(e.Row, e.Row.Table.Columns("treatment_code"), EddErrors.UniqueKeyViolation)
                End If
            Else
                RemoveError(e.Row, e.Row.Table.Columns("treatment_code"), EddErrors.UniqueKeyViolation)
            End If
        End With

    End Sub

    Public Function GetCostParamCode(eddRow As DataRow, targetRow As DataRow) As String
        Dim columnName As String = "param_code"

        If TypeOf eddRow.Table Is EddTable Then
            Dim eddTable As EddTable = CType(eddRow.Table, EddTable)
            ' TAKs.sys_sample_code, when not empty, names the column to read in place of
            ' param_code. Rows whose table is not an EddTable always read param_code.
            If eddTable.TAKs.sys_sample_code.Length > 0 Then
                columnName = eddTable.TAKs.sys_sample_code
            End If
        End If

        Return eddRow(columnName).ToString
    End Function

    Public Function GetTreatmentEuid(ByVal eddRow As DataRow) As String

        ' Looks only in the package's in-memory dt_treatment rows and returns the first match's
        ' euid, or "".
        Dim rows As DataRow() = _formatDefinition.package.Tables("dt_treatment").Select(String.Format("facility_id={0} And treatment_code='{1}'", _formatDefinition.package.Connection.FacilityId, eddRow("treatment_code").ToString.Replace("'", "''")))

        If rows.Length > 0 Then
            Return rows(0)("euid").ToString
        Else
            Return ""
        End If


    End Function

    ''' <summary>
    ''' Queries the database for the treatment's euid. When none exists, it returns an id from
    ''' ReserveIds for one euid. Nothing is cached, so each call for a code not yet in the database
    ''' reserves another id.
    ''' </summary>
    Public Function GetTreatmentSystemEUID(ByVal eddRow As DataRow) As Integer
        With eddRow
            Dim ds As New DataSet
            Dim sql As String = "select euid from dt_treatment where facility_id={0} and treatment_code='{1}'"
            _formatDefinition.package.Connection.Fill(ds, "dt_treatment", New SafeSqlString(String.Format(sql, _formatDefinition.package.Connection.FacilityId, .Item("treatment_code").ToString.Replace("'", "''"))))

            If ds.Tables("dt_treatment").Rows.Count > 0 Then
                Return CInt(ds.Tables("dt_treatment").Rows(0)("euid"))
            Else
                Return _formatDefinition.package.Connection.ReserveIds("euid", _formatDefinition.package.Connection.FacilityId, 1)
            End If
        End With
    End Function

    Public Function GetCostIDDB(ByVal eddRow As DataRow) As Integer
        With eddRow
            Dim ds As New DataSet
            Dim sql As String = "select cost_id from dt_cost where facility_id={0} and object_euid={1} and cost_type='{2}' and start_date='{3}'"


            ' GetTreatmentSystemEUID runs first and may reserve a new euid for a new treatment.
            ' That new euid matches no stored cost, so a new cost_id is then reserved as well.
            _formatDefinition.package.Connection.Fill(ds, "dt_cost", New SafeSqlString(String.Format(sql, _formatDefinition.package.Connection.FacilityId, GetTreatmentSystemEUID(eddRow), .Item("cost_type").ToString.Replace("'", "''"), .Item("start_date").ToString.Replace("'", "''"))))

            If ds.Tables("dt_cost").Rows.Count > 0 Then
                Return CInt(ds.Tables("dt_cost").Rows(0)("cost_id"))
            Else
                Return _formatDefinition.package.Connection.ReserveIds("cost_id", _formatDefinition.package.Connection.FacilityId, 1)
            End If

        End With

    End Function

#End Region

#Region "Edge Update_YN"

    Private Sub UpdateEdgeUpdateYN(ByVal e As DataColumnChangeEventArgs)

        ' Marks an edited row with "Y" only when the handler is not loading, IsEdge is set and the
        ' row is not a comment. The flag must already hold a value, so a null edge_update_yn stays
        ' null. A change to edge_update_yn itself, or to the Errors or Line columns, does not
        ' count as an edit.
        If isLoading = False AndAlso IsEdge Then

            If Not _formatDefinition.IsCommentRow(e.Row) Then
                If Not e.Column.ToString.Equals("edge_update_yn") Then
                    If e.Row.IsNull("edge_update_yn") = False Then
                        If Not e.Column.ToString.Equals("Errors") AndAlso Not e.Column.ToString.Equals("Line") Then
                            e.Row("edge_update_yn") = "Y"
                        End If
                    End If

                End If
            End If
        End If
    End Sub


    Private Function UpdateYNPopulate(ByVal eddRow As DataRow)
        ' True unless the flag is "n" in any case. A null flag, "Y" or any other text all return
        ' True.
        Return eddRow.IsNull("edge_update_yn") OrElse Not eddRow("edge_update_yn").ToString.ToLower.Equals("n")
    End Function


    Private Sub CheckEquipmentLocation(ByVal sender As Object, ByVal e As DataColumnChangeEventArgs)
        ' Compares the proposed value with the current value as text, so only a real change marks
        ' the row. This works only before the value is stored. DBNull and "" both become "" and
        ' count as equal.
        If Not e.ProposedValue.ToString.Equals(e.Row.Item(e.Column).ToString) Then
            UpdateEdgeUpdateYN(e)
        End If
    End Sub

    ''' <summary>
    ''' Populate_AT_Equipment_Location and Populate_AT_Treatment_Location both defer to
    ''' UpdateYNPopulate, so only a row flagged "N" is held back.
    ''' </summary>
    Public Function Populate_AT_Equipment_Location(ByVal eddRow As DataRow) As Boolean
        Return UpdateYNPopulate(eddRow)
    End Function

    Public Function Populate_AT_Treatment_Location(ByVal eddRow As DataRow) As Boolean
        Return UpdateYNPopulate(eddRow)
    End Function

#End Region

#Region "Bounding Boxes"

    ''' <summary>
    ''' Holds latitude and longitude limits. The constructor takes them in the order LatMin, LatMax,
    ''' LongMin, LongMax.
    ''' </summary>
    Private Class BoundingBox

        Public lat_min As Double
        Public lat_max As Double
        Public long_min As Double
        Public long_max As Double

        Public Sub New(ByVal LatMin As Double, ByVal LatMax As Double, _
                             ByVal LongMin As Double, ByVal LongMax As Double)
            lat_min = LatMin
            lat_max = LatMax
            long_min = LongMin
            long_max = LongMax
        End Sub

    End Class

#End Region

End Class
