''' <summary>
''' Tests the commit-time lookups of ZALVALIOHandler: each test builds its own Host, adds EDD rows
''' through it and asserts what a handler method returns for those rows. Target rows come from small
''' DataSets made by TargetTable. Reference data comes from the Host's connection, and some tests
''' change it partway through to show that an earlier answer is cached rather than read again.
''' </summary>
Public Class CommitTests
    ''' <summary>A target DataSet holding one table with the given columns.</summary>
    Private Shared Function TargetTable(table As String, ParamArray columns() As String) As DataTable
        ' Each call makes a fresh DataSet, so a test can add sibling tables through the returned
        ' table's DataSet, as the test-id and company-type tests do. Every column added here is
        ' String typed.
        Dim ds As New DataSet
        Dim dt As DataTable = ds.Tables.Add(table)
        For Each column As String In columns
            dt.Columns.Add(column)
        Next
        Return dt
    End Function

    <Fact>
    Public Sub GetTestIDMatchesTheAlternateKeyAndCachesIt()
        Dim host As New Host
        Dim tests As DataTable = TargetTable("dt_test", "test_id", "sample_id", "analytic_method", "fraction", "test_type", "column_number")
        tests.Columns.Add("analysis_date", GetType(Date))
        Dim samples As DataTable = tests.DataSet.Tables.Add("dt_sample")
        samples.Columns.Add("sample_id")
        samples.Columns.Add("sys_sample_code")
        samples.Rows.Add("5", "MW-01_20240301")
        Dim test As DataRow = tests.Rows.Add("7", "5", "8260B", "T", "INITIAL", "NA", New Date(2024, 3, 2, 10, 30, 0))
        ' These fields match the test row through dt_sample (MW-01_20240301 is sample 5) and
        ' through its method, date, type and column. The two rows built from them differ only in
        ' fraction: T matches the test row and D does not.
        Dim fields() As String = {"sys_sample_code=MW-01_20240301", "lab_anl_method_name=8260B", "analysis_date=2024-03-02 10:30", "test_type=INITIAL", "column_number=NA"}
        Dim total As DataRow = host.Add("TestResultQC_v5", fields.Concat({"fraction=T"}).ToArray)
        Dim dissolved As DataRow = host.Add("TestResultQC_v5", fields.Concat({"fraction=D"}).ToArray)

        Assert.Equal(7, host.Handler.GetTestID(total, test))
        ' Once the id has changed, the same row still yields 7, so the first answer was cached.
        test("test_id") = "8"
        Assert.Equal(7, host.Handler.GetTestID(total, test))
        Assert.Equal(-1, host.Handler.GetTestID(dissolved, test))
        ' After the dissolved row's lookup, the total row yields the changed id 8, so the cached
        ' answer no longer holds.
        Assert.Equal(8, host.Handler.GetTestID(total, test))
        ' A row whose date fails yields -1 and leaves no key behind for the next row.
        Assert.Equal(-1, host.Handler.GetTestID(host.Add("TestResultQC_v5", "sys_sample_code=MW-01_20240301", "analysis_date=not a date"), test))
        Assert.Equal(8, host.Handler.GetTestID(total, test))
    End Sub

    <Fact>
    Public Sub GetGroupCodeCutsTheFileNameOrNamesTheBatch()
        Dim host As New Host
        Dim target As DataRow = TargetTable("dt_test", "ebatch", "facility_id").Rows.Add("7", "1")
        host.Efd.EddFilename = "/edd/SiteInvestigationQuarterlyReport2024.Q1.txt"
        ' The name without its extension is cut to its first 30 characters:
        ' "SiteInvestigationQuarterlyRepo" is 4 + 13 + 9 + 4 characters. Then "*1" is added.
        Assert.Equal("SiteInvestigationQuarterlyRepo*1", host.Handler.GetGroupCode(Nothing, target))
        host.Efd.EddFilename = ""
        ' With no file name, the group is named after the target's ebatch, 7.
        Assert.Equal("Ebatch 7*1", host.Handler.GetGroupCode(Nothing, target))
    End Sub

    <Fact>
    Public Sub GetCompanyTypeLooksUpRtCompanyFallsBackAndCaches()
        Dim host As New Host
        Dim lab As DataRow = host.Add("DataProvider_v5", "data_provider_code=HUDSON-LAB")
        Assert.Equal("LABORATORY", host.Handler.GetCompanyType(lab))
        ' A provider without a company type and a provider not in rt_company both fall back to
        ' CONSULTANT.
        Assert.Equal("CONSULTANT", host.Handler.GetCompanyType(host.Add("DataProvider_v5", "data_provider_code=NOTYPE-CO")))
        Assert.Equal("CONSULTANT", host.Handler.GetCompanyType(host.Add("DataProvider_v5", "data_provider_code=NEW-CO")))
        host.Connection.ExecuteScalar("update rt_company set company_type='SUBCONTRACTOR' where company_code='HUDSON-LAB'")
        ' The database now holds another type, yet the earlier answer is returned.
        Assert.Equal("LABORATORY", host.Handler.GetCompanyType(lab))
    End Sub

    <Fact>
    Public Sub CompanyTypeConsultantAddsItsTypeOnce()
        Dim host As New Host
        Dim types As DataTable = TargetTable("rt_company_type", "company_type", "company_type_desc", "status_flag", "ebatch")
        Dim target As DataRow = types.DataSet.Tables.Add("rt_company").Columns.Add("ebatch").Table.Rows.Add("7")
        Assert.Equal("CONSULTANT", host.Handler.CompanyType_CONSULTANT(Nothing, target))
        ' The second call adds no row, so the type table ends with exactly one row, and that row
        ' carries the target's ebatch, 7.
        Assert.Equal("CONSULTANT", host.Handler.CompanyType_CONSULTANT(Nothing, target))
        Assert.Equal({"CONSULTANT", "CONSULTANT", "A", "7"}, types.Rows.Cast(Of DataRow).Single.ItemArray)
    End Sub

    <Fact>
    Public Sub TreatmentAndCostIdsComeFromTheDatabaseOrAreReserved()
        Dim host As New Host
        Dim known As DataRow = host.Add("TreatmentCost_v5", "treatment_code=SVE-1", "cost_type=O&M", "start_date=2024-01-01")
        Dim unknown As DataRow = host.Add("TreatmentCost_v5", "treatment_code=NEW-1", "cost_type=O&M", "start_date=2024-01-01")
        Assert.Equal(101, host.Handler.GetTreatmentSystemEUID(known))
        ' The known treatment's EUID and cost id are read from the database.
        Assert.Equal(12, host.Handler.GetCostIDDB(known))
        Dim euids() As Integer = {host.Handler.GetTreatmentSystemEUID(unknown), host.Handler.GetTreatmentSystemEUID(unknown)}
        ' An unknown treatment reserves a new EUID on every call, so two calls give consecutive
        ' ids.
        Assert.Equal({1000, 1001}, euids)
        Assert.Equal(1000, host.Handler.GetCostIDDB(unknown))
        ' SQLite returns integer columns as Int64, hence the Long; the cost reservation has moved
        ' one past the id it handed out.
        Assert.Equal(1001L, host.Connection.ExecuteScalar("select next_id from st_id_reservation where id_name='cost_id'"))
    End Sub

    <Fact>
    Public Sub GetDipOrElevationIsUpperOnSqlServer()
        Dim host As New Host(True, sqlServer:=True)
        ' On a SqlConnection the value is upper-cased, and a section with no such field still gets
        ' DIP.
        Assert.Equal("DIP", host.Handler.GetDipOrElevation(host.Add("WaterLevel_v5", "dip_or_elevation=Dip")))
        Assert.Equal("DIP", host.Handler.GetDipOrElevation(host.Add("BasicWater_Level_v5", "sys_loc_code=MW-01")))
        Assert.Equal(DBNull.Value, host.Handler.GetDipOrElevation(host.Add("WaterLevel_v5", "sys_loc_code=MW-01")))
    End Sub

    <Fact>
    Public Sub GetDipOrElevationKeepsTheValueWhenTheConstraintQueryFails()
        Dim host As New Host
        ' On the default SQLite connection the file's value is returned unchanged.
        Assert.Equal("Dip", host.Handler.GetDipOrElevation(host.Add("WaterLevel_v5", "dip_or_elevation=Dip")))
    End Sub

    <Fact>
    Public Sub PopulateDtTaskOnlyForNewTasks()
        Dim host As New Host
        ' RI-2023 left only in the package, then GWM-2024Q1 left only in the database.
        host.Connection.ExecuteScalar("delete from dt_task where task_code='RI-2023'")
        ' A task found in the package alone, or in the database alone, is not new.
        Assert.False(host.Handler.Populate_dt_task(host.Add("Sample_v5", "task_code=RI-2023")))
        host.Efd.package.Tables("dt_task").Rows.Clear()
        Assert.False(host.Handler.Populate_dt_task(host.Add("Sample_v5", "task_code=GWM-2024Q1")))
        Assert.True(host.Handler.Populate_dt_task(host.Add("Sample_v5", "task_code=RI-2025")))
        ' A row without a task code populates nothing.
        Assert.False(host.Handler.Populate_dt_task(host.Add("Sample_v5", "sys_sample_code=MW-01_20240301")))
    End Sub

    <Fact>
    Public Sub PopulateStGroupTypeOnlyWhenFileIdIsNowhere()
        Dim groups As DataTable = TargetTable("st_group_type", "group_type")
        Dim target As DataRow = groups.Rows.Add("sample_group")
        Dim host As New Host
        Assert.True(host.Handler.Populate_st_group_type(Nothing, target))
        ' Built with False, the host gives False for the same target.
        Assert.False(New Host(False).Handler.Populate_st_group_type(Nothing, target))
        ' A file_id row in the target table blocks the insert, as does a file_id row in the
        ' database below.
        Assert.False(host.Handler.Populate_st_group_type(Nothing, groups.Rows.Add("file_id")))
        groups.Rows.Clear()
        host.Connection.ExecuteScalar("insert into st_group_type values ('file_id')")
        Assert.False(host.Handler.Populate_st_group_type(Nothing, groups.Rows.Add("sample_group")))
    End Sub

    <Fact>
    Public Sub HasTaskCodeAndHasCOCFollowTheirOwnFields()
        Dim host As New Host
        Dim row As DataRow = host.Add("Sample_v5", "task_code=RI-2023")
        Assert.True(host.Handler.HasTaskCode(row))
        Assert.False(host.Handler.HasCOC(row))
    End Sub

    <Fact>
    Public Sub RemapCodeAlwaysGivesTheFormatCode()
        Dim host As New Host
        Dim row As DataRow = host.Add("Sample_v5", "sample_type_code=FD")
        ' Whatever code the file holds, the format code is returned instead of the base class's
        ' file code.
        Assert.Equal("ZALVALIO", host.Handler.RemapCode("sample_type_code", row, "sample_type_code", Nothing))
    End Sub

    <Fact>
    Public Sub SubmissionHasNoUrlAndNoProgramCodes()
        Dim handler As New ZALVALIOHandler
        Assert.Equal("", handler.edpSubmit_Url)
        ' ProgramCodes is Nothing rather than an empty list.
        Assert.Null(handler.ProgramCodes)
    End Sub
End Class
