''' <summary>Linking the data_provider columns to the DataProvider section (job D6, DRP_CrossCheck).</summary>
Public Class DataProviderTests
    ''' <summary>
    ''' Each entry is "section.column" for a column that the handler ties to
    ''' DataProvider_v5.data_provider through a relation.
    ''' </summary>
    Private Shared ReadOnly Linked As String() = {"Location_v5.data_provider", "Sample_v5.sampling_company_code", "VI_Samples_v5.sampling_company_code"}

    ''' <summary>
    ''' Splits the link at its "." to find the section and then the column. The result is cast to
    ''' EddColumn so its Lookup can be read and set.
    ''' </summary>
    Private Shared Function Column(h As Host, link As String) As EddColumn
        Return CType(h.Table(link.Split("."c)(0)).Columns(link.Split("."c)(1)), EddColumn)
    End Function

    ''' <summary>
    ''' For example, "Location_v5.data_provider" becomes
    ''' "FK_data_provider_Location_v5_data_provider", the name these tests look for in
    ''' Efd.Relations.
    ''' </summary>
    Private Shared Function RelationName(link As String) As String
        Return "FK_data_provider_" & link.Replace(".", "_")
    End Function

    ''' <summary>A host whose provider columns each have the given lookup of their own.</summary>
    Private Shared Function HostWithLookups(lookup As EddLookup) As Host
        ' The same lookup object goes to every linked column, so a later Assert.Same can show that
        ' the handler puts back this exact object.
        Dim h As New Host()
        For Each link As String In Linked
            Column(h, link).Lookup = lookup
        Next
        Return h
    End Function

    <Fact>
    Public Sub DataProviderRowLinksEveryProviderColumn()
        ' Before any provider row exists, "UNK" is checked through the lookup and gets a code.
        ' Once a DataProvider_v5 row exists, there is exactly one relation per linked column, and
        ' it replaces the lookup (Lookup becomes Nothing). The location's code then clears.
        Dim h As Host = HostWithLookups(New EddLookup("company_code", Nothing, "company_code", Nothing))
        Dim location As DataRow = h.Add("Location_v5", "sys_loc_code=MW-10", "data_provider=UNK")
        Assert.NotEmpty(Host.Codes(location, "data_provider"))
        h.Add("DataProvider_v5", "data_provider=ACME", "data_provider_code=ACME")
        Assert.Equal(Linked.Length, h.Efd.Relations.Cast(Of DataRelation).Count(Function(r) r.RelationName.StartsWith("FK_data_provider_")))
        For Each link As String In Linked
            Dim relation As DataRelation = h.Efd.Relations(RelationName(link))
            Assert.Same(h.Table("DataProvider_v5").Columns("data_provider"), relation.ParentColumns.Single)
            Assert.Same(Column(h, link), relation.ChildColumns.Single)
            Assert.Contains(relation, Column(h, link).ParentRelations)
            Assert.Null(Column(h, link).Lookup)
        Next
        Assert.Empty(Host.Codes(location, "data_provider"))
    End Sub

    <Fact>
    Public Sub DeletingLastDataProviderRowUnlinksAndRestoresLookups()
        Dim lookup As New EddLookup("company_code", Nothing, "company_code", Nothing)
        Dim h As Host = HostWithLookups(lookup)
        ' The relations stay while any provider row is left. They go only with the last row, and
        ' then every column gets its lookup back.
        Dim first As DataRow = h.Add("DataProvider_v5", "data_provider=ACME")
        Dim second As DataRow = h.Add("DataProvider_v5", "data_provider=EMPIRE-ENV")
        first.Delete()
        Assert.True(h.Efd.Relations.Contains(RelationName(Linked(0))))
        second.Delete()
        For Each link As String In Linked
            Assert.False(h.Efd.Relations.Contains(RelationName(link)))
            Assert.True(Column(h, link).ParentRelations Is Nothing OrElse Column(h, link).ParentRelations.Count = 0)
            Assert.Same(lookup, Column(h, link).Lookup)
        Next
        ' A row deleted after changes are accepted stays in the section, marked deleted, and counts as gone.
        Dim accepted As DataRow = h.Add("DataProvider_v5", "data_provider=ACME")
        ' AcceptChanges makes the new row Unchanged, so Delete keeps it in the table as Deleted.
        ' The handler must still count it as gone.
        h.Efd.AcceptChanges()
        Assert.True(h.Efd.Relations.Contains(RelationName(Linked(0))))
        accepted.Delete()
        Assert.False(h.Efd.Relations.Contains(RelationName(Linked(0))))
    End Sub

    <Fact>
    Public Sub CommentOrEmptyDataProviderRowLinksNothing()
        Dim h As New Host()
        ' An empty row, a "#" comment row and a row with only a blank data_provider each give no
        ' relation.
        h.Add("DataProvider_v5")
        h.Add("DataProvider_v5", "data_provider=#ACME", "data_provider_code=ACME")
        h.Add("DataProvider_v5", "data_provider= ")
        Assert.DoesNotContain(h.Efd.Relations.Cast(Of DataRelation), Function(r) r.RelationName.StartsWith("FK_data_provider_"))
    End Sub
End Class
