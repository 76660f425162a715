Imports System.Configuration
Imports System.Data.Common

Namespace Global.Com.Fennono.DigitalFilesToolKits.DataAcess

    ''' <summary>
    ''' How the log database is reached. frmDetailScreen sets both at start: 連結方式 4 with the
    ''' Jet connection string of AppSettings.logdb.
    ''' </summary>
    Public Class configuration
        Public Shared 連結方式 As Integer
        Public Shared 連結字串 As String
    End Class

    ''' <summary>
    ''' Runs SQL against the log database. Each call opens its own connection through the ADO.NET
    ''' provider named by the exe config key logdbProvider (an invariant name registered under
    ''' system.data/DbProviderFactories), using configuration.連結字串.
    ''' </summary>
    Public Class CommonDB

        ''' <summary>
        ''' A new, closed connection through the configured provider.
        ''' </summary>
        Public Shared Function CreateConnection(ByVal connectionString As String) As DbConnection
            Dim factory As DbProviderFactory = DbProviderFactories.GetFactory(ConfigurationManager.AppSettings("logdbProvider"))
            Dim cnn As DbConnection = factory.CreateConnection()
            cnn.ConnectionString = connectionString
            Return cnn
        End Function

        ''' <summary>
        ''' "Select cols From table", with " Where where" when where is not empty.
        ''' </summary>
        Public Shared Function [Select](ByVal cols As String, ByVal where As String, ByVal table As String) As DataTable
            Dim sql As String = "Select " & cols & " From " & table
            If where <> "" Then sql = sql & " Where " & where
            Return ExecuteSelectQuery(sql)
        End Function

        ''' <summary>
        ''' All rows of the query in a new DataTable, one column per result column, typed as the
        ''' provider reports it.
        ''' </summary>
        Public Shared Function ExecuteSelectQuery(ByVal sql As String) As DataTable
            Dim dt As New DataTable
            Using cnn As DbConnection = CreateConnection(configuration.連結字串)
                cnn.Open()
                Using cmd As DbCommand = cnn.CreateCommand()
                    cmd.CommandText = sql
                    Using rd As DbDataReader = cmd.ExecuteReader()
                        For i As Integer = 0 To rd.FieldCount - 1
                            dt.Columns.Add(rd.GetName(i), rd.GetFieldType(i))
                        Next
                        Dim values(rd.FieldCount - 1) As Object
                        While rd.Read()
                            rd.GetValues(values)
                            dt.Rows.Add(values)
                        End While
                    End Using
                End Using
            End Using
            Return dt
        End Function

        ''' <summary>
        ''' Runs an INSERT, UPDATE or DELETE and returns the number of rows it touched.
        ''' </summary>
        Public Shared Function ExecuteModifyQuery(ByVal sql As String) As Integer
            Using cnn As DbConnection = CreateConnection(configuration.連結字串)
                cnn.Open()
                Using cmd As DbCommand = cnn.CreateCommand()
                    cmd.CommandText = sql
                    Return cmd.ExecuteNonQuery()
                End Using
            End Using
        End Function

    End Class

End Namespace
