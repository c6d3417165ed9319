''' <summary>Checks across sections (job D3): after a section loads, when rows change, are deleted or cleared, and batch/QC matching.</summary>
Public Class CrossSectionTests
    ''' <summary>
    ''' Six "name=value" pairs joined by "|", for the six keys that a batch row must share with a QC
    ''' row. Keys splits them into the field list that Host.Add takes.
    ''' </summary>
    Private Const QcKeys As String = "sys_sample_code=MW-10-0601|lab_anl_method_name=SW8260C|analysis_date=2026-06-03 09:00|fraction=T|column_number=NA|test_type=INITIAL"

    ''' <summary>
    ''' Returns the six QcKeys fields. When change is given, the field with the same name is swapped
    ''' for it. For example, Keys("fraction=D") keeps five fields and turns "fraction=T" into
    ''' "fraction=D". The name before "=" in change must be one of the six, because FindIndex gives
    ''' -1 for any other name and fields(-1) throws.
    ''' </summary>
    Private Shared Function Keys(Optional change As String = Nothing) As String()
        Dim fields As List(Of String) = QcKeys.Split("|"c).ToList
        ' The match takes the name plus "=", so a field counts only when its whole name equals the
        ' one in change, not when it merely starts the same way.
        If change IsNot Nothing Then fields(fields.FindIndex(Function(f) f.StartsWith(change.Split("="c)(0) & "="))) = change
        Return fields.ToArray
    End Function

    ''' <summary>
    ''' Gives an MW location that has both a Well and a WellConstruction row. The tests then start
    ''' with ERR45 already gone from loc_type and only have to show that it comes back.
    ''' </summary>
    Private Shared Function WellLocation(h As Host) As DataRow
        Dim loc As DataRow = h.Add("Location_v5", "sys_loc_code=MW-10", "loc_type=MW", "total_depth=25")
        h.Add("Well_v5", "sys_loc_code=MW-10")
        h.Add("WellConstruction_v5", "sys_loc_code=MW-10")
        ' This guards the starting state. If this check passed with the flag still set, a later
        ' Contains check would prove nothing about deletes or clears.
        Assert.DoesNotContain(EddErrors.ERR45, Host.Codes(loc, "loc_type"))
        Return loc
    End Function

    <Fact>
    Public Sub WellSectionsLoadedAfterLocationClearItsWellFlag()
        Dim h As New Host()
        ' Host.Load turns each "|" into a tab and writes the lines to a file. The first line is
        ' the header. The "#MW-12" row is a comment row, so it gets no ERR45 even though it is an
        ' MW location. The SB location needs no well sections.
        h.Load({"Location_v5", "sys_loc_code|loc_type|total_depth", "MW-10|MW|25", "SB-10|SB|15", "#MW-12|MW|"})
        Dim rows As DataRowCollection = h.Table("Location_v5").Rows
        Assert.Contains(EddErrors.ERR45, Host.Codes(rows(0), "loc_type"))
        Assert.Empty(Host.Codes(rows(1), "loc_type"))
        Assert.Empty(Host.Codes(rows(2), "loc_type"))
        ' Well rows alone leave the MW location flagged. The flag goes only once
        ' WellConstruction_v5 also names it.
        h.Load({"Well_v5", "sys_loc_code|well_status", "MW-10|ACTIVE"})
        Assert.Contains(EddErrors.ERR45, Host.Codes(rows(0), "loc_type"))
        h.Load({"WellConstruction_v5", "sys_loc_code|segment_type", "MW-10|SCREEN"})
        Assert.DoesNotContain(EddErrors.ERR45, Host.Codes(rows(0), "loc_type"))
    End Sub

    <Fact>
    Public Sub DeletingWellRowFlagsItsLocationAgain()
        Dim h As New Host()
        Dim loc As DataRow = WellLocation(h)
        ' The Well row is deleted while still Added, so it leaves the table at once. The location
        ' must be checked again without it.
        h.Table("Well_v5").Rows(0).Delete()
        Assert.Contains(EddErrors.ERR45, Host.Codes(loc, "loc_type"))
    End Sub

    <Fact>
    Public Sub ClearingWellSectionFlagsItsLocationAgain()
        Dim h As New Host()
        Dim loc As DataRow = WellLocation(h)
        ' Clear removes every row of the section in one step. It has to trigger the same recheck
        ' of locations as a single delete.
        h.Table("Well_v5").Clear()
        Assert.Contains(EddErrors.ERR45, Host.Codes(loc, "loc_type"))
    End Sub

    <Fact>
    Public Sub OutdoorRowAddedOrDeletedRechecksVILocation()
        Dim h As New Host()
        ' An OUTDOOR VI location carries ERR108 on sys_loc_code until a VI_Outdoor_Locations_v5
        ' row names the same code. Both the add and the delete of that row must recheck it.
        Dim viLoc As DataRow = h.Add("VI_Locations_v5", "sys_loc_code=SS-01", "loc_type=OUTDOOR")
        Assert.Contains(EddErrors.ERR108, Host.Codes(viLoc, "sys_loc_code"))
        Dim outdoor As DataRow = h.Add("VI_Outdoor_Locations_v5", "sys_loc_code=SS-01")
        Assert.DoesNotContain(EddErrors.ERR108, Host.Codes(viLoc, "sys_loc_code"))
        outdoor.Delete()
        Assert.Contains(EddErrors.ERR108, Host.Codes(viLoc, "sys_loc_code"))
    End Sub

    <Fact>
    Public Sub RowsDeletedAfterChangesAreAcceptedAreLeftOutOfTheRechecks()
        Dim h As New Host()
        Dim viLoc As DataRow = h.Add("VI_Locations_v5", "sys_loc_code=SS-01", "loc_type=OUTDOOR")
        Dim other As DataRow = h.Add("VI_Locations_v5", "sys_loc_code=SS-02", "loc_type=INDOOR")
        ' viSample names SS-02, which only the row "other" holds. Once that row is gone, ERR39
        ' must come back.
        Dim viSample As DataRow = h.Add("VI_Samples_v5", "sys_sample_code=SS-02-0601", "sys_loc_code=SS-02")
        Dim outdoor As DataRow = h.Add("VI_Outdoor_Locations_v5", "sys_loc_code=SS-01")
        Assert.DoesNotContain(EddErrors.ERR39, Host.Codes(viSample, "sys_loc_code"))
        ' After AcceptChanges the rows are Unchanged. Delete then marks them Deleted and keeps
        ' them in the table, instead of removing them as it does with Added rows. Reading a field
        ' of a Deleted row throws in ADO.NET, so the rechecks must skip such rows.
        h.Efd.AcceptChanges()
        ' A deleted row stays in its section, marked deleted, until changes are accepted again.
        other.Delete()
        Assert.Contains(EddErrors.ERR39, Host.Codes(viSample, "sys_loc_code"))
        outdoor.Delete()
        Assert.Contains(EddErrors.ERR108, Host.Codes(viLoc, "sys_loc_code"))
    End Sub

    <Fact>
    Public Sub NewLocationRowsRecheckSamplesThatNameThem()
        Dim h As New Host()
        ' Both samples name MW-10 and start flagged with ERR39.
        Dim sample As DataRow = h.Add("Sample_v5", "sys_sample_code=MW-10-0601", "sys_loc_code=MW-10")
        Dim viSample As DataRow = h.Add("VI_Samples_v5", "sys_sample_code=MW-10-0602", "sys_loc_code=MW-10")
        Assert.Contains(EddErrors.ERR39, Host.Codes(sample, "sys_loc_code"))
        Assert.Contains(EddErrors.ERR39, Host.Codes(viSample, "sys_loc_code"))
        ' A Location_v5 row clears only the Sample_v5 flag. VI_Samples_v5 is matched against
        ' VI_Locations_v5 alone, so it clears only when the VI location is added.
        h.Add("Location_v5", "sys_loc_code=MW-10")
        Assert.DoesNotContain(EddErrors.ERR39, Host.Codes(sample, "sys_loc_code"))
        Assert.Contains(EddErrors.ERR39, Host.Codes(viSample, "sys_loc_code"))
        h.Add("VI_Locations_v5", "sys_loc_code=MW-10")
        Assert.DoesNotContain(EddErrors.ERR39, Host.Codes(viSample, "sys_loc_code"))
    End Sub

    <Fact>
    Public Sub NewSubfacilityRowRechecksBuildingAddresses()
        Dim h As New Host()
        ' The building code carries no code while no subfacility exists. Adding a Subfacility_v5
        ' row with the same code puts ERR236 on it.
        Dim building As DataRow = h.Add("VI_Bldg_Address_v5", "building_code=BLDG-100")
        Assert.Empty(Host.Codes(building, "building_code"))
        h.Add("Subfacility_v5", "subfacility_code=BLDG-100")
        Assert.Contains(EddErrors.ERR236, Host.Codes(building, "building_code"))
    End Sub

    <Fact>
    Public Sub ResultDatesAreComparedWithTheSampleOfTheirOwnSection()
        Dim h As New Host()
        ' The same sample code appears in both sample sections with different dates. Each result
        ' must use its own section's sample. The QC result's analysis date of June 5 is after June
        ' 1, so it passes. The VI result's dates of June 5 and June 4 are before the VI start date
        ' of June 10, so they get Err09 and ERR28.
        h.Add("Sample_v5", "sys_sample_code=MW-10-0601", "sample_date=2026-06-01")
        h.Add("VI_Samples_v5", "sys_sample_code=MW-10-0601", "sample_start_date=2026-06-10")
        Dim result As DataRow = h.Add("TestResultQC_v5", "sys_sample_code=MW-10-0601", "analysis_date=2026-06-05")
        Dim viResult As DataRow = h.Add("VI_TestResultsQC_v5", "sys_sample_code=MW-10-0601", "analysis_date=2026-06-05", "prep_date=2026-06-04")
        Assert.Empty(Host.Codes(result, "analysis_date"))
        Assert.Contains(EddErrors.Err09, Host.Codes(viResult, "analysis_date"))
        Assert.Contains(EddErrors.ERR28, Host.Codes(viResult, "prep_date"))
        ' The value is set straight on the row, not through Edit. May 30 is before the Sample_v5
        ' date of June 1, so ERR28 still appears. A column change outside the grid is checked too.
        result("prep_date") = "2026-05-30"
        Assert.Contains(EddErrors.ERR28, Host.Codes(result, "prep_date"))
    End Sub

    <Fact>
    Public Sub BatchRowNeedsQcRowWithSameSixKeys()
        Dim h As New Host()
        ' Keys returns a String array, so it fills the ParamArray of Add whole.
        h.Add("TestResultQC_v5", Keys)
        Dim batch As DataRow = h.Add("Batch_v5", Keys("fraction=D"))
        ' Err65 sits on the row, not on a cell, so Codes is called without a column.
        Assert.Contains(EddErrors.Err65, Host.Codes(batch))
        batch("fraction") = "T"
        Assert.DoesNotContain(EddErrors.Err65, Host.Codes(batch))
    End Sub

    <Fact>
    Public Sub BatchMatchingUsesEveryKeyAndSkipsIncompleteOrCommentRows()
        Dim h As New Host()
        h.Add("TestResultQC_v5", Keys)
        ' Each of these five fields differs in only one key, and each one alone gives Err65. The
        ' previous test covers fraction, so all six keys take part in the match.
        For Each change As String In {"sys_sample_code=MW-11-0601", "lab_anl_method_name=SW8270D", "analysis_date=2026-06-04 09:00", "column_number=1", "test_type=REEXTRACT"}
            Assert.Contains(EddErrors.Err65, Host.Codes(h.Add("Batch_v5", Keys(change))))
        Next
        ' With only the first five fields, test_type is empty. A batch row with an incomplete key
        ' is not matched and not flagged.
        Assert.Empty(Host.Codes(h.Add("Batch_v5", Keys.Take(5).ToArray)))
        ' A "#" before the sample code makes the row a comment row, and a comment row gets no
        ' Err65.
        Assert.Empty(Host.Codes(h.Add("Batch_v5", Keys("sys_sample_code=#MW-11-0601"))))
    End Sub

    <Fact>
    Public Sub VIBatchRowNeedsVIQcRowWithSameSixKeys()
        Dim h As New Host()
        h.Add("VI_TestResultsQC_v5", Keys)
        ' VI batches use UnmatchedChildren in place of Err65. They are matched only against
        ' VI_TestResultsQC_v5 rows.
        Dim batch As DataRow = h.Add("VI_Batches_v5", Keys("test_type=REEXTRACT"))
        Assert.Contains(EddErrors.UnmatchedChildren, Host.Codes(batch))
        batch("test_type") = "INITIAL"
        Assert.DoesNotContain(EddErrors.UnmatchedChildren, Host.Codes(batch))
        Assert.Empty(Host.Codes(h.Add("VI_Batches_v5", Keys("sys_sample_code=#MW-11-0601"))))
    End Sub

    <Fact>
    Public Sub SampleWithoutQcRowsIsFlaggedOnceQcRowsExist()
        Dim h As New Host()
        Assert.Empty(Host.Codes(h.Add("Sample_v5", "sys_sample_code=MW-11-0600")))
        h.Add("TestResultQC_v5", Keys)
        Assert.Empty(Host.Codes(h.Add("Sample_v5", "sys_sample_code=MW-10-0601")))
        Assert.Contains(EddErrors.Err04, Host.Codes(h.Add("Sample_v5", "sys_sample_code=MW-11-0601")))
        Assert.Empty(Host.Codes(h.Add("Sample_v5", "sys_sample_code=#MW-12-0601")))
    End Sub
End Class
