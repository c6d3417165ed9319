' Validates and fills in EDD rows as values are edited, through one ColumnChanged handler per data
' table (drilling, wells, field results, geology, lithology, location, subfacility, sample, soil
' gas). Each handler lowercases the changed column's name and, through a Select Case, calls the
' ERR routines or populate helpers tied to that column, left to right. Location and Subfacility
' share PopulateState, which looks the county up in the package's rt_county reference table and
' writes the matching state code. That write raises ColumnChanged again, so the shared
' skipStatePopulate flag stops PopulateState from re-entering itself.
Imports EarthSoft.EDP
Imports EarthSoft.Common

Partial Public Class ZALVALIOHandler


    Inherits EddCustomHandler

#Region "ColumnChanged Calls"

    ''' <summary>
    ''' Case labels must be lowercase to match the lowercased name, and a column with no label is
    ''' ignored.
    ''' </summary>
    Private Sub DrillActivity_ColumnChanged(sender As Object, e As DataColumnChangeEventArgs)
        Select Case e.Column.ColumnName.ToLower
            Case "diameter", "diameter_unit"
                ERR59(e)
            Case "sys_loc_code" : ERR55(e)
            Case "start_depth", "end_depth" : ERR100(e)
        End Select
    End Sub

    Private Sub ExtractionInjectionWells_ColumnChanged(sender As Object, e As DataColumnChangeEventArgs)
        Select Case e.Column.ColumnName.ToLower
            Case "end_measure_date", "start_measure_date" : ERR92(e)
            Case "sys_loc_code" : ERR55(e)
        End Select
    End Sub

    Private Sub FieldResults_ColumnChanged(sender As Object, e As DataColumnChangeEventArgs)
        Select Case e.Column.ColumnName.ToLower
            Case "chemical_name" : PopulateCasRn(e)
            Case "field_parameter" : PopulateChemicalName(e)
            ' A depth unit or bound change reruns several checks together, since each may depend
            ' on the start, end and unit values as a set.
            Case "depth_unit" : ERR31(e) : ERR93(e)
            Case "sample_matrix_code" : ERR34(e)
            Case "start_depth", "end_depth"
                ERR31(e) : ERR34(e) : ERR93(e) : ERR100(e)
            Case "sys_loc_code", "sys_sample_code" : ERR55(e)
            Case "qualifier" : VerifyQualifiers(e)
            ' The FieldResults table is passed along so ERR107 works on the table the row came
            ' from; Sample does the same with its own table.
            Case "result_date" : ERR107(e, FieldResults)
        End Select
    End Sub

    Private Sub GeologySamples_ColumnChanged(sender As Object, e As DataColumnChangeEventArgs)
        Select Case e.Column.ColumnName.ToLower
            ' ERR16 is given the value and unit columns as a pair, so editing either member
            ' rechecks the same pair.
            Case "organic_carbon", "organic_carbon_unit" : ERR16(e, "organic_carbon", "organic_carbon_unit")
            Case "k", "k_unit" : ERR16(e, "k", "k_unit")
            Case "rel_density", "density_unit" : ERR16(e, "rel_density", "density_unit")
            Case "sys_loc_code" : ERR55(e)
        End Select
    End Sub

    Private Sub Lithology_ColumnChanged(sender As Object, e As DataColumnChangeEventArgs)
        Select Case e.Column.ColumnName.ToLower
            ' For these columns ERR97 receives the edited column's own name.
            Case "major_division", "usgs_gwsi_codes", "high_level_stratum", "hydrogeologic_unit", _
                "reg_scale_strtigrphy"
                ERR97(e, e.Column.ColumnName)
            ' A material_type change reruns ERR97 for each of the five dependent columns, because
            ' any of them may now disagree.
            Case "material_type"
                ERR97(e, "hydrogeologic_unit")
                ERR97(e, "major_division")
                ERR97(e, "reg_scale_strtigrphy")
                ERR97(e, "usgs_gwsi_codes")
                ERR97(e, "high_level_stratum")
            Case "sys_loc_code" : ERR55(e)
            Case "percent_recovery" : ERR101(e)
        End Select
    End Sub

    Private Sub Location_ColumnChanged(sender As Object, e As DataColumnChangeEventArgs)
        Select Case e.Column.ColumnName.ToLower
            Case "latitude", "longitude" : ERR39(e) : ERR29(e) : ERR48(e) : ERR102(e) : ERR108(e)
            Case "alt_x_coord", "alt_y_coord", "alt_coord_type_code", "alt_identifier" : ERR05(e) : ERR108(e)
            Case "coord_sys_desc" : ERR39(e) : ERR29(e)
            Case "data_provider" : ERR54(e)
            Case "step_or_linear", "datum_collection_method_code", _
                "datum_desc", "datum_start_date" : ERR27(e)
            Case "datum_value", "datum_unit" : ERR27(e) : ERR47(e)
            Case "elev_accuracy_value", "elev_accuracy_unit" : ERR10(e) : ERR29(e) : ERR56(e)
            Case "elev_collect_method_code", "elev_datum_code" : ERR10(e) : ERR29(e)
            Case "horz_datum_code" : ERR01(e) : ERR29(e)
            ' loc_major_basin is matched but runs nothing.
            Case "loc_major_basin"
            ' ERR03 runs before PopulateState. If a state is then filled in, the state case below
            ' fires and runs ERR03 again with the new value.
            Case "county" : ERR01(e) : ERR03(e, e.Column.ColumnName, "state") : PopulateState(e)
            Case "state" : ERR03(e, "county", e.Column.ColumnName)
            Case "loc_type" : ERR40(e) : ERR72(e) : ERR152(e)
            Case "observation_date", "source_scale", "subcontractor_name_code", "horz_accuracy_value", _
                "horz_accuracy_unit", "horz_collect_method_code", "verification_code", "reference_point" : ERR29(e)
            Case "surf_elev" : ERR10(e) : ERR06A(e)
            Case "sys_loc_code" : ERR55(e) : ERR72(e)
            Case "total_depth" : ERR40(e)
            Case "parent_loc_code" : ERR240(e)
            Case "subfacility_code" : ERR193(e, Subfacility)
        End Select
    End Sub

    Private Sub PopulateState(e As DataColumnChangeEventArgs)
        If skipStatePopulate Then Return
        With e.Row
            Dim county As String = "county"
            Dim state As String = "state"
            ' Needs a non-null, non-empty county and an rt_county table in the package; otherwise
            ' the row is left as it is.
            If Not .IsNull(county) AndAlso .Item(county).ToString.Length > 0 AndAlso Me._formatDefinition.package.Tables.Contains("rt_county") Then
                Dim rtCounty As DataTable = Me._formatDefinition.package.Tables("rt_county")
                ' Single quotes are doubled so the code stays a literal in the filter expression;
                ' a code such as A'B becomes A''B.
                Dim rows() As DataRow = rtCounty.Select(String.Format("county_code='{0}'", .Item(county).ToString.Replace("'", "''")))
                ' Only the first matching row is used. With no match, state keeps its current
                ' value.
                If rows.Length > 0 Then
                    ' The flag is raised only for the assignment, so the ColumnChanged it triggers
                    ' runs PopulateState as an early return.
                    skipStatePopulate = True
                    .Item(state) = rows(0).Item("state_code")
                    skipStatePopulate = False
                End If
            End If
        End With
    End Sub

    Private Sub Subfacility_ColumnChanged(ByVal sender As Object, ByVal e As DataColumnChangeEventArgs)
        Select Case e.Column.ColumnName.ToLower
            Case "parent_subfacility_code" : ERR94(e)
            ' A subfacility county fills its state through the same lookup.
            Case "county" : PopulateState(e)
        End Select
    End Sub

    Private Sub Sample_ColumnChanged(ByVal sender As Object, ByVal e As DataColumnChangeEventArgs)
        Select Case e.Column.ColumnName.ToLower
            Case "parent_sample_code" : ERR21(e) : ERR45(e) : ERR66(e) : ERR99(e)
            ' ERR49 is the only check here that also receives the Location table.
            Case "sys_loc_code" : ERR19(e) : ERR49(e, Location) : ERR38(e) : ERR55(e) : ERR67(e)
            Case "sample_matrix_code" : ERR07(e) : ERR50(e) : ERR62(e) : ERR63(e)
            Case "sample_source" : ERR64(e) : ERR65(e) : ERR85(e)
            Case "sample_method" : ERR85(e)
            ' Sample type feeds the most checks, so changing it reruns nearly all of the parent,
            ' source and matrix rules.
            Case "sample_type_code" : ERR50(e) : ERR19(e) : ERR21(e) : ERR07(e) : ERR62(e) : _
                ERR64(e) : ERR65(e) : ERR66(e) : ERR67(e) : ERR99(e)
            Case "start_depth", "end_depth", "depth_unit" : ERR50(e) : ERR31(e) : ERR100(e)
            Case "sys_sample_code" : ERR38(e) : ERR45(e) : ERR55(e) : ERR99(e)
            Case "sample_date" : ERR107(e, Sample)
        End Select
    End Sub

    Private Sub SoilGas_ColumnChanged(sender As Object, e As DataColumnChangeEventArgs)
        Select Case e.Column.ColumnName.ToLower
            Case "sys_loc_code" : ERR55(e)
            ' The primary east/north pair shares ERR39A, and the secondary pair shares ERR39B.
            Case "east" : ERR39A(e)
            Case "north" : ERR39A(e)
            Case "secondary_east" : ERR39B(e)
            Case "secondary_north" : ERR39B(e)
        End Select
    End Sub

#End Region

End Class
