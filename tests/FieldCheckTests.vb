''' <summary>Job D2: each field checked as a file loads and as a cell is edited, with the fill-ins.</summary>
Public Class FieldCheckTests
    ''' <summary>Every code on the row and its cells.</summary>
    Private Shared Function AllCodes(row As DataRow) As List(Of EddErrors)
        ' Gathers the codes of every cell and of the row, removes duplicates and sorts them. A
        ' test can then compare against one sorted list, whichever cell a code sits on.
        Return row.Table.Columns.Cast(Of DataColumn).SelectMany(Function(c) Host.Codes(row, c.ColumnName)).Concat(Host.Codes(row)).Distinct.OrderBy(Function(c) c).ToList
    End Function

    <Fact>
    Public Sub StateIsFilledFromTheCounty()
        Dim h As New Host()
        ' In each of the four sections, county 003 alone fills state with NJ. When state is given
        ' before an unknown county, NY is kept.
        For Each section As String In {"Location_v5", "Subfacility_v5", "VI_Locations_v5", "VI_Bldg_Address_v5"}
            Assert.Equal("NJ", h.Add(section, "county=003")("state"))
            Assert.Equal("NY", h.Add(section, "state=NY", "county=999")("state"))
        Next
    End Sub

    <Fact>
    Public Sub CasNumberAndChemicalNameFillEachOther()
        Dim h As New Host()
        ' FieldResults_v5 keeps its CAS number in field_parameter, not cas_rn. The fill works both
        ' ways: the number gives the name, and the name gives the number.
        For Each pair As String() In {({"TestResultQC_v5", "cas_rn"}), ({"VI_TestResultsQC_v5", "cas_rn"}), ({"BasicChemistry_v5", "cas_rn"}), ({"FieldResults_v5", "field_parameter"})}
            Assert.Equal("Benzene", h.Add(pair(0), pair(1) & "=71-43-2")("chemical_name"))
            Assert.Equal("108-88-3", h.Add(pair(0), "chemical_name=Toluene")(pair(1)))
        Next
        ' A package without rt_analyte fills nothing.
        Assert.True(New Host(False).Add("TestResultQC_v5", "chemical_name=Benzene").IsNull("cas_rn"))
    End Sub

    <Fact>
    Public Sub CountyAndDatumCodeArePaddedOnlyWhileLoading()
        Dim h As New Host()
        ' While loading, county 29 becomes "029" and datum 7 becomes "007". The state is filled as
        ' NY from the padded county. A later grid edit to "8" stays unpadded.
        h.Load({"Location_v5", "sys_loc_code|county|horz_datum_code", "MW-01|29|7"})
        Dim row As DataRow = h.Table("Location_v5").Rows(0)
        Assert.Equal({"029", "NY", "007"}, {row("county"), row("state"), row("horz_datum_code")})
        h.Edit(row, "horz_datum_code", "8")
        Assert.Equal("8", row("horz_datum_code"))
    End Sub

    <Fact>
    Public Sub LithologyUnitCodesAreFilledFromTheRemapTable()
        Dim h As New Host()
        ' Rows with a known material type get their unit codes filled: "Sand" gives SANDS and
        ' "silt" gives SILTS & CLAYS. The FILL given on the second row is kept as given. Granite
        ' and "sand [90%]" get nothing.
        h.Load({"Lithology_v5", "sys_loc_code|material_type|MAJOR_DIVISION", "SB-01|Sand|", "SB-01|silty sand|FILL", "SB-01|silt|", "SB-01|granite|", "SB-01|sand [90%]|"})
        Dim units = Function(i As Integer) {"MAJOR_DIVISION", "USGS_GWSI_CODES", "HIGH_LEVEL_STRATUM"}.Select(Function(c) h.Table("Lithology_v5").Rows(i)(c).ToString).ToArray
        Assert.Equal({"SANDS", "112OTSH", "UNCONSOLIDATED"}, units(0))
        Assert.Equal({"FILL", "", "UNCONSOLIDATED"}, units(1))
        Assert.Equal({"SILTS & CLAYS", "112TILL", "UNCONSOLIDATED"}, units(2))
        Assert.Equal({"", "", ""}, units(3))
        Assert.Equal({"", "", ""}, units(4))
        ' A unit code is checked against the remap table when its material type is edited.
        h.Edit(h.Table("Lithology_v5").Rows(0), "material_type", "sand [90%]")
        Assert.Contains(EddErrors.ERR124, Host.Codes(h.Table("Lithology_v5").Rows(0), "MAJOR_DIVISION"))
    End Sub

    <Fact>
    Public Sub NewYorkBoundsCountTheirEdgesInside()
        Dim h As New Host()
        ' The edges 40 and 46 for latitude and -81 and -71 for longitude count as inside. A value
        ' one millionth past any edge flags both cells, not only the one that was edited.
        Dim row As DataRow = h.Add("Location_v5", "sys_loc_code=MW-01", "coord_sys_desc=LAT LONG", "latitude=40.000000", "longitude=-81.000000")
        Dim flags = Function() {Host.Codes(row, "latitude").Contains(EddErrors.ERR14), Host.Codes(row, "longitude").Contains(EddErrors.ERR14)}
        Assert.Equal({False, False}, flags())
        h.Edit(row, "latitude", "39.999999")
        Assert.Equal({True, True}, flags())
        h.Edit(row, "latitude", "46.000000")
        Assert.Equal({False, False}, flags())
        h.Edit(row, "longitude", "-70.999999")
        Assert.Equal({True, True}, flags())
        h.Edit(row, "longitude", "-71.000000")
        Assert.Equal({False, False}, flags())
    End Sub

    <Fact>
    Public Sub ResultValueAndUnitComeTogether()
        Dim h As New Host()
        ' Err01 lands on the missing partner. A value with no unit flags result_unit, and a unit
        ' with no value flags result_value. With neither present, nothing is flagged.
        Dim row As DataRow = h.Add("TestResultQC_v5", "result_value=5")
        Dim flags = Function() {Host.Codes(row, "result_value").Contains(EddErrors.Err01), Host.Codes(row, "result_unit").Contains(EddErrors.Err01)}
        Assert.Equal({False, True}, flags())
        h.Edit(row, "result_unit", "ug/l")
        Assert.Equal({False, False}, flags())
        h.Edit(row, "result_value", DBNull.Value)
        Assert.Equal({True, False}, flags())
        h.Edit(row, "result_unit", DBNull.Value)
        Assert.Equal({False, False}, flags())
    End Sub

    <Fact>
    Public Sub WaterLevelNotMeasuredRulesFlagAndClear()
        Dim h As New Host()
        ' NM with dry "Y" and a depth flags dry_indicator_yn, measurement_method and remark. The
        ' depth also gets Depth_For_Nondry.
        Dim row As DataRow = h.Add("WaterLevel_v5", "sys_loc_code=MW-01", "measurement_method=NM", "dry_indicator_yn=Y", "water_level_depth=5")
        Dim nmFlags = Function() {Host.Codes(row, "dry_indicator_yn").Contains(SC.Dry_Condition), Host.Codes(row, "measurement_method").Contains(SC.Depth_For_NonMeasure), Host.Codes(row, "remark").Contains(SC.Remark_For_NonMeasure)}
        Assert.Equal({True, True, True}, nmFlags())
        Assert.Contains(SC.Depth_For_Nondry, Host.Codes(row, "water_level_depth"))
        row("remark") = "well capped" ' set as the loader sets it, with no grid re-check
        Assert.Equal({True, True, False}, nmFlags())
        ' Any method other than NM clears all three NM flags together.
        h.Edit(row, "measurement_method", "TAPE")
        Assert.Equal({False, False, False}, nmFlags())
        h.Edit(row, "dry_indicator_yn", "N")
        Assert.Empty(Host.Codes(row, "water_level_depth"))
        ' With dry "N", an empty depth gets Require_Depth as its only code. A number clears it.
        h.Edit(row, "water_level_depth", DBNull.Value)
        Assert.Equal(SC.Require_Depth, Assert.Single(Host.Codes(row, "water_level_depth")))
        h.Edit(row, "water_level_depth", "12.5")
        Assert.Empty(Host.Codes(row, "water_level_depth"))
    End Sub

    <Fact>
    Public Sub CountyMustBelongToTheState()
        Dim h As New Host()
        ' County 029 fills NY during loading, so with NJ it fails its lookup. An edit to the state
        ' clears that. An edit to the county refills the state from it (003 gives NJ), so the pair
        ' stays valid.
        Dim row As DataRow = h.Add("Location_v5", "sys_loc_code=MW-01", "county=029", "state=NJ")
        Assert.Contains(EddErrors.InvalidLookup, Host.Codes(row, "county"))
        h.Edit(row, "state", "NY")
        Assert.DoesNotContain(EddErrors.InvalidLookup, Host.Codes(row, "county"))
        h.Edit(row, "county", "003")
        Assert.Equal("NJ", row("state"))
        Assert.DoesNotContain(EddErrors.InvalidLookup, Host.Codes(row, "county"))
    End Sub

    <Fact>
    Public Sub DatesOnThe1900And2100BoundsAreFlagged()
        Dim h As New Host()
        For Each pair As String() In {({"Sample_v5", "sample_date"}), ({"VI_Samples_v5", "sample_start_date"}), ({"FieldResults_v5", "result_date"}),
                                      ({"TestResultQC_v5", "analysis_date"}), ({"VI_TestResultsQC_v5", "analysis_date"})}
            ' For each date column, 1900-01-01 and 2100-12-31 are flagged, while the days just
            ' inside them are not.
            Dim row As DataRow = h.Add(pair(0), pair(1) & "=1900-01-01")
            Dim flagged = Function() Host.Codes(row, pair(1)).Contains(SC.DateNearFail)
            Assert.True(flagged(), pair(0))
            h.Edit(row, pair(1), "1900-01-02")
            Assert.False(flagged(), pair(0))
            h.Edit(row, pair(1), "2100-12-31")
            Assert.True(flagged(), pair(0))
            h.Edit(row, pair(1), "2100-12-30")
            Assert.False(flagged(), pair(0))
        Next
        ' The bounds hold in a culture that writes the day before the month.
        Dim culture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
        ' In en-GB, "2100-12-31" must still be read as year, month and day. The Finally block
        ' restores the culture so later tests on this thread are unaffected.
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-GB")
        Try
            Assert.Contains(SC.DateNearFail, Host.Codes(h.Add("Sample_v5", "sample_date=2100-12-31"), "sample_date"))
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = culture
        End Try
    End Sub

    <Fact>
    Public Sub SubfacilityCodesAreSoughtInTheFileThePackageAndTheDatabase()
        Dim h As New Host()
        ' NEW-1 is in the file's own Subfacility_v5 section, so no code is raised. AOC-9 is found
        ' nowhere and is flagged.
        h.Add("Subfacility_v5", "subfacility_code=NEW-1")
        Dim row As DataRow = h.Add("Location_v5", "sys_loc_code=MW-01", "subfacility_code=NEW-1")
        Dim flagged = Function(r As DataRow) Host.Codes(r, "subfacility_code").Contains(EddErrors.NO_SUBFACILITY_DB)
        Assert.False(flagged(row))
        h.Edit(row, "subfacility_code", "AOC-9")
        Assert.True(flagged(row))
        h.Efd.package.Tables("dt_subfacility").Rows.Add(1, "AOC-9")
        ' Adding the row to the package table does not recheck the cell. Setting the same value
        ' again makes the handler search again.
        h.Edit(row, "subfacility_code", "AOC-9")
        Assert.False(flagged(row))
        ' A code the package does not hold is asked of the database.
        h.Efd.package.Tables("dt_subfacility").Clear()
        ' BLDG-100 is in neither the file nor the cleared package table. It passes because the
        ' database built from facility.sql holds it.
        h.Edit(row, "subfacility_code", "BLDG-100")
        Assert.False(flagged(row))
        ' With no connection an unknown code is flagged only when the file has subfacilities to compare.
        Dim offline As New Host(False)
        ' This host has no connection and no subfacility rows, so AOC-9 gets no code.
        Dim lone As DataRow = offline.Add("TreatmentSystem_v5", "treatment_code=SVE-1", "subfacility_code=AOC-9")
        Assert.False(flagged(lone))
        offline.Add("Subfacility_v5", "subfacility_code=NEW-1")
        offline.Edit(lone, "subfacility_code", "AOC-8")
        Assert.True(flagged(lone))
        offline.Edit(lone, "subfacility_code", "NEW-1")
        Assert.False(flagged(lone))
    End Sub

    <Fact>
    Public Sub TreatmentCodeFoundInTheFileClearsItsFlag()
        Dim h As New Host()
        Dim component As DataRow = h.Add("TreatmentSysComponents_v5", "treatment_code=SVE-9")
        ' Until a TreatmentSystem_v5 row holds SVE-9, the component's treatment_code carries
        ' UniqueKeyViolation.
        Assert.Contains(EddErrors.UniqueKeyViolation, Host.Codes(component, "treatment_code"))
        h.Add("TreatmentSystem_v5", "treatment_code=SVE-9")
        ' Adding the system row does not recheck the component, so the same value is set again to
        ' clear the code.
        h.Edit(component, "treatment_code", "SVE-9")
        Assert.Empty(Host.Codes(component, "treatment_code"))
    End Sub

    <Fact>
    Public Sub CommentRowsAreNotChecked()
        Dim h As New Host()
        ' These fields raise many codes on one row, such as ERR37 for the zero coordinates. The
        ' "#" before the sys_loc_code MW/1 makes an otherwise equal row a comment row, so it gets
        ' no codes at all.
        Dim fields = {"loc_type=MW", "data_provider=UNK", "coord_sys_desc=LAT LONG", "latitude=0", "longitude=0", "datum_start_date=2020-01-01", "datum_value=5"}
        Dim checkedRow As DataRow = h.Add("Location_v5", {"sys_loc_code=MW/1"}.Concat(fields).ToArray)
        Assert.Equal({EddErrors.ERR14, EddErrors.ERR37, EddErrors.ERR38, EddErrors.ERR45, EddErrors.ERR47, EddErrors.INVALID_CHARACTER, EddErrors.DATA_PROVIDER_WRONG, SC.Lat_Long_Min_Precision}.OrderBy(Function(c) c), AllCodes(checkedRow))
        Assert.Empty(AllCodes(h.Add("Location_v5", {"sys_loc_code=#MW/1"}.Concat(fields).ToArray)))
    End Sub

    <Fact>
    Public Sub CoordinatePrecisionIsSixDecimalsAtLeast()
        Dim h As New Host()
        ' Six decimals is the minimum. 42.12345 with five decimals and 42 with none get
        ' Lat_Long_Min_Precision. Nine decimals on the longitude gets Lat_Long_Max_Precision
        ' instead.
        Dim row As DataRow = h.Add("Location_v5", "sys_loc_code=MW-01", "coord_sys_desc=LAT LONG", "latitude=42.12345", "longitude=-74.123456")
        Assert.Equal(SC.Lat_Long_Min_Precision, Assert.Single(Host.Codes(row, "latitude")))
        Assert.Empty(Host.Codes(row, "longitude"))
        h.Edit(row, "latitude", "42.123456")
        Assert.Empty(Host.Codes(row, "latitude"))
        h.Edit(row, "latitude", "42")
        Assert.Equal(SC.Lat_Long_Min_Precision, Assert.Single(Host.Codes(row, "latitude")))
        h.Edit(row, "longitude", "-74.123456789")
        Assert.Equal(SC.Lat_Long_Max_Precision, Assert.Single(Host.Codes(row, "longitude")))
    End Sub

    <Fact>
    Public Sub ZeroZeroCoordinatesAreFlagged()
        Dim h As New Host()
        ' "0.0" and "0" both count as zero. Moving either coordinate off zero clears ERR37 from
        ' both cells.
        Dim row As DataRow = h.Add("Location_v5", "sys_loc_code=MW-01", "latitude=0.0", "longitude=0")
        Dim flags = Function() {Host.Codes(row, "latitude").Contains(EddErrors.ERR37), Host.Codes(row, "longitude").Contains(EddErrors.ERR37)}
        Assert.Equal({True, True}, flags())
        h.Edit(row, "longitude", "-74.000001")
        Assert.Equal({False, False}, flags())
    End Sub
End Class
