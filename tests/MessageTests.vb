''' <summary>
''' Checks the error texts and error state of ZALVALIOHandler. A code with no override returns its
''' own name, two different names give identical text, and an EddError assigned to Err collects the
''' code raised by a later edit of a row.
''' </summary>
Public Class MessageTests
    <Fact>
    Public Sub UnlistedCodeKeepsTheBaseMessage()
        Dim handler As New ZALVALIOHandler
        Assert.Equal("Err65", handler.ErrorMessage(EddErrors.Err65))
    End Sub

    <Fact>
    Public Sub HandlerNameAndMessageNameOfOneCodeGiveOneText()
        Dim handler As New ZALVALIOHandler
        Dim text As String = handler.ErrorMessage(SC.Dup_SampleType)
        Assert.Contains("DUP", text)
        Assert.Equal(handler.ErrorMessage(EddErrors.ERR_REQD_INFO_AND_DATA_MISMATCH_0), text)
    End Sub

    <Fact>
    Public Sub ErrSetIsTheStateTheCountyCheckReads()
        Dim host As New Host
        Dim mine As New EddError
        ' Err is plain settable state, so the handler holds this very object and later edits write
        ' their codes into it.
        host.Handler.Err = mine
        Assert.Same(mine, host.Handler.Err)
        ' NJ has no county 999: the county check flags it, and the next edit reads that flag into Err.
        Dim row As DataRow = host.Add("Location_v5", "state=NJ", "county=999")
        row("county") = "998"
        Assert.Equal(EddErrors.InvalidLookup, Assert.Single(mine.Codes))
    End Sub
End Class
