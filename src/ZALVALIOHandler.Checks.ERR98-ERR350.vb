' Validation routines for rows of an EDD, each taking the arguments of a column-change event: a
' routine reads the changed row, tests one rule, and either flags a named error on the columns
' involved through AddError or clears that same error through RemoveError, so running a check
' again after any edit keeps the flags in step with the data. Several checks look values up in
' reference tables of the format package (rt_county, rt_analyte) or in the TreatmentSystem and
' Equipment tables, doubling single quotes before building each Select filter. PopulateCasRn and
' PopulateChemicalName fill one analyte column from the other and share the skipAnalytePopulate
' flag. DRP_CrossCheck responds to row changes in the data provider table by adding or removing
' relations across the data set, with DP_HasDataRow and the lookups saved in DP_Lookup as state
' shared between calls.
Imports EarthSoft.EDP
Imports EarthSoft.Common
Imports System.Data
Imports System.Globalization
Imports System.Text.RegularExpressions
Partial Public Class ZALVALIOHandler
    Inherits EddCustomHandler

    ''' <summary>
    ''' Checks that a row's state agrees with the state listed for its county in rt_county. The
    ''' check does nothing if the reference table is absent or if either code is null.
    ''' </summary>
    Friend Sub ERR98(ByVal e As DataColumnChangeEventArgs)
        Dim row As DataRow = e.Row
        Dim columnCountyCode As String = "county"
        Dim columnStateCode As String = "state"
        Dim dtCounty As DataTable
        Dim countyRows As DataRow()

        If _formatDefinition.package.Tables.Contains("rt_county") Then
            If Not row.IsNull(columnCountyCode) AndAlso Not row.IsNull(columnStateCode) Then
                dtCounty = _formatDefinition.package.Tables("rt_county")
                ' Single quotes are doubled so that a county code such as O'Brien still forms a
                ' valid filter expression. Only the first matching county row is used.
                countyRows = dtCounty.Select(String.Format("county_code='{0}'", row(columnCountyCode).ToString().Replace("'", "''")))
                If countyRows.Length > 0 Then
                    ' For example, a county listed in rt_county under state A, on a row whose
                    ' state is B, flags the state column. If no county row matches, the existing
                    ' error state is left as it is.
                    If row.Item(columnStateCode) <> countyRows(0)("state_code") Then
                        AddError(e.Row, e.Row.Table.Columns(columnStateCode), SC.State_County_Mismatch)
                    Else
                        RemoveError(e.Row, e.Row.Table.Columns(columnStateCode), SC.State_County_Mismatch)
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Flags a sample whose code contains "DUP" but is typed as a normal sample and has no parent.
    ''' The error goes on all three columns, so the user sees it wherever they look.
    ''' </summary>
    Friend Sub ERR99(ByVal e As DataColumnChangeEventArgs)

        Dim row As DataRow = e.Row
        ' The test ignores case. "mw-1-dup" with type "n" and a null parent_sample_code is
        ' flagged, while the same row with a parent code filled in clears the error.
        If Not row.IsNull("sys_sample_code") AndAlso Not row.IsNull("sample_type_code") AndAlso row.IsNull("parent_sample_code") AndAlso row.Item("sys_sample_code").ToString.ToUpper.Contains("DUP") AndAlso row.Item("sample_type_code").ToString.ToUpper.Equals("N") Then
            AddError(e.Row, e.Row.Table.Columns("sys_sample_code"), SC.Dup_SampleType)
            AddError(e.Row, e.Row.Table.Columns("sample_type_code"), SC.Dup_SampleType)
            AddError(e.Row, e.Row.Table.Columns("parent_sample_code"), SC.Dup_SampleType)
        Else
            RemoveError(e.Row, e.Row.Table.Columns("sys_sample_code"), SC.Dup_SampleType)
            RemoveError(e.Row, e.Row.Table.Columns("sample_type_code"), SC.Dup_SampleType)
            RemoveError(e.Row, e.Row.Table.Columns("parent_sample_code"), SC.Dup_SampleType)
        End If
    End Sub


    ''' <summary>
    ''' A water-level depth is required when the well is marked as not dry.
    ''' </summary>
    Private Sub ERR90WL(ByVal e As DataColumnChangeEventArgs)
        Dim row As DataRow = e.Row
        ' A null dry_indicator_yn becomes an empty string, so it neither matches "N" nor raises
        ' the error.
        If row.IsNull("water_level_depth") AndAlso row.Item("dry_indicator_yn").ToString.ToUpperInvariant = "N" Then

            AddError(e.Row, e.Row.Table.Columns("water_level_depth"), SC.Require_Depth)
        Else
            RemoveError(e.Row, e.Row.Table.Columns("water_level_depth"), SC.Require_Depth)
        End If
    End Sub

    ''' <summary>
    ''' Works the opposite way from ERR90WL: a depth given for a well marked dry ("Y") is flagged on
    ''' the depth column.
    ''' </summary>
    Private Sub ERR91WL(ByVal e As DataColumnChangeEventArgs)
        Dim row As DataRow = e.Row
        If Not row.IsNull("water_level_depth") AndAlso row.Item("dry_indicator_yn").ToString.ToUpperInvariant = "Y" Then

            AddError(e.Row, e.Row.Table.Columns("water_level_depth"), SC.Depth_For_Nondry)
        Else
            RemoveError(e.Row, e.Row.Table.Columns("water_level_depth"), SC.Depth_For_Nondry)
        End If
    End Sub

    ''' <summary>
    ''' A dry indicator must stay empty when the measurement method is "NM". The comparison ignores
    ''' case, so "nm" also counts.
    ''' </summary>
    Private Sub ERR92WL(ByVal e As DataColumnChangeEventArgs)
        Dim row As DataRow = e.Row
        If Not row.IsNull("dry_indicator_yn") AndAlso row.Item("measurement_method").ToString.ToUpperInvariant = "NM" Then

            AddError(e.Row, e.Row.Table.Columns("dry_indicator_yn"), SC.Dry_Condition)
        Else
            RemoveError(e.Row, e.Row.Table.Columns("dry_indicator_yn"), SC.Dry_Condition)
        End If
    End Sub

    ''' <summary>
    ''' When the method is "NM", none of the seven depth, elevation, NAPL or unit columns may hold a
    ''' value. The error goes on measurement_method, not on the filled column.
    ''' </summary>
    Private Sub ERR93WL(ByVal e As DataColumnChangeEventArgs)
        Dim row As DataRow = e.Row
        ' Or evaluates every IsNull call. Any single non-null column among the seven is enough to
        ' make the group true.
        If (Not row.IsNull("water_level_depth") Or Not row.IsNull("water_level_elev") Or Not row.IsNull("corrected_depth") Or _
        Not row.IsNull("measured_depth_of_well") Or Not row.IsNull("lnapl_depth") Or Not row.IsNull("dnapl_depth") Or _
         Not row.IsNull("depth_unit")) AndAlso row.Item("measurement_method").ToString.ToUpperInvariant = "NM" Then

            AddError(e.Row, e.Row.Table.Columns("measurement_method"), SC.Depth_For_NonMeasure)
        Else
            RemoveError(e.Row, e.Row.Table.Columns("measurement_method"), SC.Depth_For_NonMeasure)
        End If
    End Sub

    ''' <summary>
    ''' A remark is required to explain an "NM" (no measurement) entry.
    ''' </summary>
    Private Sub ERR94WL(ByVal e As DataColumnChangeEventArgs)
        Dim row As DataRow = e.Row
        If row.IsNull("remark") AndAlso row.Item("measurement_method").ToString.ToUpperInvariant = "NM" Then

            AddError(e.Row, e.Row.Table.Columns("remark"), SC.Remark_For_NonMeasure)
        Else
            RemoveError(e.Row, e.Row.Table.Columns("remark"), SC.Remark_For_NonMeasure)
        End If
    End Sub

    ''' <summary>
    ''' Flags an end depth shallower than the start depth. Equal depths pass.
    ''' </summary>
    Friend Sub ERR100(ByVal e As DataColumnChangeEventArgs)
        Dim row As DataRow = e.Row
        Dim startDepth As Double
        Dim endDepth As Double
        ' With a null provider, TryParse uses the current culture's number format.
        Dim provider As IFormatProvider = Nothing
        If row("end_depth") IsNot System.DBNull.Value Then
            ' If parsing fails, the variable keeps its default of 0. For example, start "abc" and
            ' end "-1" compare as -1 < 0 and are flagged.
            Double.TryParse(CStr(row("end_depth")), NumberStyles.Any, provider, endDepth)
        End If
        If row("start_depth") IsNot System.DBNull.Value Then
            Double.TryParse(CStr(row("start_depth")), NumberStyles.Any, provider, startDepth)
        End If
        ' The test runs only when both depths are present. If either is null, any earlier error is
        ' cleared.
        If row("start_depth") IsNot System.DBNull.Value AndAlso row("end_depth") IsNot System.DBNull.Value AndAlso endDepth < startDepth Then

            AddError(e.Row, row.Table.Columns("end_depth"), SC.Depth_Top_Bot_Conflict)
        Else
            RemoveError(e.Row, row.Table.Columns("end_depth"), SC.Depth_Top_Bot_Conflict)
        End If
    End Sub

    ''' <summary>
    ''' Percent recovery above 100 is flagged. Exactly 100 passes, and so does an unparseable value,
    ''' which is read as 0.
    ''' </summary>
    Friend Sub ERR101(ByVal e As DataColumnChangeEventArgs)
        Dim row As DataRow = e.Row
        Dim percentRecovery As Double
        Dim provider As IFormatProvider = Nothing
        If row("Percent_Recovery") IsNot System.DBNull.Value Then
            Double.TryParse(CStr(row("Percent_Recovery")), NumberStyles.Any, provider, percentRecovery)
        End If
        If row("Percent_Recovery") IsNot System.DBNull.Value AndAlso percentRecovery > 100 Then

            AddError(e.Row, row.Table.Columns("Percent_Recovery"), SC.Recovery_Conflict)
        Else
            RemoveError(e.Row, row.Table.Columns("Percent_Recovery"), SC.Recovery_Conflict)
        End If
    End Sub

    ''' <summary>
    ''' Checks the decimal precision of latitude and longitude separately, each against a minimum
    ''' and a maximum error.
    ''' </summary>
    Friend Sub ERR102(ByVal e As DataColumnChangeEventArgs)
        Dim row As DataRow = e.Row
        Try
            Dim latitude As Decimal
            Dim longitude As Decimal
            Dim decimalLength As Integer = 0
            ' Both coordinates must be present and parse as Decimal in the current culture, and
            ' the row must not be a comment row. Otherwise neither coordinate's flags are touched,
            ' and they keep whatever state they had.
            If Not row.IsNull("latitude") AndAlso Not row.IsNull("longitude") AndAlso Decimal.TryParse(row.Item("latitude").ToString, latitude) AndAlso Decimal.TryParse(row.Item("longitude").ToString, longitude) AndAlso Not IsCommentRow(e.Row) Then
                If Not row.IsNull("latitude") AndAlso Decimal.TryParse(row.Item("latitude").ToString, latitude) Then
                    ' The length counted includes the decimal point, so it is one more than the
                    ' number of decimals. Example: "41.123456" gives ".123456", length 7, which
                    ' meets the minimum (above 6). Nine decimals give length 10, which exceeds the
                    ' maximum (above 9). So six to eight decimals pass. Decimal keeps trailing
                    ' zeros from the text, so "41.100000" counts as six decimals. The value is
                    ' written with a point whatever the culture, and a whole number counts as the
                    ' point alone, length 1, which is below the minimum.
                    latitude = CDec(row("Latitude").ToString) : decimalLength = (latitude.ToString(CultureInfo.InvariantCulture) & ".").Split("."c)(1).Length + 1
                    If decimalLength > 6 Then
                        RemoveError(e.Row, row.Table.Columns("Latitude"), SC.Lat_Long_Min_Precision)
                    Else
                        AddError(e.Row, row.Table.Columns("Latitude"), SC.Lat_Long_Min_Precision)
                    End If
                    If decimalLength > 9 Then

                        AddError(e.Row, row.Table.Columns("Latitude"), SC.Lat_Long_Max_Precision)
                    Else
                        RemoveError(e.Row, row.Table.Columns("Latitude"), SC.Lat_Long_Max_Precision)
                    End If
                Else
                    RemoveError(e.Row, row.Table.Columns("Latitude"), SC.Lat_Long_Min_Precision)
                    RemoveError(e.Row, row.Table.Columns("Latitude"), SC.Lat_Long_Max_Precision)
                End If

                If Not row.IsNull("longitude") AndAlso Decimal.TryParse(row.Item("longitude").ToString, longitude) Then
                    longitude = CDec(row("Longitude").ToString) : decimalLength = (longitude.ToString(CultureInfo.InvariantCulture) & ".").Split("."c)(1).Length + 1
                    If decimalLength > 6 Then
                        RemoveError(e.Row, row.Table.Columns("Longitude"), SC.Lat_Long_Min_Precision)

                    Else
                        AddError(e.Row, row.Table.Columns("Longitude"), SC.Lat_Long_Min_Precision)
                    End If
                    If decimalLength > 9 Then

                        AddError(e.Row, row.Table.Columns("Longitude"), SC.Lat_Long_Max_Precision)
                    Else
                        RemoveError(e.Row, row.Table.Columns("Longitude"), SC.Lat_Long_Max_Precision)
                    End If
                Else
                    RemoveError(e.Row, row.Table.Columns("Longitude"), SC.Lat_Long_Min_Precision)
                    RemoveError(e.Row, row.Table.Columns("Longitude"), SC.Lat_Long_Max_Precision)
                End If
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' An Active system must not have a removal date. ERR104 checks the reverse condition.
    ''' </summary>
    Friend Sub ERR103(ByVal e As DataColumnChangeEventArgs)
        Dim row As DataRow = e.Row

        ' The status comparison is case-sensitive. A DBNull date gives an empty string, so a null
        ' date counts as absent.
        If row.Item("operation_status").ToString.Equals("Active") _
            AndAlso Not String.IsNullOrEmpty(row.Item("OM_system_removal_date").ToString) Then
            AddError(e.Row, e.Row.Table.Columns("OM_system_removal_date"), SC.OM_Remove_Date)
            AddError(e.Row, e.Row.Table.Columns("operation_status"), SC.Active_Status)
        Else
            RemoveError(e.Row, e.Row.Table.Columns("OM_system_removal_date"), SC.OM_Remove_Date)
            RemoveError(e.Row, e.Row.Table.Columns("operation_status"), SC.Active_Status)
        End If
    End Sub

    ''' <summary>
    ''' A status other than exactly "Active", including a null status, which reads as an empty
    ''' string, requires a removal date.
    ''' </summary>
    Friend Sub ERR104(ByVal e As DataColumnChangeEventArgs)
        Dim row As DataRow = e.Row

        ' For a status such as "Removed" with no date, both columns are flagged with separate
        ' codes: one for the missing date and one for the status.
        If Not row.Item("operation_status").ToString.Equals("Active") _
            AndAlso String.IsNullOrEmpty(row.Item("OM_system_removal_date").ToString) Then
            AddError(e.Row, e.Row.Table.Columns("OM_system_removal_date"), SC.OM_Removal_Date_Missing)
            AddError(e.Row, e.Row.Table.Columns("operation_status"), SC.Non_Active_Status)
        Else
            RemoveError(e.Row, e.Row.Table.Columns("OM_system_removal_date"), SC.OM_Removal_Date_Missing)
            RemoveError(e.Row, e.Row.Table.Columns("operation_status"), SC.Non_Active_Status)
        End If
    End Sub

    ''' <summary>
    ''' An Active system must name a location. The same error code is placed on both columns.
    ''' </summary>
    Friend Sub ERR105(ByVal e As DataColumnChangeEventArgs)
        Dim row As DataRow = e.Row

        If row.Item("operation_status").ToString.Equals("Active") _
            AndAlso String.IsNullOrEmpty(row.Item("sys_loc_code").ToString) Then
            AddError(e.Row, e.Row.Table.Columns("sys_loc_code"), SC.Active_Requires_Location)
            AddError(e.Row, e.Row.Table.Columns("operation_status"), SC.Active_Requires_Location)
        Else
            RemoveError(e.Row, e.Row.Table.Columns("sys_loc_code"), SC.Active_Requires_Location)
            RemoveError(e.Row, e.Row.Table.Columns("operation_status"), SC.Active_Requires_Location)
        End If
    End Sub

    ''' <summary>
    ''' Works the opposite way from ERR105: a non-Active system must not name a location.
    ''' </summary>
    Friend Sub ERR106(ByVal e As DataColumnChangeEventArgs)
        Dim row As DataRow = e.Row

        If Not row.Item("operation_status").ToString.Equals("Active") _
            AndAlso Not String.IsNullOrEmpty(row.Item("sys_loc_code").ToString) Then
            AddError(e.Row, e.Row.Table.Columns("sys_loc_code"), SC.OM_Has_Location)
            AddError(e.Row, e.Row.Table.Columns("operation_status"), SC.OM_Has_Location)
        Else
            RemoveError(e.Row, e.Row.Table.Columns("sys_loc_code"), SC.OM_Has_Location)
            RemoveError(e.Row, e.Row.Table.Columns("operation_status"), SC.OM_Has_Location)
        End If
    End Sub

    ''' <summary>
    ''' Flags dates at or outside the range 1900-01-01 to 2100-12-31 in the date column of five
    ''' known tables. Any other table is left unchecked.
    ''' </summary>
    Friend Sub ERR107(ByVal e As DataColumnChangeEventArgs, ByVal eddTable As EddTable)

        ' The bounds are compared with <= and >=, so the limits themselves fail. "12/31/2100"
        ' parses to midnight, equals highdate and is flagged, while "12/30/2100 23:59" passes.
        Dim lowdate As Date = #1/1/1900#
        Dim highdate As Date = #12/31/2100#

        Dim dateColumnName As String
        Select Case eddTable.TableName

            Case VI_Sample.TableName
                dateColumnName = "sample_start_date"
            Case FieldResults.TableName
                dateColumnName = "result_date"
            Case TestResultQC.TableName
                dateColumnName = "analysis_date"
            Case VI_TestResultsQC.TableName
                dateColumnName = "analysis_date"
            Case Else
                dateColumnName = "sample_date"
        End Select

        ' Each branch parses with DateTime.TryParse in the current culture. A null or unparseable
        ' date clears the error rather than raising it.
        If (eddTable.TableName = FieldResults.TableName) Then
            Dim tmpDate As DateTime
            Dim row As DataRow = e.Row

            If Not row.IsNull("result_date") AndAlso DateTime.TryParse(row.Item("result_date").ToString, tmpDate) _
                AndAlso ((tmpDate.CompareTo(lowdate) <= 0) OrElse (tmpDate.CompareTo(highdate) >= 0)) Then
                AddError(e.Row, e.Row.Table.Columns("result_date"), SC.DateNearFail)
            Else
                RemoveError(e.Row, e.Row.Table.Columns("result_date"), SC.DateNearFail)
            End If

        ElseIf (eddTable.TableName = Sample.TableName) Then
            Dim tmpDate As DateTime
            Dim row As DataRow = e.Row

            If Not row.IsNull("sample_date") AndAlso DateTime.TryParse(row.Item("sample_date").ToString, tmpDate) _
                AndAlso ((tmpDate.CompareTo(lowdate) <= 0) OrElse (tmpDate.CompareTo(highdate) >= 0)) Then
                AddError(e.Row, e.Row.Table.Columns("sample_date"), SC.DateNearFail)
            Else
                RemoveError(e.Row, e.Row.Table.Columns("sample_date"), SC.DateNearFail)
            End If

        ElseIf (eddTable.TableName = VI_Sample.TableName) Then
            Dim tmpDate As DateTime
            Dim row As DataRow = e.Row

            If Not row.IsNull("sample_start_date") AndAlso DateTime.TryParse(row.Item("sample_start_date").ToString, tmpDate) _
                AndAlso ((tmpDate.CompareTo(lowdate) <= 0) OrElse (tmpDate.CompareTo(highdate) >= 0)) Then
                AddError(e.Row, e.Row.Table.Columns("sample_start_date"), SC.DateNearFail)
            Else
                RemoveError(e.Row, e.Row.Table.Columns("sample_start_date"), SC.DateNearFail)
            End If
        ElseIf (eddTable.TableName = TestResultQC.TableName) Then
            Dim tmpDate As DateTime
            Dim row As DataRow = e.Row

            If Not row.IsNull("analysis_date") AndAlso DateTime.TryParse(row.Item("analysis_date").ToString, tmpDate) _
                AndAlso ((tmpDate.CompareTo(lowdate) <= 0) OrElse (tmpDate.CompareTo(highdate) >= 0)) Then
                AddError(e.Row, e.Row.Table.Columns("analysis_date"), SC.DateNearFail)
            Else
                RemoveError(e.Row, e.Row.Table.Columns("analysis_date"), SC.DateNearFail)
            End If
        ElseIf (eddTable.TableName = VI_TestResultsQC.TableName) Then
            Dim tmpDate As DateTime
            Dim row As DataRow = e.Row

            If Not row.IsNull("analysis_date") AndAlso DateTime.TryParse(row.Item("analysis_date").ToString, tmpDate) _
                AndAlso ((tmpDate.CompareTo(lowdate) <= 0) OrElse (tmpDate.CompareTo(highdate) >= 0)) Then
                AddError(e.Row, e.Row.Table.Columns("analysis_date"), SC.DateNearFail)
            Else
                RemoveError(e.Row, e.Row.Table.Columns("analysis_date"), SC.DateNearFail)
            End If
        End If
    End Sub

    ''' <summary>
    ''' A treatment code must exist in TreatmentSystem. An empty code is allowed and clears the
    ''' error.
    ''' </summary>
    Friend Sub ERR350(ByVal e As DataColumnChangeEventArgs)

        ' A null code gives an empty string here, so null and blank are handled alike.
        If e.Row("treatment_code").ToString <> "" Then
            ' A lookup with no match flags the code. The quote doubling keeps the filter valid for
            ' codes that contain apostrophes.
            If TreatmentSystem.Select("treatment_code='" & e.Row("treatment_code").ToString.Replace("'", "''") & "'").Length = 0 Then
                AddError(e.Row, e.Row.Table.Columns("treatment_code"), SC.Treatment_Code_General_Error)
            Else
                RemoveError(e.Row, e.Row.Table.Columns("treatment_code"), SC.Treatment_Code_General_Error)
            End If
        Else
            RemoveError(e.Row, e.Row.Table.Columns("treatment_code"), SC.Treatment_Code_General_Error)
        End If
    End Sub

    ''' <summary>
    ''' Same pattern as ERR350, checking equipment_code against the Equipment table.
    ''' </summary>
    Friend Sub ERR340(ByVal e As DataColumnChangeEventArgs)
        If Not String.IsNullOrEmpty(e.Row("equipment_code").ToString) Then
            If Equipment.Select("equipment_code='" & e.Row("equipment_code").ToString.Replace("'", "''") & "'").Length = 0 Then
                AddError(e.Row, e.Row.Table.Columns("equipment_code"), SC.Equipment_Code_Unknown)
            Else
                RemoveError(e.Row, e.Row.Table.Columns("equipment_code"), SC.Equipment_Code_Unknown)
            End If
        Else
            RemoveError(e.Row, e.Row.Table.Columns("equipment_code"), SC.Equipment_Code_Unknown)
        End If
    End Sub
    ''' <summary>
    ''' Returns True if materialType appears among the pipe-separated external_value entries of any
    ''' of the given rows.
    ''' </summary>
    Private Function IsValidGeoCode(ByVal remapRows As DataRow(), ByVal materialType As String) As Boolean


        For Each dr As DataRow In remapRows
            ' external_value is lowercased but materialType is not, so the caller must pass it in
            ' lowercase. "sand|silt" matches "silt" but not "Silt".
            Dim materialCodes() As String = dr("external_value").ToString.ToLowerInvariant.Split(CChar("|"))
            For Each str As String In materialCodes
                If str = materialType Then Return True
            Next
        Next
        Return False
    End Function

    ''' <summary>
    ''' Tests whether a value ends in "c" or "C" followed by a number drawn from the pattern's digit
    ''' groups.
    ''' </summary>
    Private Function IsCoElutingCongeners(ByVal value As String) As Boolean
        ' The pattern is anchored only at the end, so "X-C12" matches because "12" fits
        ' 1[0-9]?[0-9]?. "C0" does not match, since no group starts with 0.
        If value.Length > 1 AndAlso Regex.IsMatch(value, "[cC]([1-9]|3[0-9]?|4[0-9]?|5[0-9]?|6[0-9]?|7[0-9]?|8[0-9]?|9[0-9]?|1[0-9]?[0-9]?|2[0-9]|20[0-8])$") Then
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Copies the cas_rn of the rt_analyte row whose chemical_name matches into this row. For
    ''' FieldResults the value goes into field_parameter instead.
    ''' </summary>
    Private Sub PopulateCasRn(ByVal e As DataColumnChangeEventArgs)

        ' While the flag is set, a write made by either populate routine is in progress, so the
        ' routine returns at once instead of looking the value up again.
        If skipAnalytePopulate Then Return
        Dim row As DataRow = e.Row
        Dim field As String
        ' FieldResults stores the analyte code in field_parameter. Every other table uses cas_rn.
        Select Case e.Row.Table.TableName
            Case FieldResults.TableName
                field = "field_parameter"
            Case Else
                field = "cas_rn"
        End Select
        'only need to do this logic if the change was to the field we are using the lookup rt_analytes table:
        If row.IsNull("chemical_name") OrElse Not _formatDefinition.package.Tables.Contains("rt_analyte") Then Return

        Dim dt As DataTable = _formatDefinition.package.Tables("rt_analyte")
        ' Only the first matching analyte row is used. If nothing matches, the row is left
        ' unchanged.
        Dim rows() As DataRow = dt.Select(String.Format("chemical_name='{0}'", row("chemical_name").ToString.Replace("'", "''")))
        If rows.Length > 0 Then
            ' Assigning to the row raises another column-change event. The flag makes both
            ' populate routines return early if that event reaches them, so the two do not keep
            ' writing back to each other.
            skipAnalytePopulate = True
            row(field) = rows(0)("cas_rn")
            skipAnalytePopulate = False
        End If
    End Sub


    ''' <summary>
    ''' The reverse of PopulateCasRn: it looks up the chemical name by the code held in cas_rn, or
    ''' in field_parameter for FieldResults.
    ''' </summary>
    Private Sub PopulateChemicalName(ByVal e As DataColumnChangeEventArgs)
        If skipAnalytePopulate Then Return
        Dim row As DataRow = e.Row
        Dim field As String
        Select Case e.Row.Table.TableName
            Case FieldResults.TableName
                field = "field_parameter"
            Case Else
                field = "cas_rn"
        End Select
        ' A null, empty or unmatched code leaves chemical_name as it is.
        If Not row.IsNull(field) AndAlso row(field).ToString.Length > 0 AndAlso _formatDefinition.package.Tables.Contains("rt_analyte") Then
            Dim dt As DataTable = _formatDefinition.package.Tables("rt_analyte")
            Dim rows() As DataRow = dt.Select(String.Format("cas_rn='{0}'", row(field).ToString.Replace("'", "''")))
            If rows.Length > 0 Then
                skipAnalytePopulate = True
                row("chemical_name") = rows(0)("chemical_name")
                skipAnalytePopulate = False
            End If
        End If
    End Sub
    ''' <summary>
    ''' A row is a comment row when the text of its first column starts with any configured comment
    ''' indicator.
    ''' </summary>
    Private Function IsCommentRow(ByVal row As DataRow) As Boolean
        Dim indicator As String
        For Each indicator In _formatDefinition.CommentIndicator
            ' String.StartsWith with a string argument compares using the current culture.
            If row(0).ToString.StartsWith(indicator) Then Return True
        Next
        Return False
    End Function

#Region " Data Provider "
	'This function checks for a child data relation to the data provider field.
	'Based on the result, the function will either add another relation, if 
	'the user adds data to the corresponding child table, or remove the 
	'relation.
	Public Sub DRP_CrossCheck(ByVal sender As Object, ByVal e As DataRowChangeEventArgs)
		' Exceptions are shown to the user through Message.Show and are not passed to the caller.
		Try
			Dim addRelation As Boolean = False

			'This section decides as to whether or not the relation should be 
			'added or removed

			If e.Row.RowState = DataRowState.Deleted OrElse e.Row.RowState = DataRowState.Detached Then
				'If it the row if it is being deleted, search the table.
				'If after the row has been removed, there is no data contained within 
				'the table, then the relation will be deleted.
				addRelation = True
				DP_HasDataRow = False

				' After a delete the whole table is rescanned, passing over deleted rows. If no
				' data row remains, the relations are removed and DP_HasDataRow goes back to False.
				For Each row As DataRow In e.Row.Table.Rows
					' RowState is tested first because reading the values of a deleted row throws.
					' AndAlso skips IsEmptyRow for such rows.
					If row.RowState <> DataRowState.Deleted AndAlso Not IsEmptyRow(row) AndAlso Not IsCommentRow(row) Then
						addRelation = False
						DP_HasDataRow = True
						Exit For
					End If
				Next

			ElseIf Not DP_HasDataRow AndAlso Not IsEmptyRow(e.Row) AndAlso Not IsCommentRow(e.Row) Then
				DP_HasDataRow = True
				addRelation = True
			End If

			' addRelation being True means the relations must be updated: added below if the
			' triggering row is live, removed if it was deleted.
			If Not addRelation Then Return		'Nothing needs to be added, so the code returns

			'This area of code adds and removes the relations based upon the 
			'conditions set above.

			For Each table As EddTable In e.Row.Table.DataSet.Tables
				' Every table in the data set is scanned, and only those with provider-type
				' columns are changed.
				Dim dpColumns As List(Of String) = GetDataProviderColumns(table)

				' The provider table itself is skipped so that it never relates to its own column.
				If (Not table.TableName.Equals(DataProvider.TableName)) AndAlso dpColumns.Count > 0 Then
					Dim errorType As EddErrors
					For Each dpColumn As String In dpColumns
						Dim relationName As String = String.Format("FK_data_provider_{0}_{1}", table.TableName, dpColumn)


						' This condition depends only on the triggering row and the provider
						' table, not on dpColumn. Every provider column of a table therefore takes
						' the same branch, and errorType ends up the same for all of them.
						If e.Row.RowState <> DataRowState.Detached AndAlso e.Row.RowState <> DataRowState.Deleted _
						 AndAlso DataProvider.Rows.Count > 0 Then
							If Not DataProvider.DataSet.Relations.Contains(relationName) Then
								Dim cols() As DataColumn = {DataProvider.Columns("data_provider")}
								Dim dpCols() As DataColumn = {table.Columns(dpColumn)}

								Dim eddrelation = New EddRelation(New DataRelation(relationName, cols, dpCols), cols, dpCols)
								table.ParentRelations.Add(eddrelation)
								DirectCast(DataProvider, EddTable).ChildRelations.Add(eddrelation)
							End If

							' The column's lookup is saved before it is set to Nothing. The
							' ContainsKey checks keep the first saved lookup, so a second pass
							' cannot overwrite it with Nothing and lose it.
							If DP_Lookup.ContainsKey(table.TableName) = False Then
								Dim dic = New Dictionary(Of String, EddLookup)
								dic.Add(dpColumn, DirectCast(table.Columns(dpColumn), EddColumn).Lookup)

								DP_Lookup.Add(table.TableName, dic)
							ElseIf DP_Lookup.ContainsKey(table.TableName) Then
								If DP_Lookup(table.TableName).ContainsKey(dpColumn) = False Then
									DP_Lookup(table.TableName).Add(dpColumn, DirectCast(table.Columns(dpColumn), EddColumn).Lookup)
								End If
							End If

							' With the relation in place, the column is validated against the data
							' provider table instead of its own lookup.
							DirectCast(table.Columns(dpColumn), EddColumn).Lookup = Nothing
							errorType = SC.DP_MISSING
						Else
							' Relations are removed by name; for table T and column
							' sampling_company_code the name is
							' "FK_data_provider_T_sampling_company_code".
							table.ParentRelations.Remove(relationName)
							DirectCast(DataProvider, EddTable).ChildRelations.Remove(relationName)

							If Not DirectCast(table.Columns(dpColumn), EddColumn).ParentRelations Is Nothing Then
								DirectCast(table.Columns(dpColumn), EddColumn).ParentRelations = Nothing
							End If

							' Restores the lookup saved when the relation was added. If none was
							' saved, the column keeps whatever it has now.
							If DP_Lookup.ContainsKey(table.TableName) = True AndAlso DP_Lookup(table.TableName).ContainsKey(dpColumn) = True Then
								DirectCast(table.Columns(dpColumn), EddColumn).Lookup = DP_Lookup(table.TableName)(dpColumn)
							End If

							errorType = SC.DataProvider
						End If
					Next
					' Clears the error type that no longer applies, DP_MISSING or DataProvider,
					' from every row of the table for its provider columns.
					removeDPErrors(table, dpColumns, errorType)
				End If
			Next

		Catch ex As Exception
			Message.Show(ex)
		End Try
	End Sub
	''' <summary>
	''' A row counts as empty when no EddColumn holds a non-null value that is non-blank after
	''' trimming. Columns of any other type are ignored, so a row without EddColumns is always
	''' empty.
	''' </summary>
	Private Function IsEmptyRow(ByVal dr As DataRow) As Boolean
		For Each column As DataColumn In dr.Table.Columns
			If TypeOf column Is EddColumn AndAlso Not dr.IsNull(column) AndAlso dr(column).ToString.Trim.Length > 0 Then
				Return False
			End If
		Next
		Return True
	End Function

	''' <summary>
	''' Collects the columns whose names match "data_provider" or "sampling_company_code" regardless
	''' of case, returning the names as written, such as "Data_Provider".
	''' </summary>
	Private Function GetDataProviderColumns(ByVal table As DataTable) As List(Of String)
		Dim dpColumns As New List(Of String)
		For Each column As DataColumn In table.Columns
			' ToLower is culture-sensitive. The names compared use only ASCII letters and
			' underscores.
			Select Case column.ColumnName.ToLower
				Case "data_provider", "sampling_company_code"
					dpColumns.Add(column.ColumnName)
			End Select
		Next
		Return dpColumns
	End Function
	''' <summary>
	''' Removes one error type from every row for each of the given columns, whether or not that row
	''' had the error.
	''' </summary>
	Private Sub removeDPErrors(ByVal table As DataTable, ByVal dpColumns As List(Of String), ByVal errorType As EddErrors)
		For Each row As DataRow In table.Rows
			For Each dpColumn As String In dpColumns
				RemoveError(row, row.Table.Columns(dpColumn), errorType)
			Next
		Next
	End Sub
#End Region
End Class
