Imports System.Data.OleDb

''' <summary>
''' Reads the forbidden words (ForbiddenWords rows). SqlSpecial may replace
''' the whole Select, for example with a join on the user groups.
''' </summary>
Public Class ClsForbiddenWords
    Public SqlConnection As New OleDbConnection
    ''' <summary>
    ''' OpenConnection turns this on for any connection string holding "Server=tcp", whatever its
    ''' case, and nothing turns it off, so every later call uses an own connection.
    ''' </summary>
    Private _forcenew As Boolean
    Public Property ConnectionStringDatabase As String = ""
    Public Property SqlSpecial As String = ""

    ''' <summary>
    ''' Criteria is raw SQL placed after WHERE; "" adds none.
    ''' </summary>
    Public Function GetListForbiddenWords(Optional ByVal Criteria As String = "") As DataView
        OpenConnection()
        Dim strCmd As String
        If SqlSpecial = "" Then
            strCmd = "Select ForbiddenWords.* From ForbiddenWords "
        Else
            strCmd = SqlSpecial
        End If
        ' The Where clause is added after SqlSpecial too, so a replacement Select must not end in
        ' a way that blocks a following Where.
        If Criteria <> "" Then
            strCmd += " Where " & Criteria
        End If
        Dim cmd As New OleDbCommand
        cmd.Connection = SqlConnection
        ' The statement goes out unchanged only for the local ConnectionDatabase; otherwise
        ' AdaptSql rewrites guid literals and "Delete *" when the open database is SQL Server.
        If ConnectionStringDatabase = ClsGlobal.ConnectionDatabase Then
            cmd.CommandText = strCmd
        Else
            cmd.CommandText = ClsGlobal.AdaptSql(strCmd)
        End If
        Dim da As New OleDbDataAdapter(cmd), ds As New DataSet
        Dim dvw As DataView = Nothing
        Try
            da.Fill(ds)
        Catch
            Closeconnection()
            Throw
        End Try
        ' No result table leaves the return value Nothing.
        If ds.Tables.Count > 0 Then
            dvw = ds.Tables(0).DefaultView
        End If
        GetListForbiddenWords = dvw
        Closeconnection()
    End Function

    ''' <summary>
    ''' A shared connection is left open; only a connection this instance opened itself is closed.
    ''' </summary>
    Public Function Closeconnection()
        If _forcenew And SqlConnection.State = ConnectionState.Open Then
            SqlConnection.Close()
        End If
    End Function

    Private Sub OpenConnection()
        Dim connxstring As String
        If ConnectionStringDatabase = "" Then
            connxstring = ClsGlobal.GetConnectionString()
        Else
            connxstring = ConnectionStringDatabase
        End If
        ' Any nonzero InStr position converts to True; "Provider=SQLOLEDB;Server=tcp:host" gives
        ' 19.
        If InStr(1, connxstring.ToUpper(), "Server=tcp".ToUpper) Then
            _forcenew = True
        End If
        If _forcenew Then
            ' A connection this instance opened and that is still open is kept.
            If SqlConnection.State <> ConnectionState.Open Then
                SqlConnection = New OleDbConnection
                ' The global string is written back, so later calls compare and connect with it.
                If ConnectionStringDatabase = "" Then
                    ConnectionStringDatabase = ClsGlobal.GetConnectionString()
                End If
                SqlConnection.ConnectionString = ConnectionStringDatabase
                SqlConnection.Open()
            End If
        Else
            ' A shared connection from ClsGlobal, cached per connection string and opened there,
            ' is used instead.
            If ConnectionStringDatabase <> "" Then
                SqlConnection = ClsGlobal.GetConnection(ConnectionStringDatabase)
            Else
                SqlConnection = ClsGlobal.GetConnection()
            End If
        End If
    End Sub
End Class
