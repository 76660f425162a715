' A stand-in for the Jet OLE DB engine (Microsoft.Jet.OLEDB.4.0), written for this project.
' It is an ADO.NET provider: the connection takes the Jet connection string and keeps the
' database named by its Data Source in a SQLite file at that path (Mono.Data.Sqlite). A missing
' database is created by running the schema file beside it: the same path ending in .sql.
' Commands take the Jet SQL the program sends; JetSql rewrites it for SQLite before it runs.
Imports System.Data.Common
Imports System.Globalization
Imports System.IO
Imports Mono.Data.Sqlite

''' <summary>
''' The factory that DbProviderFactories hands out for this provider.
''' </summary>
Public NotInheritable Class JetSqliteFactory
    Inherits DbProviderFactory

    Public Shared ReadOnly Instance As New JetSqliteFactory

    Public Overrides Function CreateConnection() As DbConnection
        Return New JetSqliteConnection
    End Function

    Public Overrides Function CreateCommand() As DbCommand
        Return New JetSqliteCommand
    End Function

    Public Overrides Function CreateParameter() As DbParameter
        Return New SqliteParameter
    End Function
End Class

Public NotInheritable Class JetSqliteConnection
    Inherits DbConnection

    Private _connectionString As String = ""
    Private _inner As SqliteConnection
    ' Names of the DATETIME columns of each table, read once per connection.
    Private ReadOnly _dateColumns As New Dictionary(Of String, List(Of String))(StringComparer.OrdinalIgnoreCase)

    Public Overrides Property ConnectionString As String
        Get
            Return _connectionString
        End Get
        Set(value As String)
            _connectionString = If(value, "")
        End Set
    End Property

    ''' <summary>
    ''' The file named by Data Source. The program joins paths with "\", so on other systems those
    ''' become the system's separator here (SQLite opens the file itself, past MONO_IOMAP).
    ''' </summary>
    Public Overrides ReadOnly Property DataSource As String
        Get
            Dim b As New DbConnectionStringBuilder
            b.ConnectionString = _connectionString
            Dim p As String = CStr(b("Data Source"))
            If Path.DirectorySeparatorChar <> "\"c Then p = p.Replace("\"c, Path.DirectorySeparatorChar)
            Return Path.GetFullPath(p)
        End Get
    End Property

    Public Overrides ReadOnly Property Database As String
        Get
            Return ""
        End Get
    End Property

    Public Overrides ReadOnly Property ServerVersion As String
        Get
            Return If(_inner Is Nothing, "", _inner.ServerVersion)
        End Get
    End Property

    Public Overrides ReadOnly Property State As ConnectionState
        Get
            Return If(_inner Is Nothing, ConnectionState.Closed, _inner.State)
        End Get
    End Property

    Friend ReadOnly Property Inner As SqliteConnection
        Get
            Return _inner
        End Get
    End Property

    Public Overrides Sub Open()
        Dim file As String = DataSource
        Dim schema As String = Nothing
        If Not IO.File.Exists(file) Then schema = IO.File.ReadAllText(Path.ChangeExtension(file, ".sql"))

        Dim b As New SqliteConnectionStringBuilder
        b.DataSource = file
        _inner = New SqliteConnection(b.ConnectionString)
        _inner.Open()
        If schema IsNot Nothing Then
            Using tx = _inner.BeginTransaction(), cmd = _inner.CreateCommand()
                cmd.CommandText = schema
                cmd.ExecuteNonQuery()
                tx.Commit()
            End Using
        End If
    End Sub

    Public Overrides Sub Close()
        If _inner IsNot Nothing Then _inner.Close()
    End Sub

    Public Overrides Sub ChangeDatabase(databaseName As String)
        Throw New NotSupportedException()
    End Sub

    Protected Overrides Function BeginDbTransaction(isolationLevel As IsolationLevel) As DbTransaction
        Return _inner.BeginTransaction(isolationLevel)
    End Function

    Protected Overrides Function CreateDbCommand() As DbCommand
        Return New JetSqliteCommand With {.Connection = Me}
    End Function

    Protected Overrides Sub Dispose(disposing As Boolean)
        If disposing AndAlso _inner IsNot Nothing Then _inner.Dispose()
        MyBase.Dispose(disposing)
    End Sub

    Friend Function DateColumns(table As String) As List(Of String)
        Dim cols As List(Of String) = Nothing
        If Not _dateColumns.TryGetValue(table, cols) Then
            cols = New List(Of String)
            Using cmd = _inner.CreateCommand()
                cmd.CommandText = "PRAGMA table_info(""" & table.Replace("""", """""") & """)"
                Using rd = cmd.ExecuteReader()
                    While rd.Read()
                        If String.Equals(Convert.ToString(rd("type")), "DATETIME", StringComparison.OrdinalIgnoreCase) Then cols.Add(Convert.ToString(rd("name")))
                    End While
                End Using
            End Using
            _dateColumns(table) = cols
        End If
        Return cols
    End Function
End Class

Public NotInheritable Class JetSqliteCommand
    Inherits DbCommand

    Private _connection As JetSqliteConnection
    Private _transaction As DbTransaction
    ' The parameters live in a collection of an unused SQLite command, which gives callers the
    ' usual AddWithValue. They are bound by position when the command runs.
    Private ReadOnly _parameters As SqliteParameterCollection = New SqliteCommand().Parameters

    Public Overrides Property CommandText As String = ""
    Public Overrides Property CommandTimeout As Integer = 30
    Public Overrides Property CommandType As CommandType = CommandType.Text
    Public Overrides Property DesignTimeVisible As Boolean
    Public Overrides Property UpdatedRowSource As UpdateRowSource

    Protected Overrides Property DbConnection As DbConnection
        Get
            Return _connection
        End Get
        Set(value As DbConnection)
            _connection = DirectCast(value, JetSqliteConnection)
        End Set
    End Property

    Protected Overrides Property DbTransaction As DbTransaction
        Get
            Return _transaction
        End Get
        Set(value As DbTransaction)
            _transaction = value
        End Set
    End Property

    Protected Overrides ReadOnly Property DbParameterCollection As DbParameterCollection
        Get
            Return _parameters
        End Get
    End Property

    Protected Overrides Function CreateDbParameter() As DbParameter
        Return New SqliteParameter
    End Function

    ''' <summary>
    ''' A SQLite command for the connection, with the SQL rewritten and the parameters bound in
    ''' order: Jet binds "?" by position and ignores parameter names. Jet keeps date values to the
    ''' second, in the form the stored dates have here.
    ''' </summary>
    Private Function Build() As SqliteCommand
        Dim cmd = _connection.Inner.CreateCommand()
        cmd.CommandText = JetSql.Translate(CommandText, _connection)
        cmd.CommandTimeout = CommandTimeout
        cmd.Transaction = TryCast(_transaction, SqliteTransaction)
        For Each p As DbParameter In _parameters
            Dim v As Object = p.Value
            If TypeOf v Is Date Then v = CDate(v).ToString(JetSql.DateFormat, CultureInfo.InvariantCulture)
            Dim bound As New SqliteParameter
            bound.Value = v
            cmd.Parameters.Add(bound)
        Next
        Return cmd
    End Function

    Public Overrides Function ExecuteNonQuery() As Integer
        Using cmd = Build()
            Return cmd.ExecuteNonQuery()
        End Using
    End Function

    Public Overrides Function ExecuteScalar() As Object
        Using cmd = Build()
            Return cmd.ExecuteScalar()
        End Using
    End Function

    Protected Overrides Function ExecuteDbDataReader(behavior As CommandBehavior) As DbDataReader
        Return Build().ExecuteReader(behavior)
    End Function

    Public Overrides Sub Prepare()
    End Sub

    Public Overrides Sub Cancel()
    End Sub
End Class
