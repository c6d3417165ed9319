' Stands in for the host's common library (EarthSoft.Common): its message box, string helpers and the
' facility database connection, which hands its SQL to a SQLite database file (Mono.Data.Sqlite).
Imports Mono.Data.Sqlite

Namespace EarthSoft.Common
    Public NotInheritable Class Message
        ''' <summary>The host shows the error to the user; here it goes to standard error.</summary>
        Public Shared Sub Show(ex As Exception)
            Console.Error.WriteLine(ex.Message)
        End Sub
    End Class

    Public NotInheritable Class Utilities
        Public NotInheritable Class [String]
            ''' <summary>The value's text in upper case; Nothing and DBNull give "".</summary>
            Public Shared Function ToUpper(value As Object) As System.String
                If value Is Nothing OrElse TypeOf value Is DBNull Then Return ""
                Return value.ToString.ToUpper
            End Function
        End Class
    End Class
End Namespace

Namespace EarthSoft.Common.Data
    Public Class SafeSqlString
        Private ReadOnly _sql As String

        Public Sub New(sql As String)
            _sql = sql
        End Sub

        Public Overrides Function ToString() As String
            Return _sql
        End Function
    End Class

    ''' <summary>A connection to one facility of the database.</summary>
    Public Class Connection
        Public Enum SecurityModes
            noSecurity
            siteSecurity
        End Enum

        Public SecurityMode As SecurityModes = SecurityModes.noSecurity
        Public FacilityId As Integer
        Public ReadOnly DatabaseFile As String

        Public Sub New(databaseFile As String, facilityId As Integer)
            Me.DatabaseFile = databaseFile
            Me.FacilityId = facilityId
        End Sub

        ''' <summary>The database's name: its file's name without the extension.</summary>
        Public ReadOnly Property Database As String
            Get
                Return IO.Path.GetFileNameWithoutExtension(DatabaseFile)
            End Get
        End Property

        ''' <summary>Builds a new database file from a SQL script and connects to one of its facilities.</summary>
        Public Shared Function Create(databaseFile As String, script As String, facilityId As Integer) As Connection
            If IO.File.Exists(databaseFile) Then IO.File.Delete(databaseFile)
            SqliteConnection.CreateFile(databaseFile)
            Dim created As New Connection(databaseFile, facilityId)
            Using connection As SqliteConnection = created.Open(), command As New SqliteCommand(script, connection)
                command.ExecuteNonQuery()
            End Using
            Return created
        End Function

        Private Function Open() As SqliteConnection
            Dim connection As New SqliteConnection("Data Source=" & DatabaseFile & ";Version=3;FailIfMissing=True")
            connection.Open()
            Return connection
        End Function

        ''' <summary>Fills (or adds to) a table of the DataSet with the rows of a query, keyed as its table is.</summary>
        Public Sub Fill(ds As DataSet, tableName As String, sql As SafeSqlString)
            Using connection As SqliteConnection = Open(), adapter As New SqliteDataAdapter(sql.ToString, connection)
                adapter.MissingSchemaAction = MissingSchemaAction.AddWithKey
                adapter.Fill(ds, tableName)
            End Using
        End Sub

        ''' <summary>The first column of the first row, or Nothing when there is no row.</summary>
        Public Function ExecuteScalar(sql As String) As Object
            Using connection As SqliteConnection = Open(), command As New SqliteCommand(sql, connection)
                Return command.ExecuteScalar()
            End Using
        End Function

        ''' <summary>Reserves count ids of a kind for a facility and returns the first.</summary>
        Public Function ReserveIds(name As String, facilityId As Integer, count As Integer) As Integer
            Using connection As SqliteConnection = Open(), transaction As SqliteTransaction = connection.BeginTransaction()
                Dim command As New SqliteCommand("insert or ignore into st_id_reservation (id_name, facility_id, next_id) values (@name, @facility, 1)", connection, transaction)
                command.Parameters.AddWithValue("@name", name)
                command.Parameters.AddWithValue("@facility", facilityId)
                command.ExecuteNonQuery()
                command.CommandText = "select next_id from st_id_reservation where id_name = @name and facility_id = @facility"
                Dim first As Integer = CInt(command.ExecuteScalar())
                command.CommandText = "update st_id_reservation set next_id = @next where id_name = @name and facility_id = @facility"
                command.Parameters.AddWithValue("@next", first + count)
                command.ExecuteNonQuery()
                transaction.Commit()
                Return first
            End Using
        End Function
    End Class

    ''' <summary>A connection to a SQL Server database.</summary>
    Public Class SqlConnection
        Inherits Connection

        Public Sub New(databaseFile As String, facilityId As Integer)
            MyBase.New(databaseFile, facilityId)
        End Sub
    End Class
End Namespace
