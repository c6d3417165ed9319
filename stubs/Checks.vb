' Stands in for the host's shared result checks (EarthSoft.EDP.Checks).
Namespace EarthSoft.EDP.Checks
    Public Class Result
        Private ReadOnly _handler As EddCustomHandler

        Public Sub New(handler As EddCustomHandler)
            _handler = handler
        End Sub

        ''' <summary>A qualifier field holds qualifier letters only (with "*" and "?" as the format allows).</summary>
        Public Sub VerifyQualifiers(e As DataColumnChangeEventArgs)
            Dim text As String = e.Row(e.Column).ToString
            For Each c As Char In text
                If Not (Char.IsLetter(c) OrElse c = "*"c OrElse c = "?"c) Then
                    _handler.AddError(e.Row, e.Column, EddErrors.QualVerltB)
                    Return
                End If
            Next
            _handler.RemoveError(e.Row, e.Column, EddErrors.QualVerltB)
        End Sub
    End Class
End Namespace
