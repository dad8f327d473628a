Imports System.Text.RegularExpressions

''' <summary>
''' The database the program works on and its connections. MSAccesFile holds the open database: the
''' path of an Access file (.alb), or a connection string; one containing "Server=tcp" is a SQL
''' Server reached through OLE DB. The connections shared by the table classes stay open until
''' CloseConnection.
''' </summary>
Public Class ClsGlobal

    Private Const AccessProvider As String = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source="
    Private Shared ReadOnly Connections As New Dictionary(Of String, OleDbConnection)

    Public Shared Property MSAccesFile As String = ""

    ''' <summary>The connection string for an Access file.</summary>
    Public Shared Function buidconnectionStringAccess(ByVal Path As String) As String
        Return AccessProvider & Path & ";"
    End Function

    ''' <summary>A SQL Server connection string stays as it is; a file path becomes an Access connection string.</summary>
    Public Shared Function ToConnectionstring(ByVal Database As String) As String
        If IsSqlServerString(Database) Then Return Database
        Return buidconnectionStringAccess(Database)
    End Function

    Private Shared Function IsSqlServerString(ByVal Text As String) As Boolean
        Return InStr(1, Text, "Server=tcp", CompareMethod.Text) > 0
    End Function

    ''' <summary>The connection string of the open database.</summary>
    Public Shared Function GetConnectionString() As String
        Return ToConnectionstring(MSAccesFile)
    End Function

    ''' <summary>The connection string of the local database that holds the connections, browsers and history.</summary>
    Public Shared ReadOnly Property ConnectionDatabase() As String
        Get
            Return buidconnectionStringAccess(options.ConnectionDatabase)
        End Get
    End Property

    Public Shared Function IsSqlServer() As Boolean
        Return IsSqlServerString(MSAccesFile)
    End Function

    ''' <summary>The shared, open connection to the open database.</summary>
    Public Shared Function GetConnection() As OleDbConnection
        Return GetConnection(GetConnectionString())
    End Function

    ''' <summary>The shared, open connection for a connection string.</summary>
    Public Shared Function GetConnection(ByVal ConnectionString As String) As OleDbConnection
        Dim Connection As OleDbConnection = Nothing
        If Not Connections.TryGetValue(ConnectionString, Connection) Then
            Connection = New OleDbConnection(ConnectionString)
            Connections(ConnectionString) = Connection
        End If
        If Connection.State <> ConnectionState.Open Then Connection.Open()
        Return Connection
    End Function

    ''' <summary>Closes every shared connection.</summary>
    Public Shared Sub CloseConnection()
        For Each Connection As OleDbConnection In Connections.Values
            Connection.Close()
        Next
        Connections.Clear()
    End Sub

    ''' <summary>True when the open database can be opened.</summary>
    Public Shared Function TestConnection() As Boolean
        Try
            Using Connection As New OleDbConnection(GetConnectionString())
                Connection.Open()
            End Using
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Access SQL made fit for the open database: for SQL Server the guid literals {guid {...}}
    ''' become quoted strings and "Delete * from" becomes "Delete from".
    ''' </summary>
    Public Shared Function AdaptSql(ByVal Sql As String) As String
        If Not IsSqlServer() Then Return Sql
        Sql = Regex.Replace(Sql, "\{guid\s*\{([^}]*)\}\}", "'$1'", RegexOptions.IgnoreCase)
        Return Regex.Replace(Sql, "Delete\s+\*\s+from", "Delete from", RegexOptions.IgnoreCase)
    End Function

    ''' <summary>The rows a query on the open database returns.</summary>
    Public Shared Function Query(ByVal Sql As String) As DataView
        Dim Table As New DataTable
        Using Adapter As New OleDbDataAdapter(AdaptSql(Sql), GetConnection())
            Adapter.Fill(Table)
        End Using
        Return Table.DefaultView
    End Function

    ''' <summary>Runs a statement on the given database, or on the open one when ConnectionString is "".</summary>
    Public Shared Sub QueryNoView(ByVal Sql As String, ByVal ConnectionString As String)
        If ConnectionString = "" Then ConnectionString = GetConnectionString()
        Using Command As New OleDbCommand(AdaptSql(Sql), GetConnection(ConnectionString))
            Command.ExecuteNonQuery()
        End Using
    End Sub

End Class
