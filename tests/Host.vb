Imports System.IO
Imports EarthSoft.Common.Data

''' <summary>
''' Joins the handler to the host stand-in as the host does: the facility database built from the
''' example's script, a package on it (or none), the format definition from the shipped schema, and
''' AddDataHandlers.
''' </summary>
Friend Class Host
    Public ReadOnly Connection As Connection
    Public ReadOnly Efd As EddFormatDefinition
    Public ReadOnly Handler As New ZALVALIOHandler
    Public ReadOnly Window As HostWindow

    Public Sub New(Optional withConnection As Boolean = True, Optional sqlServer As Boolean = False)
        Me.New(If(withConnection, OpenPackage(sqlServer), New EddPackage(Nothing)))
    End Sub

    ''' <summary>Wires a new handler to the format definition on a package the test has prepared.</summary>
    Public Sub New(package As EddPackage)
        Connection = package.Connection
        Efd = New EddFormatDefinition(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "ZALVALIO.xsd"), package)
        Handler.AddDataHandlers(Efd)
        Window = New HostWindow(Efd)
    End Sub

    ''' <summary>A package opened on a new copy of the example's facility database.</summary>
    Public Shared Function OpenPackage(Optional sqlServer As Boolean = False) As EddPackage
        Dim script As String = File.ReadAllText(Path.Combine(RepositoryRoot, "example", "facility.sql"))
        Dim created As Connection = Connection.Create(Path.GetTempFileName(), script, 1)
        Return New EddPackage(If(sqlServer, New SqlConnection(created.DatabaseFile, 1), created))
    End Function

    Public Shared ReadOnly Property RepositoryRoot As String
        Get
            Dim folder As New DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory)
            Do Until File.Exists(Path.Combine(folder.FullName, "README.md"))
                folder = folder.Parent
            Loop
            Return folder.FullName
        End Get
    End Property

    Public Function Table(section As String) As EddTable
        Return CType(Efd.Tables(section), EddTable)
    End Function

    ''' <summary>Adds a row as the host loads one: the row first, then its fields ("name=value") one by one.</summary>
    Public Function Add(section As String, ParamArray fields() As String) As DataRow
        Dim row As DataRow = Table(section).NewRow
        Table(section).Rows.Add(row)
        row("Line") = Table(section).Rows.Count + 1
        For Each field As String In fields
            Dim parts() As String = field.Split(New Char() {"="c}, 2)
            row(parts(0)) = parts(1)
        Next
        Return row
    End Function

    ''' <summary>Loads sections from a folder written here: each section's lines, the header first.</summary>
    Public Sub Load(ParamArray sections()() As String)
        Dim folder As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        Directory.CreateDirectory(folder)
        For Each section() As String In sections
            File.WriteAllLines(Path.Combine(folder, section(0) & ".txt"), section.Skip(1).Select(Function(l) l.Replace("|", vbTab)))
        Next
        Efd.LoadFolder(folder)
    End Sub

    ''' <summary>The codes on a cell, or on the row when no column is named.</summary>
    Public Shared Function Codes(row As DataRow, Optional column As String = Nothing) As List(Of EddErrors)
        Dim parsed As New EddError
        parsed.Parse(If(column Is Nothing, row.RowError, row.GetColumnError(column)))
        Return parsed.Codes
    End Function

    ''' <summary>A user's edit in the grid, followed by the handler's re-checks.</summary>
    Public Function Edit(row As DataRow, column As String, value As Object) As List(Of String)
        Window.CheckedCells.Clear()
        Window.EditCell(Handler, row, column, value)
        Return Window.CheckedCells.Select(Function(c) c.Column.Key).ToList
    End Function
End Class
