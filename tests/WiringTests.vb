Imports EarthSoft.Common.Data

''' <summary>Job D1: AddDataHandlers joins the handler to the format as the host loads it.</summary>
Public Class WiringTests
    ''' <summary>
    ''' Reads one column from every row as text and sorts it, so the assertions compare sets of
    ''' codes whatever order the rows were loaded in.
    ''' </summary>
    Private Shared Function Codes(table As DataTable, column As String) As String()
        Return table.Rows.Cast(Of DataRow).Select(Function(r) r(column).ToString).OrderBy(Function(c) c).ToArray
    End Function

    <Fact>
    Public Sub WiringTheShippedSchemaLogsNoError()
        Dim appender As New log4net.Appender.MemoryAppender
        ' Captures log4net events in memory so the assertion below can scan everything logged
        ' while both hosts are built.
        log4net.Config.BasicConfigurator.Configure(appender)
        ' One host gets a package from OpenPackage and the other a package built from Nothing, so
        ' both construction paths wire the handler.
        Dim online As New Host(Host.OpenPackage()), offline As New Host(New EddPackage(Nothing))
        ' Fails on any event of level Error or higher whose logger name is the handler's full type
        ' name.
        Assert.DoesNotContain(appender.GetEvents, Function(e) e.LoggerName = GetType(ZALVALIOHandler).FullName AndAlso e.Level >= log4net.Core.Level.Error)
    End Sub

    <Fact>
    Public Sub EverySectionChecksItsFieldsAsTheyAreSet()
        Dim h As New Host()
        ' Sections whose rule on sys_sample_code / sys_loc_code is the special-character check take the default.
        Dim special As New Dictionary(Of String, String()) From {
            {"Subfacility_v5", {"parent_subfacility_code=NOPE", "ERR121"}},
            {"TreatmentSystem_v5", {"subfacility_code=NOPE", "NO_SUBFACILITY_DB"}},
            {"VI_Bldg_Address_v5", {"subfacility_code=NOPE", "NO_SUBFACILITY_DB"}},
            {"TreatmentSysComponents_v5", {"treatment_code=NOPE", "UniqueKeyViolation"}},
            {"TreatmentSysLocations_v5", {"treatment_code=NOPE", "UniqueKeyViolation"}},
            {"TreatmentFlowVolume_v5", {"treatment_code=NOPE", "UniqueKeyViolation"}},
            {"TreatmentCost_v5", {"treatment_code=NOPE", "UniqueKeyViolation"}},
            {"CostUnitBreakdown_v5", {"treatment_code=NOPE", "UniqueKeyViolation"}},
            {"Equipment_v5", {"sys_loc_code=NOPE", "ERR39"}},
            {"EquipmentParameter_v5", {"equipment_code=NOPE", "ERR197"}},
            {"EquipmentLocations_v5", {"equipment_code=NOPE", "ERR197"}},
            {"VI_Building_Inspection_v5", {"foundation_depth=1", "ERR105"}},
            {"BasicLocations_v5", {"surf_elev=9999", "Err176"}}}
        ' Each special entry gives a field assignment and the name of the error it must raise;
        ' every other section gets the default invalid-character probe built below.
        Dim unchecked As New List(Of String)
        For Each table As DataTable In h.Efd.Tables
            ' DataProvider_v5 is skipped here and is tested after the loop.
            If table.TableName = "DataProvider_v5" Then Continue For
            Dim check() As String = Nothing
            If Not special.TryGetValue(table.TableName, check) Then
                ' The default probe puts a value containing a slash into sys_sample_code, or into
                ' sys_loc_code when the section lacks that column, and expects INVALID_CHARACTER.
                check = {If(table.Columns.Contains("sys_sample_code"), "sys_sample_code", "sys_loc_code") & "=A/B", "INVALID_CHARACTER"}
            End If
            Dim row As DataRow = h.Add(table.TableName, check(0))
            ' Enum.Parse throws on a name that is not an EddErrors member, so a misspelt
            ' expectation fails the test.
            Dim code As EddErrors = CType([Enum].Parse(GetType(EddErrors), check(1)), EddErrors)
            ' A section passes if any column of the new row carries the code, not only the column
            ' that was set; failures are collected so one run lists every unchecked section.
            If Not row.Table.Columns.Cast(Of DataColumn).Any(Function(c) Host.Codes(row, c.ColumnName).Contains(code)) Then unchecked.Add(table.TableName)
        Next
        Assert.Empty(unchecked)
        ' DataProvider has no field checks: its first data row links the sections' data_provider columns to it.
        h.Add("DataProvider_v5", "data_provider=EMPIRE-ENV")
        ' Only the relation to Location_v5 is checked.
        Assert.True(h.Efd.Relations.Contains("FK_data_provider_Location_v5_data_provider"))
    End Sub

    <Fact>
    Public Sub LoadingARowInEverySectionThrowsNothing()
        Dim h As New Host()
        Dim sections = h.Efd.Tables.Cast(Of DataTable).Select(Function(t)
                                                                   ' Builds one record per section: its name, its
                                                                   ' non-Line column names joined by pipes, and a 1 for
                                                                   ' each, so columns a and b give a|b and 1|1.
                                                                   Dim fields = t.Columns.Cast(Of DataColumn).Where(Function(c) c.ColumnName <> "Line").Select(Function(c) c.ColumnName).ToArray
                                                                   Return {t.TableName, String.Join("|", fields), String.Join("|", fields.Select(Function(f) "1"))}
                                                               End Function).ToArray
        ' All sections load in one call; any exception fails the test, then each table must hold
        ' exactly one row.
        h.Load(sections)
        Assert.All(h.Efd.Tables.Cast(Of DataTable), Sub(t) Assert.Equal(1, t.Rows.Count))
    End Sub

    <Fact>
    Public Sub WqxRowsAreDroppedOnlyWithAConnection()
        ' Once wired, a package opened with its connection keeps only these eight sample types and
        ' no WX matrix.
        Dim online As EddPackage = New Host(Host.OpenPackage()).Efd.package
        Assert.Equal({"EB", "FB", "FD", "LB", "MS", "MSD", "N", "TB"}, Codes(online.Tables("rt_sample_type"), "sample_type_code"))
        Assert.DoesNotContain("WX", Codes(online.Tables("rt_matrix"), "matrix_code"))
        ' A package saved from the facility, opened with no connection, keeps its rows.
        Dim saved As EddPackage = Host.OpenPackage()
        ' Clearing the connection before wiring is the one change from the case above, and it
        ' leaves the rows in place.
        saved.Connection = Nothing
        ' Building the host wires the package; the rows are then read back from saved itself.
        Dim wired As New Host(saved)
        Assert.Contains("QCX", Codes(saved.Tables("rt_sample_type"), "sample_type_code"))
        Assert.Contains("WX", Codes(saved.Tables("rt_matrix"), "matrix_code"))
    End Sub

    <Fact>
    Public Sub AccuracyUnitsAreTakenFromTheEnumSchema()
        Dim h As New Host()
        ' Each value is a code, then " - ", then a description; GetAccuracyUnit must return only
        ' the code, here ft and cm.
        Dim row As DataRow = h.Add("Location_v5", "horz_accuracy_unit=ft - feet", "elev_accuracy_unit=cm - centimeters")
        Assert.Equal("ft", h.Handler.GetAccuracyUnit(row, "horz_accuracy_unit"))
        Assert.Equal("cm", h.Handler.GetAccuracyUnit(row, "elev_accuracy_unit"))
    End Sub

    <Fact>
    Public Sub LithologyAndSoilGasLookupsHoldOnlyTheirUnits()
        Dim h As New Host()
        ' Resolves a column's lookup, checks that it is the package's own table and is flagged as
        ' a lookup, then lists its filtered rows as value=display, sorted.
        Dim values = Function(section As String, column As String) As String()
                         Dim lookup As EddLookup = CType(h.Table(section).Columns(column), EddColumn).Lookup
                         Assert.Same(h.Efd.package.Tables(lookup.Table.TableName), lookup.Table)
                         Assert.True(EddProperties.IsLookup(lookup.Table))
                         Return lookup.Table.Select(lookup.Filter).Select(Function(r) r(lookup.ValueColumn).ToString & "=" & r(lookup.DisplayColumn).ToString).OrderBy(Function(v) v).ToArray
                     End Function
        Assert.Equal({"QGO=Glacial outwash", "QGT=Glacial till", "SLK=Lockport Group"}, values("Lithology_v5", "REG_SCALE_STRTIGRPHY"))
        Assert.Equal({"112OTSH=Outwash", "112TILL=Till", "361LCKP=Lockport Dolomite"}, values("Lithology_v5", "USGS_GWSI_CODES"))
        ' The SoilGas lithology_code column draws a different set of rows from the same kind of
        ' lookup than the two Lithology_v5 columns.
        Assert.Equal({"CALCITE=Calcite", "CL=Lean clay", "DOLOSTONE=Dolostone", "GP=Poorly graded gravel", "ML=Silt", "QUARTZ=Quartz", "SHALE=Shale", "SW=Well-graded sand"},
                     values("SoilGas_v5", "lithology_code"))
    End Sub

    <Fact>
    Public Sub FacilitiesAreReloadedOnlyUnderSiteSecurity()
        ' The same setup runs under both modes, so the mode is the only difference between the two
        ' passes.
        For Each mode As Connection.SecurityModes In {Connection.SecurityModes.noSecurity, Connection.SecurityModes.siteSecurity}
            Dim package As EddPackage = Host.OpenPackage()
            package.Connection.SecurityMode = mode
            ' Facility 99 is added before wiring; under site security it is gone afterwards,
            ' leaving 1 and 2, while under no security it stays.
            package.Tables("dt_facility").Rows.Add(99)
            Dim wired As New Host(package)
            Assert.Equal(If(mode = Connection.SecurityModes.siteSecurity, {"1", "2"}, {"1", "2", "99"}), Codes(package.Tables("dt_facility"), "facility_id"))
        Next
    End Sub
End Class
