' The host's part, in short: builds the facility's database, loads an EDD folder through the handler,
' prints what it flags, then plays one grid edit.
Imports System.IO
Imports EarthSoft.Common.Data

Module Program
    ''' <summary>
    ''' Exit codes: 2 when fewer than two arguments are given, 1 when the EDD folder or the database
    ''' script is missing, and 0 after a full run. All three checks come before logging and database
    ''' setup, so a bad argument creates nothing.
    ''' </summary>
    Function Main(args() As String) As Integer
        If args.Length < 2 Then
            Console.Error.WriteLine("Usage: Example.exe EDD_FOLDER FACILITY_SQL")
            Return 2
        End If
        If Not Directory.Exists(args(0)) Then
            Console.Error.WriteLine("No EDD folder at " & args(0))
            Return 1
        End If
        If Not File.Exists(args(1)) Then
            Console.Error.WriteLine("No database script at " & args(1))
            Return 1
        End If
        ' Logging is set up before the handler is wired, because AddDataHandlers reports its
        ' failures only through the log and then returns normally.
        log4net.Config.BasicConfigurator.Configure()

        Dim database As String = Path.Combine(Path.GetTempPath(), "zalvalio-example.db")
        Dim efd As New EddFormatDefinition(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "ZALVALIO.xsd"),
                                           New EddPackage(Connection.Create(database, File.ReadAllText(args(1)), 1)))
        Dim handler As New ZALVALIOHandler
        ' Handlers are wired before the folder is loaded, so column changes and load events raised
        ' while loading reach the rules.
        handler.AddDataHandlers(efd)
        For Each table As EddTable In efd.LoadFolder(args(0))
            Console.WriteLine("Loaded {0}: {1} rows", table.TableName, table.Rows.Count)
        Next
        Console.WriteLine()
        Console.WriteLine("Flagged after loading:")
        PrintFlags(efd, handler)

        ' One user edit: the second sample's matrix becomes soil. Its QC rows are checked now that they are loaded.
        Dim samples As DataTable = efd.Tables("Sample_v5")
        ' The edit uses index 1, the second row, so with fewer than two sample rows both the edit
        ' and the second report are skipped.
        If samples.Rows.Count > 1 Then
            Dim window As New HostWindow(efd)
            Dim row As DataRow = samples.Rows(1)
            Console.WriteLine()
            Console.WriteLine("Grid edit: {0} line {1}, sample_matrix_code set to SO", samples.TableName, row("Line"))
            window.EditCell(handler, row, "sample_matrix_code", "SO")
            For Each cell As GridCell In window.CheckedCells
                Console.WriteLine("  checked again: {0} = {1}", cell.Column.Key, cell.Text)
            Next
            Console.WriteLine("Flagged after the edit:")
            PrintFlags(efd, handler)
        End If
        Return 0
    End Function

    ''' <summary>
    ''' count totals printed codes, not rows. A row whose row error parses to one code and whose
    ''' single column error parses to two prints three lines. The row error is listed under the key
    ''' (row), ahead of the column errors.
    ''' </summary>
    Private Sub PrintFlags(efd As EddFormatDefinition, handler As ZALVALIOHandler)
        Dim count As Integer = 0
        Dim codes As New EddError
        For Each table As DataTable In efd.Tables
            For Each row As DataRow In table.Rows
                If Not row.HasErrors Then Continue For
                Dim places As New List(Of KeyValuePair(Of String, String)) From {New KeyValuePair(Of String, String)("(row)", row.RowError)}
                For Each column As DataColumn In row.GetColumnsInError
                    places.Add(New KeyValuePair(Of String, String)(column.ColumnName, row.GetColumnError(column)))
                Next
                For Each place In places
                    codes.Parse(place.Value)
                    For Each code As EddErrors In codes.Codes
                        Console.WriteLine("  {0} line {1} {2}: code {3}: {4}", table.TableName, row("Line"), place.Key, CInt(code), handler.ErrorMessage(code))
                        count += 1
                    Next
                Next
            Next
        Next
        If count = 0 Then Console.WriteLine("  nothing")
    End Sub
End Module
