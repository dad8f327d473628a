Imports System.Data.OleDb

''' <summary>
''' Writes one History row: a page the user visited, with its title and the time of the visit.
''' </summary>
Public Class ClsHistory
    Public Property UserID As Guid
    Public Property Url As String = ""
    Public Property NameUrl As String = ""
    Public Property NavigateDate As Date
    ''' <summary>The day of the visit, without the time.</summary>
    Public Property NavigateDateBack As Date

    ''' <summary>
    ''' Replaced by OpenConnection on each call: with a fresh connection in forced mode, otherwise
    ''' with the one ClsGlobal.GetConnection returns.
    ''' </summary>
    Public SqlConnection As New OleDbConnection
    ''' <summary>
    ''' Set True by OpenConnection when the connection string contains "Server=tcp" in any letter
    ''' case, and never set back to False.
    ''' </summary>
    Private _forcenew As Boolean
    Public Property ConnectionStringDatabase As String = ""

    ''' <summary>
    ''' An empty ConnectionString makes OpenConnection fall back to ClsGlobal.GetConnectionString.
    ''' </summary>
    Sub New(ByVal ConnectionString As String)
        ConnectionStringDatabase = ConnectionString
    End Sub

    ''' <summary>
    ''' Writes a new row under a fresh HistoryID. "" is stored as NULL.
    ''' </summary>
    Public Function AddNew() As Boolean
        Try
            OpenConnection()
            ' OLE DB binds the ? placeholders by position, so the parameters below must be added
            ' in this column order.
            Dim strSql As String = "Insert Into History ([HistoryID], [UserID], [Url], [NameUrl], [NavigateDate], [NavigateDateBack]) Values (?, ?, ?, ?, ?, ?)"
            Dim myCommand As New OleDbCommand(strSql, SqlConnection)
            ' Each call makes a new key that is not kept anywhere, so calling AddNew twice writes
            ' two rows.
            myCommand.Parameters.Add(New OleDbParameter("HistoryID", OleDbType.Guid)).Value = Guid.NewGuid
            myCommand.Parameters.Add(New OleDbParameter("UserID", OleDbType.Guid)).Value = UserID
            myCommand.Parameters.Add(New OleDbParameter("Url", OleDbType.VarWChar)).Value = If(Url <> "", CObj(Url), DBNull.Value)
            myCommand.Parameters.Add(New OleDbParameter("NameUrl", OleDbType.VarWChar)).Value = If(NameUrl <> "", CObj(NameUrl), DBNull.Value)
            myCommand.Parameters.Add(New OleDbParameter("NavigateDate", OleDbType.Date)).Value = NavigateDate
            myCommand.Parameters.Add(New OleDbParameter("NavigateDateBack", OleDbType.Date)).Value = NavigateDateBack
            myCommand.ExecuteNonQuery()
            ' Only OleDbException is caught: any other exception reaches the caller and
            ' Closeconnection is skipped.
            AddNew = True
        Catch objException As OleDbException
            AddNew = False
        End Try
        Closeconnection()
    End Function

    ''' <summary>
    ''' Every History row, of all users.
    ''' </summary>
    Public Function GetListHistory() As DataView
        ' Called outside the Try, so a failure to open reaches the caller directly.
        OpenConnection()
        Dim da As New OleDbDataAdapter(New OleDbCommand("Select History.* From History ", SqlConnection)), ds As New DataSet
        Dim dvw As DataView = Nothing
        Try
            da.Fill(ds)
        Catch
            Closeconnection()
            Throw
        End Try
        ' With no table filled the result stays Nothing.
        If ds.Tables.Count > 0 Then
            dvw = ds.Tables(0).DefaultView
        End If
        GetListHistory = dvw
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
        ' InStr returns the match position, and any nonzero position counts as True; for example
        ' "...;Server=tcp:host" forces a connection of this instance's own.
        If InStr(1, connxstring.ToUpper(), "Server=tcp".ToUpper) Then
            _forcenew = True
        End If
        If _forcenew Then
            ' A connection that is still open is reused, not replaced.
            If SqlConnection.State <> ConnectionState.Open Then
                SqlConnection = New OleDbConnection
                ' Stores the global string, so later calls on this instance use it directly.
                If ConnectionStringDatabase = "" Then
                    ConnectionStringDatabase = ClsGlobal.GetConnectionString()
                End If
                SqlConnection.ConnectionString = ConnectionStringDatabase
                SqlConnection.Open()
            End If
        Else
            ' In shared mode the connection is never closed by Closeconnection.
            If ConnectionStringDatabase <> "" Then
                SqlConnection = ClsGlobal.GetConnection(ConnectionStringDatabase)
            Else
                SqlConnection = ClsGlobal.GetConnection()
            End If
        End If
    End Sub
End Class
