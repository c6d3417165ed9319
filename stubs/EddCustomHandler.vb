' Stands in for the host's format-handler base class and its error list (EarthSoft.EDP). A cell's codes
' are kept in its row's column error text, a row's codes in the row error, as numbers that EddError reads.
Namespace EarthSoft.EDP
    Public Class EddError
        Private ReadOnly _codes As New List(Of EddErrors)

        ''' <summary>The codes read by the last Parse, in order.</summary>
        Public ReadOnly Property Codes As List(Of EddErrors)
            Get
                Return _codes
            End Get
        End Property

        ''' <summary>Reads the codes kept in an error text, as written by Format.</summary>
        Public Sub Parse(text As String)
            _codes.Clear()
            If String.IsNullOrEmpty(text) Then Return
            For Each part As String In text.Split(","c)
                Dim code As Integer
                If Integer.TryParse(part.Trim, code) AndAlso Not _codes.Contains(CType(code, EddErrors)) Then _codes.Add(CType(code, EddErrors))
            Next
        End Sub

        Public Function Check(code As EddErrors) As Boolean
            Return _codes.Contains(code)
        End Function

        Friend Function Format() As String
            Return String.Join(", ", _codes.ConvertAll(Function(c) CInt(c).ToString))
        End Function
    End Class

    Public Class EddCustomHandler
        Protected _Err As New EddError

        Public Overridable Property Err As EddError
            Get
                Return _Err
            End Get
            Set(value As EddError)
                _Err = value
            End Set
        End Property

        ''' <summary>The host's text for a code: its name.</summary>
        Public Overridable Function ErrorMessage(code As EddErrors) As String
            Return code.ToString
        End Function

        Public Overridable ReadOnly Property edpSubmit_Url As String
            Get
                Return ""
            End Get
        End Property

        Public Overridable Sub AddDataHandlers(ByRef efd As EddFormatDefinition)
        End Sub

        Public Overridable Sub Grid_AfterCellUpdate(sender As Object, e As Object, edp As Object)
        End Sub

        ''' <summary>The host keeps the file's code unless a handler maps it.</summary>
        Public Overridable Function RemapCode(sourceColumn As String, eddRow As DataRow, targetColumn As String, targetRow As DataRow) As String
            Return eddRow(sourceColumn).ToString
        End Function

        ''' <summary>Flags a cell. The column is taken by its name in the row's own section.</summary>
        Public Sub AddError(row As DataRow, column As DataColumn, code As EddErrors)
            ChangeCodes(row, column, code, True)
        End Sub

        Public Sub AddError(row As DataRow, code As EddErrors)
            ChangeCodes(row, Nothing, code, True)
        End Sub

        Public Sub RemoveError(row As DataRow, column As DataColumn, code As EddErrors)
            ChangeCodes(row, column, code, False)
        End Sub

        Public Sub RemoveError(row As DataRow, code As EddErrors)
            ChangeCodes(row, Nothing, code, False)
        End Sub

        Private Shared Sub ChangeCodes(row As DataRow, column As DataColumn, code As EddErrors, add As Boolean)
            Dim own As DataColumn = Nothing
            If column IsNot Nothing Then
                own = row.Table.Columns(column.ColumnName)
                If own Is Nothing Then Throw New ArgumentException(String.Format("{0} has no column {1}", row.Table.TableName, column.ColumnName))
            End If
            Dim codes As New EddError
            codes.Parse(If(own Is Nothing, row.RowError, row.GetColumnError(own)))
            If add = codes.Check(code) Then Return
            If add Then codes.Codes.Add(code) Else codes.Codes.Remove(code)
            If own Is Nothing Then row.RowError = codes.Format Else row.SetColumnError(own, codes.Format)
        End Sub
    End Class
End Namespace
