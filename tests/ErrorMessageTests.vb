''' <summary>
''' Checks that the handler's ERR14 message mentions New York.
''' </summary>
Public Class ErrorMessageTests
    <Fact>
    Public Sub NewYorkBoundsCodeHasItsMessage()
        Dim handler As New ZALVALIOHandler
        Assert.Contains("New York", handler.ErrorMessage(EddErrors.ERR14))
    End Sub
End Class
