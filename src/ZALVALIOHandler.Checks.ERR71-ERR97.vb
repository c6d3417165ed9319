' Row-level validation checks for a handler built on EddCustomHandler. Each method takes the
' column-change arguments for one edited row, tests a condition across several of that row's
' columns, and then attaches or clears one EddErrors code on a named column through AddError and
' RemoveError. Because the same method both sets and clears its error, running it again after a
' relevant field changes brings the row's error state back in line with its data. Several checks
' look beyond the row: to sibling tables such as Well, WellConstruction, Location,
' VI_Outdoor_Locations and Subfacility, to reference tables in _formatDefinition.package, or to
' the database, whose hits ERR94 remembers in dbSubfacilities.
Imports EarthSoft.Common
Imports EarthSoft.Common.Data
Imports EarthSoft.EDP

Imports log4net

Partial Public Class ZALVALIOHandler
    Inherits EddCustomHandler

    ''' <summary>
    ''' Flags result_type_code with ERR101 when a TIC retention time is given for a result whose
    ''' type is not TIC, e.g. tic_retention_time 12.3 with type TRG. The comparison ignores case, so
    ''' "tic" passes. A null type or a null retention time clears the error instead of raising it.
    ''' </summary>
    Private Sub ERR71(ByVal e As System.Data.DataColumnChangeEventArgs)
        Dim row As DataRow = e.Row
        If Not row.IsNull("tic_retention_time") AndAlso Not row.IsNull("result_type_code") AndAlso row("result_type_code").ToString().ToUpperInvariant <> "TIC" Then
            AddError(e.Row, e.Row.Table.Columns("result_type_code"), EarthSoft.EDP.EddErrors.ERR101)
        Else
            RemoveError(e.Row, e.Row.Table.Columns("result_type_code"), EarthSoft.EDP.EddErrors.ERR101)
        End If

    End Sub


    ''' <summary>
    ''' Works on two kinds of row. On a Location_v5 row it checks well-type locations directly. On a
    ''' row from any other table, it finds that row's location and runs itself again against it, so
    ''' an edit elsewhere re-evaluates ERR45 on the location.
    ''' </summary>
    Friend Sub ERR72(ByVal e As System.Data.DataColumnChangeEventArgs)
        Dim row As DataRow = e.Row
        Try
            ' Read before any null test; a DBNull here gives an empty string, and the Find below
            ' is only reached when sys_loc_code is not null.
            Dim locCode As String = row("sys_loc_code").ToString
            If row.Table.TableName = "Location_v5" Then


                ' A location whose loc_type contains MW, EXWELL, IW or RW needs its sys_loc_code
                ' in both Well and WellConstruction. The match is a substring match, so "MW-DEEP"
                ' counts. Being absent from either table raises ERR45 on loc_type. Comment rows
                ' are skipped. Apostrophes are doubled so that a code like O'NEIL-1 still forms a
                ' valid Select filter.
                If Not row.IsNull("sys_loc_code") AndAlso Not IsCommentRow(e.Row) AndAlso Not row.IsNull("loc_type") AndAlso _
                    (Well.Select(String.Format("sys_loc_code='{0}'", row("sys_loc_code").ToString.Replace("'", "''"))).Length = 0 OrElse WellConstruction.Select(String.Format("sys_loc_code='{0}'", row("sys_loc_code").ToString.Replace("'", "''"))).Length = 0) AndAlso _
                    (row("loc_type").ToString.ToUpperInvariant.Contains("MW") OrElse row("loc_type").ToString.ToUpperInvariant.Contains("EXWELL") OrElse row("loc_type").ToString.ToUpperInvariant.Contains("IW") OrElse row("loc_type").ToString.ToUpperInvariant.Contains("RW")) Then
                    AddError(e.Row, e.Row.Table.Columns("loc_type"), EarthSoft.EDP.EddErrors.ERR45)
                Else
                    RemoveError(e.Row, e.Row.Table.Columns("loc_type"), EarthSoft.EDP.EddErrors.ERR45)
                End If
            Else
                ' Rows.Find matches against Location's primary key. The synthetic arguments carry
                ' the location's own row and loc_type, so the recursive call is judged by that
                ' row's table name, and it takes the Location_v5 branch when Location is that
                ' table.
                If Not row.IsNull("sys_loc_code") AndAlso Location.Rows.Find(locCode) IsNot Nothing Then
                    Dim locRow As DataRow = Location.Rows.Find(locCode)
                    ERR72(New DataColumnChangeEventArgs(locRow, Location.Columns("loc_type"), locRow("loc_type")))
                End If
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Raises ERR103 on both validator_qualifiers and lab_qualifiers when a detected or
    ''' non-detected result (detect_flag Y or N) that is marked validated carries only interpreted
    ''' qualifiers.
    ''' </summary>
    Private Sub ERR73(ByVal e As System.Data.DataColumnChangeEventArgs)
        Dim row As DataRow = e.Row
        Dim detectFlag As String = row("detect_flag").ToString.ToUpperInvariant
        If row.IsNull("validator_qualifiers") AndAlso row.IsNull("lab_qualifiers") AndAlso Not row.IsNull("interpreted_qualifiers") AndAlso (detectFlag = "Y" OrElse detectFlag = "N") Then
            Dim validated As String = row("validated_yn").ToString.ToUpperInvariant
            ' Only Y raises and only N clears. Any other validated_yn value, including null, runs
            ' neither branch, so whatever ERR103 state the row already had stays as it was.
            If validated = "Y" Then
                AddError(e.Row, e.Row.Table.Columns("validator_qualifiers"), EarthSoft.EDP.EddErrors.ERR103)
                AddError(e.Row, e.Row.Table.Columns("lab_qualifiers"), EarthSoft.EDP.EddErrors.ERR103)

            ElseIf validated = "N" Then
                RemoveError(e.Row, e.Row.Table.Columns("validator_qualifiers"), EarthSoft.EDP.EddErrors.ERR103)
                RemoveError(e.Row, e.Row.Table.Columns("lab_qualifiers"), EarthSoft.EDP.EddErrors.ERR103)
            End If
        Else
            RemoveError(e.Row, e.Row.Table.Columns("validator_qualifiers"), EarthSoft.EDP.EddErrors.ERR103)
            RemoveError(e.Row, e.Row.Table.Columns("lab_qualifiers"), EarthSoft.EDP.EddErrors.ERR103)
        End If
    End Sub

    ''' <summary>
    ''' ERR104 on interpreted_qualifiers when validated_yn is Y, validator qualifiers are given, and
    ''' both lab and interpreted qualifiers are empty. All other combinations clear it.
    ''' </summary>
    Private Sub ERR74(ByVal e As System.Data.DataColumnChangeEventArgs)
        Dim row As DataRow = e.Row
        If row("validated_yn").ToString.ToUpperInvariant = "Y" Then
            If Not row.IsNull("validator_qualifiers") AndAlso row.IsNull("lab_qualifiers") AndAlso row.IsNull("interpreted_qualifiers") Then

                AddError(e.Row, e.Row.Table.Columns("interpreted_qualifiers"), EarthSoft.EDP.EddErrors.ERR104)
            ElseIf Not row.IsNull("lab_qualifiers") AndAlso row.IsNull("validator_qualifiers") AndAlso row.IsNull("interpreted_qualifiers") Then

                RemoveError(e.Row, e.Row.Table.Columns("interpreted_qualifiers"), EarthSoft.EDP.EddErrors.ERR104)
            Else
                RemoveError(e.Row, e.Row.Table.Columns("interpreted_qualifiers"), EarthSoft.EDP.EddErrors.ERR104)
            End If
        Else
            RemoveError(e.Row, e.Row.Table.Columns("interpreted_qualifiers"), EarthSoft.EDP.EddErrors.ERR104)

        End If
    End Sub

    ''' <summary>
    ''' The depth and its unit must come as a pair. The error is placed on whichever half is missing
    ''' and removed from the other half, so only the empty field carries ERR105. When both are
    ''' present or both are empty, both are cleared.
    ''' </summary>
    Private Sub ERR75(ByVal e As System.Data.DataColumnChangeEventArgs)
        Dim row As DataRow = e.Row
        If row.IsNull("foundation_depth_unit") AndAlso Not row.IsNull("foundation_depth") Then
            RemoveError(e.Row, e.Row.Table.Columns("foundation_depth"), EarthSoft.EDP.EddErrors.ERR105)
            AddError(e.Row, e.Row.Table.Columns("foundation_depth_unit"), EarthSoft.EDP.EddErrors.ERR105)
        ElseIf row.IsNull("foundation_depth") AndAlso Not row.IsNull("foundation_depth_unit") Then
            RemoveError(e.Row, e.Row.Table.Columns("foundation_depth_unit"), EarthSoft.EDP.EddErrors.ERR105)
            AddError(e.Row, e.Row.Table.Columns("foundation_depth"), EarthSoft.EDP.EddErrors.ERR105)
        Else

            RemoveError(e.Row, e.Row.Table.Columns("foundation_depth"), EarthSoft.EDP.EddErrors.ERR105)
            RemoveError(e.Row, e.Row.Table.Columns("foundation_depth_unit"), EarthSoft.EDP.EddErrors.ERR105)
        End If
    End Sub

    ''' <summary>
    ''' One unit serves both the wall thickness and the floor thickness, so either one alone is
    ''' enough to require foundation_thickness_unit.
    ''' </summary>
    Private Sub ERR76(ByVal e As System.Data.DataColumnChangeEventArgs)
        Dim row As DataRow = e.Row
        If row.IsNull("foundation_thickness_unit") AndAlso (Not row.IsNull("foundation_wall_thickness") OrElse Not row.IsNull("foundation_floor_thickness")) Then

            AddError(e.Row, e.Row.Table.Columns("foundation_thickness_unit"), EarthSoft.EDP.EddErrors.ERR106)

        Else
            RemoveError(e.Row, e.Row.Table.Columns("foundation_thickness_unit"), EarthSoft.EDP.EddErrors.ERR106)
        End If
    End Sub

    ''' <summary>
    ''' The four alternate-coordinate fields are all-or-nothing. Each empty field is flagged when
    ''' any of the other three has a value. For example, if only alt_x_coord is given, alt_y_coord,
    ''' alt_identifier and alt_coord_type_code each get ERR107 and alt_x_coord does not. All four
    ''' empty clears every flag.
    ''' </summary>
    Private Sub ERR77(ByVal e As System.Data.DataColumnChangeEventArgs)
        Dim row As DataRow = e.Row
        If row.IsNull("alt_x_coord") AndAlso (Not row.IsNull("alt_y_coord") OrElse Not row.IsNull("alt_identifier") OrElse Not row.IsNull("alt_coord_type_code")) Then

            AddError(e.Row, e.Row.Table.Columns("alt_x_coord"), EarthSoft.EDP.EddErrors.ERR107)

        Else

            RemoveError(e.Row, e.Row.Table.Columns("alt_x_coord"), EarthSoft.EDP.EddErrors.ERR107)

        End If

        If row.IsNull("alt_y_coord") AndAlso (Not row.IsNull("alt_x_coord") OrElse Not row.IsNull("alt_identifier") OrElse Not row.IsNull("alt_coord_type_code")) Then

            AddError(e.Row, e.Row.Table.Columns("alt_y_coord"), EarthSoft.EDP.EddErrors.ERR107)

        Else

            RemoveError(e.Row, e.Row.Table.Columns("alt_y_coord"), EarthSoft.EDP.EddErrors.ERR107)
        End If

        If row.IsNull("alt_identifier") AndAlso (Not row.IsNull("alt_y_coord") OrElse Not row.IsNull("alt_x_coord") OrElse Not row.IsNull("alt_coord_type_code")) Then

            AddError(e.Row, e.Row.Table.Columns("alt_identifier"), EarthSoft.EDP.EddErrors.ERR107)

        Else

            RemoveError(e.Row, e.Row.Table.Columns("alt_identifier"), EarthSoft.EDP.EddErrors.ERR107)

        End If

        If row.IsNull("alt_coord_type_code") AndAlso (Not row.IsNull("alt_y_coord") OrElse Not row.IsNull("alt_identifier") OrElse Not row.IsNull("alt_x_coord")) Then

            AddError(e.Row, e.Row.Table.Columns("alt_coord_type_code"), EarthSoft.EDP.EddErrors.ERR107)

        Else

            RemoveError(e.Row, e.Row.Table.Columns("alt_coord_type_code"), EarthSoft.EDP.EddErrors.ERR107)

        End If
    End Sub

    ''' <summary>
    ''' Adds or clears ERR108 on sys_loc_code. The rows of VI_Outdoor_Locations are handled as
    ''' Object, so the lambda's member access and the equality test on the two sys_loc_code cells
    ''' are resolved at run time.
    ''' </summary>
    Private Sub ERR78(ByVal e As System.Data.DataColumnChangeEventArgs)
        Dim row As DataRow = e.Row

        ' An OUTDOOR location must also appear, on a row not deleted, in VI_Outdoor_Locations. A
        ' null loc_type turns into an empty string and never matches OUTDOOR.
        If Not row.IsNull("sys_loc_code") AndAlso row("loc_type").ToString.ToUpperInvariant = "OUTDOOR" AndAlso _
            VI_Outdoor_Locations.Rows.Cast(Of Object).Where(Function(dr As Object) dr.RowState <> DataRowState.Deleted AndAlso dr("sys_loc_code") = row("sys_loc_code")).Select(Function(dr As Object) dr).Count() = 0 Then
            AddError(e.Row, e.Row.Table.Columns("sys_loc_code"), EarthSoft.EDP.EddErrors.ERR108)
        Else
            RemoveError(e.Row, e.Row.Table.Columns("sys_loc_code"), EarthSoft.EDP.EddErrors.ERR108)
        End If


    End Sub

    ''' <summary>
    ''' Any building_loc_type_code other than OUTDOOR (case ignored) raises ERR109; a null value
    ''' clears it.
    ''' </summary>
    Private Sub ERR79(ByVal e As System.Data.DataColumnChangeEventArgs)
        Dim row As DataRow = e.Row
        If Not row.IsNull("building_loc_type_code") AndAlso row("building_loc_type_code").ToString.ToUpperInvariant <> "OUTDOOR" Then
            AddError(e.Row, e.Row.Table.Columns("building_loc_type_code"), EarthSoft.EDP.EddErrors.ERR109)
        Else
            RemoveError(e.Row, e.Row.Table.Columns("building_loc_type_code"), EarthSoft.EDP.EddErrors.ERR109)
        End If
    End Sub

    ''' <summary>
    ''' The matrix code is upper-cased before the Contains test, so err80MatrixCodes only matches it
    ''' if the set holds upper-case entries or compares without case. A matching matrix with no
    ''' sample_duration raises ERR110.
    ''' </summary>
    Private Sub ERR80(ByVal e As System.Data.DataColumnChangeEventArgs)
        Dim row As DataRow = e.Row
        If row.IsNull("sample_duration") AndAlso err80MatrixCodes.Contains(row("sample_matrix_code").ToString.ToUpperInvariant) Then
            AddError(e.Row, e.Row.Table.Columns("sample_duration"), EarthSoft.EDP.EddErrors.ERR110)
        Else
            RemoveError(e.Row, e.Row.Table.Columns("sample_duration"), EarthSoft.EDP.EddErrors.ERR110)
        End If
    End Sub

    ''' <summary>
    ''' A duration given without its unit raises ERR111 on sample_duration_unit; a unit given
    ''' without a duration is not flagged here.
    ''' </summary>
    Private Sub ERR81(ByVal e As System.Data.DataColumnChangeEventArgs)
        Dim row As DataRow = e.Row
        If row.IsNull("sample_duration_unit") AndAlso Not row.IsNull("sample_duration") Then
            AddError(e.Row, e.Row.Table.Columns("sample_duration_unit"), EarthSoft.EDP.EddErrors.ERR111)
        Else
            RemoveError(e.Row, e.Row.Table.Columns("sample_duration_unit"), EarthSoft.EDP.EddErrors.ERR111)
        End If
    End Sub

    ''' <summary>
    ''' When tracer_test_conducted_yn is Y (case ignored), seal_adequate_yn must be filled; any
    ''' other value, null included, clears ERR112.
    ''' </summary>
    Private Sub ERR82(ByVal e As System.Data.DataColumnChangeEventArgs)
        Dim row As DataRow = e.Row
        If row.IsNull("seal_adequate_yn") AndAlso row("tracer_test_conducted_yn").ToString.ToUpperInvariant = "Y" Then
            AddError(e.Row, e.Row.Table.Columns("seal_adequate_yn"), EarthSoft.EDP.EddErrors.ERR112)
        Else
            RemoveError(e.Row, e.Row.Table.Columns("seal_adequate_yn"), EarthSoft.EDP.EddErrors.ERR112)
        End If
    End Sub

    ''' <summary>
    ''' A PID reading given without its unit raises ERR113 on purge_pid_unit.
    ''' </summary>
    Private Sub ERR83(ByVal e As System.Data.DataColumnChangeEventArgs)
        Dim row As DataRow = e.Row
        If row.IsNull("purge_pid_unit") AndAlso Not row.IsNull("purge_pid") Then
            AddError(e.Row, e.Row.Table.Columns("purge_pid_unit"), EarthSoft.EDP.EddErrors.ERR113)
        Else
            RemoveError(e.Row, e.Row.Table.Columns("purge_pid_unit"), EarthSoft.EDP.EddErrors.ERR113)
        End If
    End Sub

    ''' <summary>
    ''' Two different units (case ignored) need a conversion row in rt_unit_conversion_factor in at
    ''' least one direction. For example, with result_unit mg/L and detection_limit_unit ug/L,
    ''' either an mg/L-to-ug/L row or a ug/L-to-mg/L row is enough. With neither, ERR130 goes on
    ''' both unit columns.
    ''' </summary>
    Private Sub ERR83a(ByVal e As System.Data.DataColumnChangeEventArgs)
        Dim row As DataRow = e.Row
        ' Exemption: a SUR or IS result reported in % or % RECOVERED is never flagged. Both parts
        ' must hold, because the OrElse keeps the check going when either part fails, so a SUR
        ' result in mg/L is still checked.
        If Not row.IsNull("result_unit") AndAlso Not row.IsNull("detection_limit_unit") AndAlso row("result_unit").ToString.ToUpperInvariant <> row("detection_limit_unit").ToString.ToUpperInvariant AndAlso _
            (Not (row("result_type_code").ToString.ToUpperInvariant = "SUR" Or row("result_type_code").ToString.ToUpperInvariant = "IS") OrElse Not (row("result_unit").ToString.ToUpperInvariant = "%" Or row("result_unit").ToString.ToUpperInvariant = "% RECOVERED")) AndAlso _
            _formatDefinition.package.Tables("rt_unit_conversion_factor").Select(String.Format("reported_unit = '{0}' and target_unit = '{1}'", row("result_unit").ToString().Replace("'", "''"), row("detection_limit_unit").ToString().Replace("'", "''"))).Length = 0 AndAlso _
            _formatDefinition.package.Tables("rt_unit_conversion_factor").Select(String.Format("reported_unit = '{0}' and target_unit = '{1}'", row("detection_limit_unit").ToString().Replace("'", "''"), row("result_unit").ToString().Replace("'", "''"))).Length = 0 Then
            AddError(e.Row, e.Row.Table.Columns("result_unit"), EarthSoft.EDP.EddErrors.ERR130)
            AddError(e.Row, e.Row.Table.Columns("detection_limit_unit"), EarthSoft.EDP.EddErrors.ERR130)
        Else
            RemoveError(e.Row, e.Row.Table.Columns("result_unit"), EarthSoft.EDP.EddErrors.ERR130)
            RemoveError(e.Row, e.Row.Table.Columns("detection_limit_unit"), EarthSoft.EDP.EddErrors.ERR130)
        End If
    End Sub

    ''' <summary>
    ''' Either vacuum gauge reading, initial or final, requires vac_gauge_unit; ERR114 is raised
    ''' otherwise.
    ''' </summary>
    Private Sub ERR84(ByVal e As System.Data.DataColumnChangeEventArgs)
        Dim row As DataRow = e.Row
        If row.IsNull("vac_gauge_unit") AndAlso (Not row.IsNull("vac_gauge_initial") OrElse Not row.IsNull("vac_gauge_final")) Then
            AddError(e.Row, e.Row.Table.Columns("vac_gauge_unit"), EarthSoft.EDP.EddErrors.ERR114)
        Else
            RemoveError(e.Row, e.Row.Table.Columns("vac_gauge_unit"), EarthSoft.EDP.EddErrors.ERR114)
        End If
    End Sub

    ''' <summary>
    ''' Samples whose sample_source is FIELD (case ignored) must name a sample_method, or they get
    ''' ERR115.
    ''' </summary>
    Private Sub ERR85(ByVal e As System.Data.DataColumnChangeEventArgs)
        Dim row As DataRow = e.Row
        If row.IsNull("sample_method") AndAlso row("sample_source").ToString.ToUpperInvariant = "FIELD" Then
            AddError(e.Row, e.Row.Table.Columns("sample_method"), EarthSoft.EDP.EddErrors.ERR115)
        Else
            RemoveError(e.Row, e.Row.Table.Columns("sample_method"), EarthSoft.EDP.EddErrors.ERR115)
        End If
    End Sub

    ''' <summary>
    ''' ERR116 on lab_qualifiers for an unvalidated result (validated_yn N) that has interpreted
    ''' qualifiers but neither lab nor validator qualifiers.
    ''' </summary>
    Private Sub ERR86(ByVal e As System.Data.DataColumnChangeEventArgs)
        Dim row As DataRow = e.Row
        If row("validated_yn").ToString.ToUpperInvariant = "N" AndAlso row.IsNull("validator_qualifiers") AndAlso Not row.IsNull("interpreted_qualifiers") AndAlso row.IsNull("lab_qualifiers") Then
            AddError(e.Row, e.Row.Table.Columns("lab_qualifiers"), EarthSoft.EDP.EddErrors.ERR116)
        Else
            RemoveError(e.Row, e.Row.Table.Columns("lab_qualifiers"), EarthSoft.EDP.EddErrors.ERR116)
        End If
    End Sub

    ''' <summary>
    ''' A water level depth is required unless dry_indicator_yn is Y. A null indicator counts as not
    ''' Y, so the depth is then required and ERR119 is raised.
    ''' </summary>
    Private Sub ERR87(ByVal e As System.Data.DataColumnChangeEventArgs)
        Dim row As DataRow = e.Row
        If row.IsNull("water_level_depth") AndAlso row("dry_indicator_yn").ToString.ToUpperInvariant <> "Y" Then
            AddError(e.Row, e.Row.Table.Columns("water_level_depth"), EarthSoft.EDP.EddErrors.ERR119)
        Else
            RemoveError(e.Row, e.Row.Table.Columns("water_level_depth"), EarthSoft.EDP.EddErrors.ERR119)
        End If
    End Sub

    ''' <summary>
    ''' For a validated result that has both lab and validator qualifiers, interpreted_qualifiers
    ''' must be filled, or ERR46 is raised.
    ''' </summary>
    Private Sub ERR88(ByVal e As System.Data.DataColumnChangeEventArgs)
        Dim row As DataRow = e.Row
        If row("validated_yn").ToString.ToUpperInvariant = "Y" AndAlso row.IsNull("interpreted_qualifiers") AndAlso Not row.IsNull("lab_qualifiers") AndAlso Not row.IsNull("validator_qualifiers") Then
            AddError(e.Row, e.Row.Table.Columns("interpreted_qualifiers"), EarthSoft.EDP.EddErrors.ERR46)
        Else
            RemoveError(e.Row, e.Row.Table.Columns("interpreted_qualifiers"), EarthSoft.EDP.EddErrors.ERR46)
        End If
    End Sub

    ''' <summary>
    ''' Validator qualifiers with neither lab nor interpreted qualifiers raise ERR102 on
    ''' validator_qualifiers, whatever validated_yn holds.
    ''' </summary>
    Private Sub ERR89(ByVal e As System.Data.DataColumnChangeEventArgs)
        Dim row As DataRow = e.Row
        If row.IsNull("interpreted_qualifiers") AndAlso row.IsNull("lab_qualifiers") AndAlso Not row.IsNull("validator_qualifiers") Then
            AddError(e.Row, e.Row.Table.Columns("validator_qualifiers"), EarthSoft.EDP.EddErrors.ERR102)
        Else
            RemoveError(e.Row, e.Row.Table.Columns("validator_qualifiers"), EarthSoft.EDP.EddErrors.ERR102)
        End If

    End Sub

    ''' <summary>
    ''' dry_indicator_yn is required unless measurement_method is NM. A null method counts as not
    ''' NM, so ERR144 is raised when the indicator is also null.
    ''' </summary>
    Private Sub ERR89WL(ByVal e As System.Data.DataColumnChangeEventArgs)
        Dim row As DataRow = e.Row
        If row.IsNull("dry_indicator_yn") AndAlso row("measurement_method").ToString.ToUpperInvariant <> "NM" Then
            AddError(e.Row, e.Row.Table.Columns("dry_indicator_yn"), EarthSoft.EDP.EddErrors.ERR144)
        Else
            RemoveError(e.Row, e.Row.Table.Columns("dry_indicator_yn"), EarthSoft.EDP.EddErrors.ERR144)
        End If
    End Sub

    ''' <summary>
    ''' An unvalidated result with lab qualifiers only must also give interpreted_qualifiers, or it
    ''' gets ERR117.
    ''' </summary>
    Private Sub ERR90(ByVal e As System.Data.DataColumnChangeEventArgs)
        Dim row As DataRow = e.Row
        If row("validated_yn").ToString.ToUpperInvariant = "N" AndAlso row.IsNull("interpreted_qualifiers") AndAlso row.IsNull("validator_qualifiers") AndAlso Not row.IsNull("lab_qualifiers") Then
            AddError(e.Row, e.Row.Table.Columns("interpreted_qualifiers"), EarthSoft.EDP.EddErrors.ERR117)
        Else
            RemoveError(e.Row, e.Row.Table.Columns("interpreted_qualifiers"), EarthSoft.EDP.EddErrors.ERR117)
        End If
    End Sub

    ''' <summary>
    ''' For a validated result with validator qualifiers, the interpreted qualifiers must equal them
    ''' without regard to case. For example, validator "J" with interpreted "UJ" raises ERR118,
    ''' while "j" against "J" passes. Every other case clears the error.
    ''' </summary>
    Private Sub ERR91(ByVal e As System.Data.DataColumnChangeEventArgs)
        Dim row As DataRow = e.Row
        If row("validated_yn").ToString.ToUpperInvariant = "Y" AndAlso (Not row.IsNull("validator_qualifiers") AndAlso row("validator_qualifiers").ToString.ToUpperInvariant <> row("interpreted_qualifiers").ToString.ToUpperInvariant) Then
            AddError(e.Row, e.Row.Table.Columns("interpreted_qualifiers"), EarthSoft.EDP.EddErrors.ERR118)
        ElseIf row("validated_yn").ToString.ToUpperInvariant = "Y" AndAlso Not row.IsNull("lab_qualifiers") AndAlso row.IsNull("validator_qualifiers") AndAlso row.IsNull("interpreted_qualifiers") Then
            RemoveError(e.Row, e.Row.Table.Columns("interpreted_qualifiers"), EarthSoft.EDP.EddErrors.ERR118)
        Else
            RemoveError(e.Row, e.Row.Table.Columns("interpreted_qualifiers"), EarthSoft.EDP.EddErrors.ERR118)
        End If
    End Sub

    ''' <summary>
    ''' For a validated result that has lab qualifiers but no validator qualifiers, interpreted
    ''' qualifiers that differ from the lab ones (case ignored) raise ERR125 on
    ''' validator_qualifiers. For example, lab "U" with interpreted "UJ" raises it, while
    ''' interpreted left empty clears it.
    ''' </summary>
    Private Sub ERR91A(ByVal e As System.Data.DataColumnChangeEventArgs)
        Dim row As DataRow = e.Row
        If row("validated_yn").ToString.ToUpperInvariant = "Y" AndAlso Not row.IsNull("lab_qualifiers") AndAlso row.IsNull("validator_qualifiers") AndAlso Not row.IsNull("interpreted_qualifiers") AndAlso row("interpreted_qualifiers").ToString.ToUpperInvariant <> row("lab_qualifiers").ToString.ToUpperInvariant Then
            AddError(e.Row, e.Row.Table.Columns("validator_qualifiers"), EarthSoft.EDP.EddErrors.ERR125)
        ElseIf row("validated_yn").ToString.ToUpperInvariant = "Y" AndAlso Not row.IsNull("lab_qualifiers") AndAlso row.IsNull("validator_qualifiers") AndAlso row.IsNull("interpreted_qualifiers") Then
            RemoveError(e.Row, e.Row.Table.Columns("validator_qualifiers"), EarthSoft.EDP.EddErrors.ERR125)
        Else
            RemoveError(e.Row, e.Row.Table.Columns("validator_qualifiers"), EarthSoft.EDP.EddErrors.ERR125)
        End If
    End Sub
    ''' <summary>
    ''' ERR120 on end_measure_date only when both dates are present, both parse, and the end is
    ''' strictly earlier than the start. Equal times pass. Text that will not parse clears the error
    ''' rather than raising it.
    ''' </summary>
    Private Sub ERR92(ByVal e As System.Data.DataColumnChangeEventArgs)
        Dim row As DataRow = e.Row
        Dim startDate As DateTime
        Dim endDate As DateTime
        ' DateTime.TryParse without a format provider reads the text under the current culture, so
        ' the same string can parse differently on machines with other regional settings.
        If Not row.IsNull("end_measure_date") AndAlso Not row.IsNull("start_measure_date") AndAlso DateTime.TryParse(row("end_measure_date").ToString, endDate) AndAlso DateTime.TryParse(row("start_measure_date").ToString, startDate) AndAlso endDate.CompareTo(startDate) < 0 Then
            AddError(e.Row, e.Row.Table.Columns("end_measure_date"), EarthSoft.EDP.EddErrors.ERR120)
        Else
            RemoveError(e.Row, e.Row.Table.Columns("end_measure_date"), EarthSoft.EDP.EddErrors.ERR120)
        End If
    End Sub

    ''' <summary>
    ''' Once depth_unit is given, start_depth and end_depth are each required and are flagged on
    ''' their own, so one missing depth gets ERR66 while the other stays clear. Without a unit, both
    ''' are cleared.
    ''' </summary>
    Private Sub ERR93(ByVal e As System.Data.DataColumnChangeEventArgs)
        Dim row As DataRow = e.Row
        If Not row.IsNull("depth_unit") Then
            If row.IsNull("start_depth") Then
                AddError(e.Row, e.Row.Table.Columns("start_depth"), EarthSoft.EDP.EddErrors.ERR66)
            Else
                RemoveError(e.Row, e.Row.Table.Columns("start_depth"), EarthSoft.EDP.EddErrors.ERR66)
            End If

            If row.IsNull("end_depth") Then
                AddError(e.Row, e.Row.Table.Columns("end_depth"), EarthSoft.EDP.EddErrors.ERR66)
            Else
                RemoveError(e.Row, e.Row.Table.Columns("end_depth"), EarthSoft.EDP.EddErrors.ERR66)
            End If
        Else
            RemoveError(e.Row, e.Row.Table.Columns("start_depth"), EarthSoft.EDP.EddErrors.ERR66)
            RemoveError(e.Row, e.Row.Table.Columns("end_depth"), EarthSoft.EDP.EddErrors.ERR66)
        End If
    End Sub

    ''' <summary>
    ''' Checks the parent subfacility in this order: the Subfacility table of this submission, then
    ''' the dbSubfacilities cache, then the database. The checks are skipped, and the error cleared,
    ''' when there is no connection.
    ''' </summary>
    Private Sub ERR94(ByVal e As System.Data.DataColumnChangeEventArgs)
        ' ERR121 covers two faults: a subfacility naming itself as its parent, and a parent that
        ' cannot be found.
        Dim row As DataRow = e.Row
        If Not row.IsNull("parent_subfacility_code") AndAlso _formatDefinition.package.Connection IsNot Nothing Then
            Dim parentSubfacilityCode As String = row("parent_subfacility_code").ToString
            ' The self-parent test ignores case and returns at once, so none of the lookups below
            ' run for that row.
            If parentSubfacilityCode.ToUpperInvariant = row("subfacility_code").ToString.ToUpperInvariant Then
                AddError(e.Row, e.Row.Table.Columns("parent_subfacility_code"), EarthSoft.EDP.EddErrors.ERR121)
                Return
            End If
            ' Rows.Find uses the Subfacility table's primary key with the code exactly as typed; a
            ' parent defined in this same submission clears the error without touching the
            ' database.
            Dim existingRow As DataRow = Subfacility.Rows.Find(parentSubfacilityCode)

            If existingRow IsNot Nothing Then
                RemoveError(e.Row, e.Row.Table.Columns("parent_subfacility_code"), EarthSoft.EDP.EddErrors.ERR121)
                Return
            End If
            ' Only codes found in the database are cached, so a code that is still missing is
            ' queried again every time the check runs.
            If dbSubfacilities.Contains(parentSubfacilityCode) Then
                RemoveError(e.Row, e.Row.Table.Columns("parent_subfacility_code"), EarthSoft.EDP.EddErrors.ERR121)
            Else
                ' The facility id from the connection is put into the SQL unquoted, and the code
                ' is quoted with its apostrophes doubled. Only a result of Nothing from
                ' ExecuteScalar raises the error.
                Dim foundCode As Object = _formatDefinition.package.Connection.ExecuteScalar(String.Format("select subfacility_code from dt_subfacility where facility_id={0} and subfacility_code='{1}'", _formatDefinition.package.Connection.FacilityId, parentSubfacilityCode.Replace("'", "''")))
                If foundCode Is Nothing Then
                    AddError(e.Row, e.Row.Table.Columns("parent_subfacility_code"), EarthSoft.EDP.EddErrors.ERR121)
                Else
                    dbSubfacilities.Add(parentSubfacilityCode)

                    RemoveError(e.Row, e.Row.Table.Columns("parent_subfacility_code"), EarthSoft.EDP.EddErrors.ERR121)
                End If
            End If
        Else
            RemoveError(e.Row, e.Row.Table.Columns("parent_subfacility_code"), EarthSoft.EDP.EddErrors.ERR121)
        End If
    End Sub

    ''' <summary>
    ''' For detected results, result_value is normally required (ERR42). When the lab qualifiers
    ''' mark co-eluting congeners, result_value must instead be empty (ERR40). Each branch sets at
    ''' most one of the two errors and clears the other, so both are never left on the column
    ''' together. Non-detects clear both.
    ''' </summary>
    Private Sub ERR95(ByVal e As System.Data.DataColumnChangeEventArgs)
        Dim row As DataRow = e.Row
        If row("detect_flag").ToString.ToUpperInvariant = "Y" Then
            Dim coEluting As Boolean = IsCoElutingCongeners(row("lab_qualifiers").ToString)
            If coEluting Then
                If row.IsNull("result_value") Then
                    RemoveError(e.Row, e.Row.Table.Columns("result_value"), EarthSoft.EDP.EddErrors.ERR42)
                    RemoveError(e.Row, e.Row.Table.Columns("result_value"), EarthSoft.EDP.EddErrors.ERR40)
                Else
                    AddError(e.Row, e.Row.Table.Columns("result_value"), EarthSoft.EDP.EddErrors.ERR40)
                    RemoveError(e.Row, e.Row.Table.Columns("result_value"), EarthSoft.EDP.EddErrors.ERR42)
                End If
            Else
                If (Not row.IsNull("result_value")) Then
                    RemoveError(e.Row, e.Row.Table.Columns("result_value"), EarthSoft.EDP.EddErrors.ERR42)
                    RemoveError(e.Row, e.Row.Table.Columns("result_value"), EarthSoft.EDP.EddErrors.ERR40)
                Else
                    AddError(e.Row, e.Row.Table.Columns("result_value"), EarthSoft.EDP.EddErrors.ERR42)
                    RemoveError(e.Row, e.Row.Table.Columns("result_value"), EarthSoft.EDP.EddErrors.ERR40)
                End If
            End If
        Else
            RemoveError(e.Row, e.Row.Table.Columns("result_value"), EarthSoft.EDP.EddErrors.ERR42)
            RemoveError(e.Row, e.Row.Table.Columns("result_value"), EarthSoft.EDP.EddErrors.ERR40)
        End If
    End Sub

    ''' <summary>
    ''' A non-detect (detect_flag N) of type TRG, TIC or SC needs reporting_detection_limit, or it
    ''' gets ERR122. A null result_type_code leaves type empty, which matches none of the three, so
    ''' such rows are cleared.
    ''' </summary>
    Friend Sub ERR96(ByVal e As System.Data.DataColumnChangeEventArgs)
        Dim type As String = String.Empty
        Dim row As DataRow = e.Row
        If Not row.IsNull("result_type_code") Then
            type = EarthSoft.Common.Utilities.String.ToUpper(row("result_type_code").ToString)
        End If
        If Not row.IsNull("detect_flag") AndAlso EarthSoft.Common.Utilities.String.ToUpper(row("detect_flag")) = "N" AndAlso (type = "TRG" OrElse type = "TIC" OrElse type = "SC") AndAlso row.IsNull("reporting_detection_limit") Then
            AddError(e.Row, e.Row.Table.Columns("reporting_detection_limit"), EarthSoft.EDP.EddErrors.ERR122)
        Else
            RemoveError(e.Row, e.Row.Table.Columns("reporting_detection_limit"), EarthSoft.EDP.EddErrors.ERR122)
        End If
    End Sub

    ''' <summary>
    ''' geoUnitColumn names the geologic-unit column to check, so the same method can validate more
    ''' than one such column against material_type with ERR124.
    ''' </summary>
    Friend Sub ERR97(ByVal e As System.Data.DataColumnChangeEventArgs, ByVal geoUnitColumn As String)
        ' During loading it returns before either adding or removing, so any ERR124 already on the
        ' column stays until the check runs again.
        If isLoading Then
            Return
        End If
        Dim row As DataRow = e.Row
        ' A missing rt_remap_detail table, or a null material_type or unit value, clears the error
        ' rather than raising it.
        If _formatDefinition.package.Tables.Contains("rt_remap_detail") AndAlso Not row.IsNull("material_type") AndAlso Not row.IsNull(geoUnitColumn) Then
            Dim materialType As String = row("material_type").ToString.ToLowerInvariant()
            ' Looks for ZALVALIO_Lithology remap rows for this column whose external_value
            ' contains the lower-cased material type and whose internal_value equals the entered
            ' unit. The regex wraps *, %, [ and ] in brackets so they match literally inside LIKE;
            ' for example, "sand%" becomes "sand[%]", giving the pattern '%sand[%]%'.
            Dim validGeoRows() As DataRow = _formatDefinition.package.Tables("rt_remap_detail").Select(String.Format("remap_code='ZALVALIO_Lithology' and external_field='{0}' and external_value like '%{1}%' and internal_value='{2}'", geoUnitColumn, System.Text.RegularExpressions.Regex.Replace(materialType.Replace("'", "''"), "[*%\[\]]", "[$0]"), row(geoUnitColumn).ToString.Replace("'", "''")))
            ' The final verdict comes from IsValidGeoCode, which gets both the candidate rows and
            ' the material type, not just whether any row matched.
            If IsValidGeoCode(validGeoRows, materialType) Then
                RemoveError(e.Row, e.Row.Table.Columns(geoUnitColumn), EarthSoft.EDP.EddErrors.ERR124)
            Else
                AddError(e.Row, e.Row.Table.Columns(geoUnitColumn), EarthSoft.EDP.EddErrors.ERR124)
            End If
        Else
            RemoveError(e.Row, e.Row.Table.Columns(geoUnitColumn), EarthSoft.EDP.EddErrors.ERR124)
        End If

    End Sub

End Class
