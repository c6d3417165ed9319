''' <summary>Dependent cells checked again after a grid edit (job D5): Grid_AfterCellUpdate and the …_Refresh methods.</summary>
Public Class GridTests
    <Fact>
    Public Sub EditRechecksDependentCellsAndTheirFlagsFollow()
        Dim h As New Host()
        Dim loc As DataRow = h.Add("Location_v5", "sys_loc_code=SB-10", "coord_sys_desc=LAT LONG", "latitude=40.65", "longitude=-73.95")
        ' Edit returns the columns the handler rechecked. Here these are coord_sys_desc and
        ' longitude. A latitude of 35.1 is out of bounds, so longitude gets ERR14, and setting
        ' 40.65 again clears it.
        Assert.Equal({"coord_sys_desc", "longitude"}, h.Edit(loc, "latitude", "35.1"))
        Assert.Contains(EddErrors.ERR14, Host.Codes(loc, "longitude"))
        h.Edit(loc, "latitude", "40.65")
        Assert.DoesNotContain(EddErrors.ERR14, Host.Codes(loc, "longitude"))

        Dim sample As DataRow = h.Add("Sample_v5", "sys_sample_code=MW-10-0601", "sample_type_code=N", "sample_matrix_code=WQ")
        ' Changing the matrix to SO rechecks the three depth columns. The empty start_depth then
        ' gets DEPTH_NULL.
        Assert.Equal({"start_depth", "end_depth", "depth_unit"}, h.Edit(sample, "sample_matrix_code", "SO"))
        Assert.Contains(EddErrors.DEPTH_NULL, Host.Codes(sample, "start_depth"))
    End Sub

    <Fact>
    Public Sub SubfacilityCodeEditsRecheckParentSubfacilityCode()
        Dim h As New Host()
        Dim subfacility As DataRow = h.Add("Subfacility_v5", "subfacility_code=AOC-2", "parent_subfacility_code=AOC-1")
        Assert.Empty(Host.Codes(subfacility, "parent_subfacility_code"))
        ' A subfacility that names itself as its parent gets ERR121 on parent_subfacility_code.
        ' Editing either code rechecks that cell.
        Assert.Equal({"parent_subfacility_code"}, h.Edit(subfacility, "subfacility_code", "AOC-1"))
        Assert.Contains(EddErrors.ERR121, Host.Codes(subfacility, "parent_subfacility_code"))
        Assert.Equal({"parent_subfacility_code"}, h.Edit(subfacility, "parent_subfacility_code", "AOC-3"))
    End Sub

    <Fact>
    Public Sub VISampleStartDateEditRechecksTheDate()
        Dim h As New Host()
        Dim viSample As DataRow = h.Add("VI_Samples_v5", "sys_sample_code=MW-10-0602")
        ' An edit to the VI start date rechecks only that cell, and 1850 is flagged as out of
        ' range.
        Assert.Equal({"sample_start_date"}, h.Edit(viSample, "sample_start_date", "1850-06-01"))
        Assert.Contains(SC.DateNearFail, Host.Codes(viSample, "sample_start_date"))
    End Sub

    <Fact>
    Public Sub OutdoorCodeEditsRefreshTheVILocationsGrid()
        Dim h As New Host()
        Dim viLocations As DataTable = h.Table("VI_Locations_v5")
        Dim viLoc As DataRow = h.Add("VI_Locations_v5", "sys_loc_code=SB-10", "loc_type=OUTDOOR")
        Dim outdoor As DataRow = h.Add("VI_Outdoor_Locations_v5", "sys_loc_code=SS-01")
        ' SB-01 matches no VI location, so no grid is refreshed. Only a code held by a VI
        ' location, SB-10 here, refreshes VI_Locations_v5 and rechecks building_code.
        h.Edit(outdoor, "sys_loc_code", "SB-01")
        Assert.Empty(h.Window.RefreshedGrids)
        Assert.Equal({"building_code"}, h.Edit(outdoor, "sys_loc_code", "SB-10"))
        Assert.Equal({viLocations}, h.Window.RefreshedGrids)
        h.Window.RefreshedGrids.Clear()
        ' The other direction works the same way. The VI location's code must match an outdoor
        ' row, SB-10, before its grid is refreshed.
        h.Edit(viLoc, "sys_loc_code", "SS-01")
        Assert.Empty(h.Window.RefreshedGrids)
        h.Edit(viLoc, "sys_loc_code", "SB-10")
        Assert.Equal({viLocations}, h.Window.RefreshedGrids)
    End Sub
End Class
