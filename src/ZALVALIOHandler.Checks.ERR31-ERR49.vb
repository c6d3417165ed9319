' Validates rows as their columns change. Each check reads the row from a
' DataColumnChangeEventArgs, tests one rule across its cells, and calls AddError or RemoveError
' for a named column and EddErrors code, so running a check again after an edit clears a mark that
' no longer applies. Code lookups try in-file tables first, then package tables filtered by the
' connection's FacilityId, then a database query. Hits are stored in handler-level sets
' (dbSysLocCodes, dbSubfacilities, DbLocations, DbEquipment) so later rows with the same code skip
' the query. ERR41 keeps the last parent sample row in sampleRow between calls, and many checks
' skip rows that IsCommentRow flags.
Option Strict Off
Option Explicit On
Imports EarthSoft.EDP
Imports EarthSoft.Common.Data
Imports System.String
Imports EarthSoft.Common
Imports System.Linq

Partial Public Class ZALVALIOHandler
    Inherits EarthSoft.EDP.EddCustomHandler


    'CHECK FOR REQUIRED depth_unit INPUT WHEN start_depth OR end_depth IS INPUT
    Friend Sub ERR31(ByVal e As DataColumnChangeEventArgs)
        With e.Row
            ' Only DBNull counts as missing here. An empty string in start_depth or end_depth
            ' still counts as input and makes depth_unit required. Clearing both depths, or
            ' supplying depth_unit, removes ERR66.
            If (Not .Item("start_depth") Is DBNull.Value OrElse Not .Item("end_depth") Is DBNull.Value) AndAlso .Item("depth_unit") Is DBNull.Value Then
                AddError(e.Row, .Table.Columns("depth_unit"), EarthSoft.EDP.EddErrors.ERR66)
            Else
                RemoveError(e.Row, .Table.Columns("depth_unit"), EarthSoft.EDP.EddErrors.ERR66)
            End If
        End With
    End Sub

    'CHECK FOR REQUIRED uncertainty INPUT WHEN counting_error IS INPUT
    Friend Sub ERR32(ByVal e As DataColumnChangeEventArgs)
        With e.Row
            ' DBNull.ToString gives an empty string, so a null cell and an empty-string cell are
            ' both treated as blank. For example, counting_error "0.5" with uncertainty DBNull
            ' adds ERR66 to uncertainty.
            If (.Item("counting_error").ToString <> String.Empty) AndAlso .Item("uncertainty").ToString = String.Empty Then
                AddError(e.Row, .Table.Columns("uncertainty"), EarthSoft.EDP.EddErrors.ERR66)

            Else
                RemoveError(e.Row, .Table.Columns("uncertainty"), EarthSoft.EDP.EddErrors.ERR66)
            End If
        End With
    End Sub


    'CHECK FOR REQUIRED depth_unit INPUT WHEN corrected_elev, measured_depth_of_well, corrected_depth, dnapl_depth, lnapl_depth, water_level_depth OR water_level_elev IS INPUT
    Private Sub ERR33(ByVal e As DataColumnChangeEventArgs)
        With e.Row
            ' A present depth_unit clears ERR22 without looking at the depth fields. The error is
            ' added only when depth_unit is null and at least one of the seven depth or elevation
            ' columns holds a value.
            If .IsNull("depth_unit") Then
                If Not .IsNull("corrected_elev") OrElse Not .IsNull("measured_depth_of_well") OrElse Not .IsNull("corrected_depth") OrElse Not .IsNull("dnapl_depth") OrElse Not .IsNull("lnapl_depth") OrElse Not .IsNull("water_level_depth") OrElse Not .IsNull("water_level_elev") Then
                    AddError(e.Row, e.Row.Table.Columns("depth_unit"), EarthSoft.EDP.EddErrors.ERR22)
                Else
                    RemoveError(e.Row, e.Row.Table.Columns("depth_unit"), EarthSoft.EDP.EddErrors.ERR22)
                End If
            Else
                RemoveError(e.Row, e.Row.Table.Columns("depth_unit"), EarthSoft.EDP.EddErrors.ERR22)
            End If
        End With
    End Sub

    'CHECK FOR REQUIRED start_depth AND end_depth INPUT WHEN sample_matrix_code IS SO, WG, SS OR SE
    Private Sub ERR34(ByVal e As DataColumnChangeEventArgs)
        With e.Row
            ' The matrix code is upper-cased before matching, so "so" or "Wg" also make both
            ' depths required. Any other code, including a null one (which becomes ""), clears
            ' ERR23 on both columns.
            Select Case .Item("sample_matrix_code").ToString.ToUpper
                Case "SO", "WG", "SS", "SE"
                    If .IsNull("start_depth") Then
                        AddError(e.Row, e.Row.Table.Columns("start_depth"), EarthSoft.EDP.EddErrors.ERR23)
                    Else
                        RemoveError(e.Row, e.Row.Table.Columns("start_depth"), EarthSoft.EDP.EddErrors.ERR23)
                    End If
                    If .IsNull("end_depth") Then
                        AddError(e.Row, e.Row.Table.Columns("end_depth"), EarthSoft.EDP.EddErrors.ERR23)
                    Else
                        RemoveError(e.Row, e.Row.Table.Columns("end_depth"), EarthSoft.EDP.EddErrors.ERR23)
                    End If
                Case Else
                    RemoveError(e.Row, e.Row.Table.Columns("start_depth"), EarthSoft.EDP.EddErrors.ERR23)
                    RemoveError(e.Row, e.Row.Table.Columns("end_depth"), EarthSoft.EDP.EddErrors.ERR23)
            End Select
        End With
    End Sub

    'CHECK FOR REQUIRED depth_unit AND depth_measure_method INPUT WHEN depth_of_well IS INPUT
    Private Sub ERR35(ByVal e As DataColumnChangeEventArgs)
        With e.Row
            ' Each of the two dependent columns is marked separately. A row with depth_of_well but
            ' no depth_unit and no depth_measure_method gets ERR24 on both columns. Removing
            ' depth_of_well clears both marks.
            If Not .IsNull("depth_of_well") Then
                If .IsNull("depth_unit") Then
                    AddError(e.Row, e.Row.Table.Columns("depth_unit"), EarthSoft.EDP.EddErrors.ERR24)
                Else
                    RemoveError(e.Row, e.Row.Table.Columns("depth_unit"), EarthSoft.EDP.EddErrors.ERR24)
                End If
                If .IsNull("depth_measure_method") Then
                    AddError(e.Row, e.Row.Table.Columns("depth_measure_method"), EarthSoft.EDP.EddErrors.ERR24)
                Else
                    RemoveError(e.Row, e.Row.Table.Columns("depth_measure_method"), EarthSoft.EDP.EddErrors.ERR24)
                End If
            Else
                RemoveError(e.Row, e.Row.Table.Columns("depth_unit"), EarthSoft.EDP.EddErrors.ERR24)
                RemoveError(e.Row, e.Row.Table.Columns("depth_measure_method"), EarthSoft.EDP.EddErrors.ERR24)

            End If
        End With
    End Sub

    'CHECK THAT sys_loc_code IS A VALID sys_loc_code TO TABLE dt_location -- OR ALSO IN BOTH: CURRENT FILE -AND- db_table 
    Private Sub ERR36(ByVal e As DataColumnChangeEventArgs)
        With e.Row
            ' The location is resolved in this order: in-file VI_Locations by primary key; then,
            ' without a connection, an immediate error; otherwise the package dt_location table
            ' for the connection's facility, then the dbSysLocCodes cache, then a database query.
            If Not .IsNull("sys_loc_code") Then
                Dim sys_loc_code As String = .Item("sys_loc_code").ToString
                ' Rows.Find searches VI_Locations by its primary key, so that table must have one
                ' whose single column holds the location code.
                Dim locRow As DataRow = VI_Locations.Rows.Find(sys_loc_code)
                If locRow IsNot Nothing Then
                    RemoveError(e.Row, e.Row.Table.Columns("sys_loc_code"), EarthSoft.EDP.EddErrors.ERR25)
                    Return
                End If
                ' Without a connection, only codes present in the file's own VI_Locations table
                ' are accepted.
                If Me._formatDefinition.package.Connection Is Nothing Then
                    AddError(e.Row, e.Row.Table.Columns("sys_loc_code"), EarthSoft.EDP.EddErrors.ERR25)
                Else
                    ' Doubling each single quote keeps a code such as A'1 inside the quoted filter
                    ' literal instead of ending it early.
                    Dim dRows As DataRow() = Me._formatDefinition.package.Tables("dt_location").Select(String.Format("facility_id={0} and sys_loc_code='{1}'", Me._formatDefinition.package.Connection.FacilityId, sys_loc_code.Replace("'", "''")))

                    If dRows.Length = 0 Then
                        ' dbSysLocCodes holds codes that an earlier row already confirmed in the
                        ' database, so repeated codes are not queried again.
                        If Not Me.dbSysLocCodes.Contains(sys_loc_code) Then
                            ' A Nothing result is treated as "not found". Any returned value
                            ' confirms the code, which is then cached for later rows.
                            Dim objRet As Object = Me._formatDefinition.package.Connection.ExecuteScalar(String.Format("select sys_loc_code from dt_location where facility_id={0} and sys_loc_code='{1}'", Me._formatDefinition.package.Connection.FacilityId, sys_loc_code.Replace("'", "''")))
                            If objRet Is Nothing Then
                                AddError(e.Row, e.Row.Table.Columns("sys_loc_code"), EarthSoft.EDP.EddErrors.ERR25)

                            Else
                                Me.dbSysLocCodes.Add(sys_loc_code)
                                RemoveError(e.Row, e.Row.Table.Columns("sys_loc_code"), EarthSoft.EDP.EddErrors.ERR25)
                            End If
                        Else

                            RemoveError(e.Row, e.Row.Table.Columns("sys_loc_code"), EarthSoft.EDP.EddErrors.ERR25)
                        End If
                    Else
                        RemoveError(e.Row, e.Row.Table.Columns("sys_loc_code"), EarthSoft.EDP.EddErrors.ERR25)
                    End If
                End If

            Else
                RemoveError(e.Row, e.Row.Table.Columns("sys_loc_code"), EarthSoft.EDP.EddErrors.ERR25)
            End If
        End With
    End Sub

    'CHECK THAT building_code IS VALID BUILDING CODE
    Friend Sub ERR37(ByVal e As DataColumnChangeEventArgs)
        With e.Row
            ' Uses the same lookup chain as ERR36, but against VI_Bldg_Address and the subfacility
            ' tables. Codes confirmed in the database are cached in dbSubfacilities.
            If Not .IsNull("building_code") Then
                Dim bldg_code As String = .Item("building_code").ToString
                Dim bldgRow As DataRow = VI_Bldg_Address.Rows.Find(bldg_code)
                If bldgRow IsNot Nothing Then
                    RemoveError(e.Row, e.Row.Table.Columns("building_code"), EarthSoft.EDP.EddErrors.ERR26)
                    Return
                End If

                ' Without a connection, only building codes found in VI_Bldg_Address by primary
                ' key pass.
                If Me._formatDefinition.package.Connection Is Nothing Then
                    AddError(e.Row, e.Row.Table.Columns("building_code"), EarthSoft.EDP.EddErrors.ERR26)
                Else
                    ' The package table is matched on subfacility_code for the current facility.
                    ' Quotes in the code are doubled for the filter literal.
                    Dim dRows As DataRow() = Me._formatDefinition.package.Tables("dt_subfacility").Select(String.Format("facility_id={0} and subfacility_code='{1}'", Me._formatDefinition.package.Connection.FacilityId, bldg_code.Replace("'", "''")))

                    If dRows.Length = 0 Then
                        ' A code already in dbSubfacilities clears ERR26 without a database round
                        ' trip.
                        If Not Me.dbSubfacilities.Contains(bldg_code) Then
                            Dim objRet As Object = Me._formatDefinition.package.Connection.ExecuteScalar(String.Format("select subfacility_code from dt_subfacility where facility_id={0} and subfacility_code='{1}'", Me._formatDefinition.package.Connection.FacilityId, bldg_code.Replace("'", "''")))
                            If objRet Is Nothing Then
                                AddError(e.Row, e.Row.Table.Columns("building_code"), EarthSoft.EDP.EddErrors.ERR26)

                            Else
                                Me.dbSubfacilities.Add(bldg_code)
                                RemoveError(e.Row, e.Row.Table.Columns("building_code"), EarthSoft.EDP.EddErrors.ERR26)
                            End If
                        Else

                            RemoveError(e.Row, e.Row.Table.Columns("building_code"), EarthSoft.EDP.EddErrors.ERR26)
                        End If
                    Else
                        RemoveError(e.Row, e.Row.Table.Columns("building_code"), EarthSoft.EDP.EddErrors.ERR26)
                    End If
                End If

            Else
                RemoveError(e.Row, e.Row.Table.Columns("building_code"), EarthSoft.EDP.EddErrors.ERR26)

            End If
        End With
    End Sub

    'ERR370 replaces ERR37 for building_code in the VI file, as VI building info moved from ad_location to gn_subfacility with subfacility_type = BUILDING. Used to determine if building_code in VI_Sample links properly to gn_subfacility.subfacility_code.
    Friend Sub ERR370(ByVal e As DataColumnChangeEventArgs)
        With e.Row
            ' A blank building_code and comment rows both clear ERR236 before any lookup runs.
            If Not .IsNull("building_code") AndAlso Not IsCommentRow(e.Row) Then
                Dim bldg_code As String = .Item("building_code").ToString
                ' Subfacility is searched by its primary key. The result decides whether the
                ' method returns at once or goes on to the connection-based checks below.
                Dim bldgRow As DataRow = Subfacility.Rows.Find(bldg_code)
                If bldgRow Is Nothing Then
                    RemoveError(e.Row, e.Row.Table.Columns("building_code"), EarthSoft.EDP.EddErrors.ERR236)
                    Return
                End If

                If Me._formatDefinition.package.Connection Is Nothing Then
                    AddError(e.Row, e.Row.Table.Columns("building_code"), EarthSoft.EDP.EddErrors.ERR236)
                Else
                    ' The package filter adds subfacility_type<>'BUILDING' to the facility and
                    ' code match. Quote doubling keeps the code inside its literal.
                    Dim dRows As DataRow() = Me._formatDefinition.package.Tables("dt_subfacility").Select(String.Format("facility_id={0} and subfacility_code='{1}' and subfacility_type<>'BUILDING'", Me._formatDefinition.package.Connection.FacilityId, bldg_code.Replace("'", "''")))

                    If dRows.Length = 0 Then
                        ' A code already held in dbSubfacilities clears ERR236 without a query. A
                        ' database hit in this method is not added to that set.
                        If Not Me.dbSubfacilities.Contains(bldg_code) Then
                            Dim objRet As Object = Me._formatDefinition.package.Connection.ExecuteScalar(String.Format("select subfacility_code from dt_subfacility where facility_id={0} and subfacility_code='{1}' and subfacility_type<>'BUILDING'", Me._formatDefinition.package.Connection.FacilityId, bldg_code.Replace("'", "''")))
                            If objRet Is Nothing Then
                                AddError(e.Row, e.Row.Table.Columns("building_code"), EarthSoft.EDP.EddErrors.ERR236)
                            Else
                                RemoveError(e.Row, e.Row.Table.Columns("building_code"), EarthSoft.EDP.EddErrors.ERR236)
                            End If
                        Else
                            RemoveError(e.Row, e.Row.Table.Columns("building_code"), EarthSoft.EDP.EddErrors.ERR236)
                        End If
                    Else
                        RemoveError(e.Row, e.Row.Table.Columns("building_code"), EarthSoft.EDP.EddErrors.ERR236)
                    End If
                End If

            Else
                RemoveError(e.Row, e.Row.Table.Columns("building_code"), EarthSoft.EDP.EddErrors.ERR236)
            End If

        End With
    End Sub


    'CHECK THAT geo_sample_code (OR sys_sample_code) IS NOT THE SAME AS sys_loc_code
    Friend Sub ERR38(ByVal e As DataColumnChangeEventArgs)
        With e.Row

            ' The compared column depends on the table. GeologySamples rows use geo_sample_code,
            ' and every other table uses sys_sample_code, which is also where ERR27 is placed.
            If e.Row.Table.TableName = Me.GeologySamples.TableName Then
                ' The comparison is case-insensitive, so geo_sample_code "mw-01" against
                ' sys_loc_code "MW-01" adds ERR27. Either value being null clears it.
                If Not .IsNull("geo_sample_code") AndAlso Not .IsNull("sys_loc_code") AndAlso .Item("geo_sample_code").ToString.ToUpper = .Item("sys_loc_code").ToString.ToUpper Then
                    AddError(e.Row, e.Row.Table.Columns("geo_sample_code"), EarthSoft.EDP.EddErrors.ERR27)
                Else
                    RemoveError(e.Row, e.Row.Table.Columns("geo_sample_code"), EarthSoft.EDP.EddErrors.ERR27)
                End If
            Else

                If Not .IsNull("sys_sample_code") AndAlso Not .IsNull("sys_loc_code") AndAlso .Item("sys_sample_code").ToString.ToUpper = .Item("sys_loc_code").ToString.ToUpper Then
                    AddError(e.Row, e.Row.Table.Columns("sys_sample_code"), EarthSoft.EDP.EddErrors.ERR27)
                Else
                    RemoveError(e.Row, e.Row.Table.Columns("sys_sample_code"), EarthSoft.EDP.EddErrors.ERR27)
                End If
            End If

        End With
    End Sub

    'Verify coordinates are within the defined bounding boxes
    Friend Sub ERR39(ByVal e As DataColumnChangeEventArgs)
        With e.Row
            Dim latitude As Double
            Dim longitude As Double
            Dim outOfRange As Boolean
            ' The range test runs only when both coordinates are present and parse as numbers, the
            ' row is not a comment, and coord_sys_desc equals LAT LONG in any case. In every other
            ' case ERR14 is cleared, including for unparseable text.
            If Not (.IsNull("latitude") OrElse .IsNull("longitude")) AndAlso Not IsCommentRow(e.Row) AndAlso .Item("coord_sys_desc").ToString.ToUpper = "LAT LONG" _
                AndAlso Double.TryParse(.Item("latitude").ToString, latitude) _
                AndAlso Double.TryParse(.Item("longitude").ToString, longitude) _
                 AndAlso Not IsCommentRow(e.Row) Then
                ' Starting at True means that a 0,0 pair, or an empty CoordBounds list, ends in an
                ' error on both coordinates.
                outOfRange = True
                If Not (latitude = 0 AndAlso longitude = 0) Then
                    ' The point only needs to lie inside one box, and the bounds are inclusive.
                    ' With a box of latitude 30 to 35 and longitude -100 to -95, the point 32,-97
                    ' sets False and stops the loop. The point 36,-97 leaves True unless a later
                    ' box contains it.
                    For Each bndbox As BoundingBox In Me.CoordBounds
                        If latitude < bndbox.lat_min OrElse latitude > bndbox.lat_max OrElse longitude < bndbox.long_min OrElse longitude > bndbox.long_max Then
                            outOfRange = True
                        Else
                            outOfRange = False
                            Exit For
                        End If
                    Next
                End If

                If outOfRange Then
                    AddError(e.Row, e.Row.Table.Columns("latitude"), EarthSoft.EDP.EddErrors.ERR14)
                    AddError(e.Row, e.Row.Table.Columns("longitude"), EarthSoft.EDP.EddErrors.ERR14)
                Else
                    RemoveError(e.Row, e.Row.Table.Columns("latitude"), EarthSoft.EDP.EddErrors.ERR14)
                    RemoveError(e.Row, e.Row.Table.Columns("longitude"), EarthSoft.EDP.EddErrors.ERR14)
                End If
            Else
                RemoveError(e.Row, e.Row.Table.Columns("latitude"), EarthSoft.EDP.EddErrors.ERR14)
                RemoveError(e.Row, e.Row.Table.Columns("longitude"), EarthSoft.EDP.EddErrors.ERR14)
            End If
        End With
    End Sub

    'ERR39A checks if easting/northing coordinates are within the defined bounds.
    Friend Sub ERR39A(ByVal e As DataColumnChangeEventArgs)
        With e.Row
            Dim easting As Double
            Dim northing As Double
            Dim outOfRange As Boolean
            ' Null or unparseable east or north values clear ERR14 on both columns.
            If Not (.IsNull("east") OrElse .IsNull("north")) AndAlso Double.TryParse(.Item("east").ToString, easting) AndAlso Double.TryParse(.Item("north").ToString, northing) Then
                ' When both values are zero the loop is skipped. outOfRange keeps its default of
                ' False, so ERR14 is removed. The same happens when EastNorthCoordBoundsUTM is
                ' empty.
                If Not (easting = 0 AndAlso northing = 0) Then
                    For Each bbUTM As EastNorthBoundingBoxUTM In Me.EastNorthCoordBoundsUTM
                        If easting > bbUTM.east_min OrElse easting < bbUTM.east_max OrElse northing < bbUTM.north_min OrElse northing > bbUTM.north_max Then
                            outOfRange = True
                        Else
                            outOfRange = False
                            Exit For
                        End If
                    Next
                End If

                If outOfRange Then
                    AddError(e.Row, e.Row.Table.Columns("east"), EarthSoft.EDP.EddErrors.ERR14)
                    AddError(e.Row, e.Row.Table.Columns("north"), EarthSoft.EDP.EddErrors.ERR14)
                Else
                    RemoveError(e.Row, e.Row.Table.Columns("east"), EarthSoft.EDP.EddErrors.ERR14)
                    RemoveError(e.Row, e.Row.Table.Columns("north"), EarthSoft.EDP.EddErrors.ERR14)
                End If
            Else
                RemoveError(e.Row, e.Row.Table.Columns("east"), EarthSoft.EDP.EddErrors.ERR14)
                RemoveError(e.Row, e.Row.Table.Columns("north"), EarthSoft.EDP.EddErrors.ERR14)
            End If
        End With
    End Sub


    ''' <summary>
    ''' Applies the ERR39A bounds logic, unchanged, to secondary_east and secondary_north, checking
    ''' them against the same EastNorthCoordBoundsUTM list.
    ''' </summary>
    Friend Sub ERR39B(ByVal e As DataColumnChangeEventArgs)
        With e.Row
            Dim easting As Double
            Dim northing As Double
            Dim outOfRange As Boolean
            If Not (.IsNull("secondary_east") OrElse .IsNull("secondary_north")) AndAlso Double.TryParse(.Item("secondary_east").ToString, easting) AndAlso Double.TryParse(.Item("secondary_north").ToString, northing) Then
                If Not (easting = 0 AndAlso northing = 0) Then
                    For Each bbUTM As EastNorthBoundingBoxUTM In Me.EastNorthCoordBoundsUTM
                        If easting > bbUTM.east_min OrElse easting < bbUTM.east_max OrElse northing < bbUTM.north_min OrElse northing > bbUTM.north_max Then
                            outOfRange = True
                        Else
                            outOfRange = False
                            Exit For
                        End If
                    Next
                End If

                If outOfRange Then
                    AddError(e.Row, e.Row.Table.Columns("secondary_east"), EarthSoft.EDP.EddErrors.ERR14)
                    AddError(e.Row, e.Row.Table.Columns("secondary_north"), EarthSoft.EDP.EddErrors.ERR14)
                Else
                    RemoveError(e.Row, e.Row.Table.Columns("secondary_east"), EarthSoft.EDP.EddErrors.ERR14)
                    RemoveError(e.Row, e.Row.Table.Columns("secondary_north"), EarthSoft.EDP.EddErrors.ERR14)
                End If
            Else
                RemoveError(e.Row, e.Row.Table.Columns("secondary_east"), EarthSoft.EDP.EddErrors.ERR14)
                RemoveError(e.Row, e.Row.Table.Columns("secondary_north"), EarthSoft.EDP.EddErrors.ERR14)
            End If
        End With
    End Sub

    'CHECK THAT total_depth IS NOT BLANK IF loc_type IS ONE OF THE err40LocTypes
    Friend Sub ERR40(ByVal e As DataColumnChangeEventArgs)
        With e.Row
            ' loc_type is upper-cased before the lookup, so it can only match err40LocTypes
            ' entries stored in upper case. Comment rows never get ERR47.
            If .IsNull("total_depth") AndAlso err40LocTypes.Contains(.Item("loc_type").ToString.ToUpper) AndAlso Not IsCommentRow(e.Row) Then
                AddError(e.Row, e.Row.Table.Columns("total_depth"), EarthSoft.EDP.EddErrors.ERR47)
            Else
                RemoveError(e.Row, e.Row.Table.Columns("total_depth"), EarthSoft.EDP.EddErrors.ERR47)
            End If
        End With
    End Sub

    'CHECK THAT prep_date IS NOT EARLIER THAN THE SAMPLE DATE AND NOT LATER THAN analysis_date
    Private Sub ERR41(ByVal e As DataColumnChangeEventArgs, ByVal relation As EarthSoft.EDP.EddRelation)

        ' Returning here leaves any ERR28 already on the row as it is.
        If relation.ParentTable.Rows.Count <= 0 Then
            Return 'parent table has no rows yet, so no error yet.
        End If

        With e.Row

            Try
                ' The parent sample row is kept from the previous call and reused while the
                ' relation's parent table and sys_sample_code still match and the row is not
                ' deleted, so consecutive results of one sample need only one GetParentRow lookup.
                ' Equals takes the cell as an Object, so a null sys_sample_code never matches and
                ' forces a new lookup.
                If Me.sampleRow Is Nothing OrElse Me.sampleRow.Table IsNot relation.ParentTable OrElse Me.sampleRow.RowState = DataRowState.Deleted OrElse Me.sampleRow.RowState = DataRowState.Detached OrElse Not Me.sampleRow("sys_sample_code").ToString.Equals(.Item("sys_sample_code")) Then
                    ' With no parent sample there is no sample date to compare against, so any
                    ' ERR28 is cleared instead of added.
                    Me.sampleRow = relation.GetParentRow(e.Row)
                    If Me.sampleRow Is Nothing Then
                        RemoveError(e.Row, e.Row.Table.Columns("prep_date"), EarthSoft.EDP.EddErrors.ERR28)
                        Return
                    End If
                End If

                Dim dtColName As String
                ' VI_Sample parents store the date in sample_start_date, and every other parent
                ' table uses sample_date. Reading the wrong name would throw and be swallowed by
                ' the Catch.
                Select Case relation.ParentTable.TableName
                    Case Me.VI_Sample.TableName
                        dtColName = "sample_start_date"
                        Exit Select
                    Case Else
                        dtColName = "sample_date"
                        Exit Select
                End Select

                Dim prepDT, analysisDT, sampleDT As DateTime

                ' ERR28 is added when prep_date parses and is either later than a parsable
                ' analysis_date or earlier than the parent's parsable sample date. For example,
                ' prep one day before the sample date fails. A prep_date that is missing or
                ' unparseable clears the error.
                If Not .IsNull("prep_date") AndAlso DateTime.TryParse(.Item("prep_date").ToString, prepDT) AndAlso _
                    ((Not .IsNull("analysis_date") AndAlso DateTime.TryParse(.Item("analysis_date").ToString, analysisDT) AndAlso _
                       prepDT.CompareTo(analysisDT) > 0) OrElse
                       (Not Me.sampleRow.IsNull(dtColName) AndAlso DateTime.TryParse(Me.sampleRow.Item(dtColName).ToString, sampleDT) AndAlso _
                       prepDT.CompareTo(sampleDT) < 0)) Then

                    AddError(e.Row, e.Row.Table.Columns("prep_date"), EarthSoft.EDP.EddErrors.ERR28)

                Else
                    RemoveError(e.Row, e.Row.Table.Columns("prep_date"), EarthSoft.EDP.EddErrors.ERR28)
                End If

            Catch ex As Exception

            End Try
        End With
    End Sub

    'CHECK THAT result_value IS NOT 0 WHEN detect_flag IS Y
    Friend Sub ERR42(ByVal e As DataColumnChangeEventArgs)
        With e.Row
            ' result_value is compared as text, so only the exact string "0" triggers ERR29.
            ' Values such as "0.0" or a null cell do not.
            If .Item("detect_flag").ToString.ToUpperInvariant = "Y" AndAlso .Item("result_value").ToString = "0" Then
                AddError(e.Row, e.Row.Table.Columns("result_value"), EarthSoft.EDP.EddErrors.ERR29)
            Else
                RemoveError(e.Row, e.Row.Table.Columns("result_value"), EarthSoft.EDP.EddErrors.ERR29)

            End If
        End With
    End Sub

    'CHECK THAT abandonment_date IS INPUT WHEN well_status IS abandoned OR decommissioned
    Private Sub ERR42w(ByVal e As DataColumnChangeEventArgs)
        With e.Row
            ' well_status is lower-cased, so ABANDONED and Decommissioned also require
            ' abandonment_date. Or evaluates both sides, which is harmless for these string
            ' comparisons.
            If .IsNull("abandonment_date") AndAlso _
                (.Item("well_status").ToString.ToLowerInvariant = "abandoned" Or _
                 .Item("well_status").ToString.ToLowerInvariant = "decommissioned") _
                Then
                AddError(e.Row, e.Row.Table.Columns("abandonment_date"), EarthSoft.EDP.EddErrors.ERR132)
            Else
                RemoveError(e.Row, e.Row.Table.Columns("abandonment_date"), EarthSoft.EDP.EddErrors.ERR132)
            End If
        End With
    End Sub
    'Cannot Submit when validation level is populated and validated_yn is N.
    Friend Sub ERR43(ByVal e As DataColumnChangeEventArgs)
        With e.Row
            ' Any non-null validation_level with validated_yn "N" or "n" marks validated_yn. A
            ' null validated_yn becomes "" and does not match.
            If Not .IsNull("validation_level") AndAlso .Item("validated_yn").ToString.ToUpperInvariant = "N" Then
                AddError(e.Row, e.Row.Table.Columns("validated_yn"), EarthSoft.EDP.EddErrors.ERR30)
            Else
                RemoveError(e.Row, e.Row.Table.Columns("validated_yn"), EarthSoft.EDP.EddErrors.ERR30)

            End If
        End With
    End Sub

    'CHECK THAT ONE OF (reporting_detection_limit, method_detection_limit, quantitation_limit) IS INPUT WHEN detection_limit_unit IS INPUT
    Friend Sub ERR44(ByVal e As DataColumnChangeEventArgs)
        With e.Row
            ' At least one of the three limit columns must be non-null whenever
            ' detection_limit_unit is given. A unit with all three limits null adds ERR33 to the
            ' unit column.
            If Not .IsNull("detection_limit_unit") AndAlso _
                (.IsNull("reporting_detection_limit") AndAlso .IsNull("method_detection_limit") AndAlso .IsNull("quantitation_limit")) Then
                AddError(e.Row, e.Row.Table.Columns("detection_limit_unit"), EarthSoft.EDP.EddErrors.ERR33)
            Else
                RemoveError(e.Row, e.Row.Table.Columns("detection_limit_unit"), EarthSoft.EDP.EddErrors.ERR33)

            End If
        End With

    End Sub

    'CHECK THAT parent_sample_code IS NOT EQUIVALENT TO sys_sample_code
    Private Sub ERR45(ByVal e As DataColumnChangeEventArgs)
        With e.Row
            ' The codes are compared case-insensitively, so parent_sample_code "s-1" against
            ' sys_sample_code "S-1" adds ERR35.
            If (Not .IsNull("parent_sample_code")) AndAlso (Not .IsNull("sys_sample_code")) AndAlso .Item("sys_sample_code").ToString.ToLower = .Item("parent_sample_code").ToString.ToLower Then
                AddError(e.Row, e.Row.Table.Columns("parent_sample_code"), EarthSoft.EDP.EddErrors.ERR35)
            Else
                RemoveError(e.Row, e.Row.Table.Columns("parent_sample_code"), EarthSoft.EDP.EddErrors.ERR35)
            End If
        End With
    End Sub

    'CHECK THAT sample_method IS INPUT FOR FIELD QC SAMPLES
    Private Sub ERR46(ByVal e As DataColumnChangeEventArgs)
        With e.Row
            ' Only sample_source "FIELD", in any case, makes sample_method required. Other sources
            ' clear ERR36.
            If .IsNull("sample_method") AndAlso .Item("sample_source").ToString.ToUpperInvariant = "FIELD" Then
                AddError(e.Row, e.Row.Table.Columns("sample_method"), EarthSoft.EDP.EddErrors.ERR36)
            Else
                RemoveError(e.Row, e.Row.Table.Columns("sample_method"), EarthSoft.EDP.EddErrors.ERR36)
            End If
        End With
    End Sub

    'CHECK THAT datum_unit IS INPUT IF datum_value is not blank.
    Private Sub ERR47(ByVal e As DataColumnChangeEventArgs)
        With e.Row
            ' Comment rows are exempt, as is a row with no datum_value. Only a datum_value without
            ' a datum_unit marks datum_unit.
            If .IsNull("datum_unit") AndAlso Not .IsNull("datum_value") AndAlso Not IsCommentRow(e.Row) Then
                AddError(e.Row, e.Row.Table.Columns("datum_unit"), EarthSoft.EDP.EddErrors.ERR38)
            Else
                RemoveError(e.Row, e.Row.Table.Columns("datum_unit"), EarthSoft.EDP.EddErrors.ERR38)
            End If
        End With

    End Sub

    Friend Sub ERR48(ByVal e As DataColumnChangeEventArgs)
        Dim longitude As Double
        Dim latitude As Double
        With e.Row
            ' Both coordinates must parse to exactly zero for ERR37. A single zero coordinate or
            ' unparseable text clears the error on both columns.
            If Not .IsNull("latitude") AndAlso Not .IsNull("longitude") AndAlso Double.TryParse(.Item("latitude").ToString, latitude) AndAlso latitude = 0 _
               AndAlso Double.TryParse(.Item("longitude").ToString, longitude) AndAlso longitude = 0 AndAlso Not IsCommentRow(e.Row) Then
                AddError(e.Row, e.Row.Table.Columns("latitude"), EarthSoft.EDP.EddErrors.ERR37)
                AddError(e.Row, e.Row.Table.Columns("longitude"), EarthSoft.EDP.EddErrors.ERR37)
            Else
                RemoveError(e.Row, e.Row.Table.Columns("latitude"), EarthSoft.EDP.EddErrors.ERR37)
                RemoveError(e.Row, e.Row.Table.Columns("longitude"), EarthSoft.EDP.EddErrors.ERR37)
            End If
        End With
    End Sub

    'CHECK THAT sys_loc_code IS A VALID IN TABLE dt_location WHEN LOCATION INFO IS NOT INCLUDED IN THE DATA FILE WITH DT_LOCATIONS
    Friend Sub ERR49(ByVal e As DataColumnChangeEventArgs, ByVal parentTable As DataTable)
        With e.Row
            ' A null or empty sys_loc_code, or a comment row, clears ERR39 without any lookup.
            If Not .IsNull("sys_loc_code") AndAlso .Item("sys_loc_code").ToString.Length > 0 AndAlso Not IsCommentRow(e.Row) Then
                Dim sys_loc_code As String = .Item("sys_loc_code").ToString
                Dim found As Boolean = False
                ' DbLocations caches codes confirmed by an earlier database query. A hit here
                ' skips every other source.
                If Me.DbLocations.Contains(sys_loc_code) Then
                    found = True
                End If
                Dim dRows As DataRow()
                ' Matching rows in the in-file parent table count only when they are not comment
                ' rows. A code that appears only on a comment row still goes on to the database
                ' checks.
                If Not found AndAlso parentTable.Rows.Count > 0 Then
                    dRows = parentTable.Select(String.Format("sys_loc_code='{0}'", sys_loc_code.Replace("'", "''")))
                    For Each dRow As DataRow In dRows
                        If Not IsCommentRow(dRow) Then
                            found = True
                            Exit For
                        End If
                    Next
                End If
                ' Without a connection the result rests on the file alone. If the parent table has
                ' rows the missing code is an error, but an empty parent table clears ERR39, since
                ' the location data was not supplied in this file.
                If Not found AndAlso Me._formatDefinition.package.Connection Is Nothing Then
                    If parentTable.Rows.Count > 0 Then
                        AddError(e.Row, e.Row.Table.Columns("sys_loc_code"), EarthSoft.EDP.EddErrors.ERR39)
                    Else
                        RemoveError(e.Row, e.Row.Table.Columns("sys_loc_code"), EarthSoft.EDP.EddErrors.ERR39)
                    End If
                    Exit Sub
                End If
                ' The package dt_location table is filtered by the connection's FacilityId. It is
                ' skipped when that table holds no rows.
                If Not found AndAlso Me._formatDefinition.package.Tables("dt_location").Rows.Count > 0 Then
                    dRows = Me._formatDefinition.package.Tables("dt_location").Select(String.Format("facility_id={0} and sys_loc_code='{1}'", Me._formatDefinition.package.Connection.FacilityId, sys_loc_code.Replace("'", "''")))
                    If dRows.Length > 0 Then
                        found = True
                    End If
                End If
                If Not found Then
                    Dim ds As New DataSet
                    ' Fill loads matching rows into a new DataSet table named dt_location. Any row
                    ' returned counts as found, and the code is cached in DbLocations.
                    Me._formatDefinition.package.Connection.Fill(ds, "dt_location", New SafeSqlString(String.Format("select sys_loc_code from dt_location where facility_id={0} and sys_loc_code='{1}'", Me._formatDefinition.package.Connection.FacilityId, sys_loc_code.Replace("'", "''"))))
                    If ds.Tables("dt_location").Rows.Count > 0 Then
                        found = True
                        Me.DbLocations.Add(sys_loc_code)
                    End If
                End If
                If Not found Then
                    AddError(e.Row, e.Row.Table.Columns("sys_loc_code"), EarthSoft.EDP.EddErrors.ERR39)
                Else
                    RemoveError(e.Row, e.Row.Table.Columns("sys_loc_code"), EarthSoft.EDP.EddErrors.ERR39)
                End If

            Else
                RemoveError(e.Row, e.Row.Table.Columns("sys_loc_code"), EarthSoft.EDP.EddErrors.ERR39)

            End If
        End With
    End Sub

    'CHECK THAT equipment_code IS A VALID IN TABLE dt_equipment WHEN equipment INFO IS NOT INCLUDED IN THE DATA FILE WITH DT_EQUIPMENT
    Friend Sub ERR192(ByVal e As DataColumnChangeEventArgs, ByVal parentTable As DataTable)
        With e.Row
            ' Mirrors ERR49 for equipment_code, checking in order the DbEquipment cache,
            ' non-comment parent rows, package dt_equipment, then a database query, and reporting
            ' ERR197.
            If Not .IsNull("equipment_code") AndAlso .Item("equipment_code").ToString.Length > 0 AndAlso Not IsCommentRow(e.Row) Then
                Dim equipment_code As String = .Item("equipment_code").ToString
                Dim found As Boolean = False
                If Me.DbEquipment.Contains(equipment_code) Then
                    found = True
                End If
                Dim dRows As DataRow()
                If Not found AndAlso parentTable.Rows.Count > 0 Then
                    dRows = parentTable.Select(String.Format("equipment_code='{0}'", equipment_code.Replace("'", "''")))
                    For Each dRow As DataRow In dRows
                        If Not IsCommentRow(dRow) Then
                            found = True
                            Exit For
                        End If
                    Next
                End If
                ' Without a connection, an empty parent table clears ERR197 and a populated one
                ' marks the missing code.
                If Not found AndAlso Me._formatDefinition.package.Connection Is Nothing Then
                    If parentTable.Rows.Count > 0 Then
                        AddError(e.Row, e.Row.Table.Columns("equipment_code"), EarthSoft.EDP.EddErrors.ERR197)
                    Else
                        RemoveError(e.Row, e.Row.Table.Columns("equipment_code"), EarthSoft.EDP.EddErrors.ERR197)
                    End If
                    Exit Sub
                End If
                ' The package dt_equipment table is searched by facility and code only when it
                ' already holds rows.
                If Not found AndAlso Me._formatDefinition.package.Tables("dt_equipment").Rows.Count > 0 Then
                    dRows = Me._formatDefinition.package.Tables("dt_equipment").Select(String.Format("facility_id={0} and equipment_code='{1}'", Me._formatDefinition.package.Connection.FacilityId, equipment_code.Replace("'", "''")))
                    If dRows.Length > 0 Then
                        found = True
                    End If
                End If
                If Not found Then
                    Dim ds As New DataSet
                    ' A database hit is added to DbEquipment, so later rows with the same code are
                    ' resolved by the first check.
                    Me._formatDefinition.package.Connection.Fill(ds, "dt_equipment", New SafeSqlString(String.Format("select equipment_code from dt_equipment where facility_id={0} and equipment_code='{1}'", Me._formatDefinition.package.Connection.FacilityId, equipment_code.Replace("'", "''"))))
                    If ds.Tables("dt_equipment").Rows.Count > 0 Then
                        found = True
                        Me.DbEquipment.Add(equipment_code)
                    End If
                End If
                If Not found Then
                    AddError(e.Row, e.Row.Table.Columns("equipment_code"), EarthSoft.EDP.EddErrors.ERR197)
                Else
                    RemoveError(e.Row, e.Row.Table.Columns("equipment_code"), EarthSoft.EDP.EddErrors.ERR197)
                End If

            Else
                RemoveError(e.Row, e.Row.Table.Columns("equipment_code"), EarthSoft.EDP.EddErrors.ERR197)

            End If
        End With
    End Sub
End Class
