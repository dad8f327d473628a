Imports System.Data.OleDb

''' <summary>
''' Property bag for one PsWds row: a logon and password the user keeps for a website. The password
''' is stored encrypted and read back in plain text.
''' </summary>
Public Class ClsPsWds
    ''' <summary>
    ''' The key. Fetch sets it to the requested value even when no row matches, so after a failed
    ''' Fetch it still names that key while every other property is empty.
    ''' </summary>
    Public Property PsWdID As Guid
    Public Property UserID As Guid
    ''' <summary>
    ''' Text properties start as "" rather than Nothing. AddText turns "" into NULL and Text turns
    ''' NULL back into "", so an empty value comes back unchanged after a save and reload.
    ''' </summary>
    Public Property PassWordName As String = ""
    Public Property LogonID As String = ""
    ''' <summary>
    ''' Holds plain text in memory. AddParameters encrypts it on the way to the database and Fetch
    ''' decrypts it on the way back.
    ''' </summary>
    Public Property Pswd As String = ""
    Public Property Hint As String = ""

    ''' <summary>
    ''' OpenConnection replaces this on every call, either with a newly opened connection or with
    ''' the one ClsGlobal hands out.
    ''' </summary>
    Public SqlConnection As New OleDbConnection
    Public ErrorMessage As String
    ''' <summary>
    ''' Set once a connection string containing Server=tcp is seen and never reset, so from then on
    ''' the instance opens and closes its own connection for every call.
    ''' </summary>
    Private _forcenew As Boolean
    Public Property ConnectionStringDatabase As String = ""

    ''' <summary>
    ''' Criteria is raw SQL placed after WHERE, such as "UserId = '...'".
    ''' </summary>
    Public Function GetListPsWds(Optional ByVal Criteria As String = "") As DataView
        OpenConnection()
        Dim strCmd As String = "Select PsWds.* From PsWds "
        If Criteria <> "" Then
            strCmd += " Where " & Criteria
        End If
        Dim cmd As New OleDbCommand
        cmd.Connection = SqlConnection
        ' The statement is used as written only for ClsGlobal.ConnectionDatabase. Any other
        ' connection string sends it through ClsGlobal.AdaptSql first.
        If ConnectionStringDatabase = ClsGlobal.ConnectionDatabase Then
            cmd.CommandText = strCmd
        Else
            cmd.CommandText = ClsGlobal.AdaptSql(strCmd)
        End If
        Dim da As New OleDbDataAdapter(cmd), ds As New DataSet
        Dim dvw As DataView = Nothing
        ' A failed fill closes an own connection and rethrows. Fetch, Update, AddNew and Delete
        ' instead report an OleDbException through ErrorMessage.
        Try
            da.Fill(ds)
        Catch
            Closeconnection()
            Throw
        End Try
        If ds.Tables.Count > 0 Then
            dvw = ds.Tables(0).DefaultView
        End If
        GetListPsWds = dvw
        Closeconnection()
    End Function

    Public Function Fetch(ByVal PsWdID As Guid) As Boolean
        Try
            Clear()
            OpenConnection()
            ' Set after Clear and before the query, so the key is kept whichever way the lookup
            ' ends.
            Me.PsWdID = PsWdID
            Dim cmd As New OleDbCommand("Select * From PsWds Where PsWdID = ?", SqlConnection)
            ' Parameters.Add returns the parameter it added, so its Value is set in the same
            ' statement.
            cmd.Parameters.Add(New OleDbParameter("PsWdID", OleDbType.Guid)).Value = PsWdID
            Dim da As New OleDbDataAdapter(cmd), ds As New DataSet
            da.Fill(ds)
            ' Only exactly one row counts as found. Zero rows give False and leave the cleared
            ' properties.
            If ds.Tables.Count > 0 AndAlso ds.Tables(0).Rows.Count = 1 Then
                Dim Row As DataRow = ds.Tables(0).Rows(0)
                If Not IsDBNull(Row("UserID")) Then
                    UserID = New Guid(Convert.ToString(Row("UserID")))
                End If
                PassWordName = Text(Row, "PassWordName")
                LogonID = Text(Row, "LogonID")
                Pswd = Text(Row, "Pswd")
                Hint = Text(Row, "Hint")
                ' Only a non-empty value is decrypted, so a NULL or empty column stays "". Only
                ' OleDbException is caught below, so an exception from decryption reaches the
                ' caller.
                Dim cr As New CommonLib.CryptoCore
                If Pswd <> "" Then Pswd = cr.DecryptString(Pswd)
                Fetch = True
            Else
                Fetch = False
            End If
        Catch objException As OleDbException
            ErrorMessage = objException.Message
            Fetch = False
        End Try
        Closeconnection()
    End Function

    Public Function Update() As Boolean
        Try
            OpenConnection()
            Dim strSql As String = "Update PsWds Set [UserID] = ?, [PassWordName] = ?, [LogonID] = ?, [Pswd] = ?, [Hint] = ? Where [PsWdID] = ?"
            Dim myCommand As New OleDbCommand(strSql, SqlConnection)
            ' The five column parameters come first and the key last, matching the placeholders,
            ' because OLE DB binds ? by position and not by name.
            AddParameters(myCommand)
            myCommand.Parameters.Add(New OleDbParameter("PsWdID", OleDbType.Guid)).Value = PsWdID
            myCommand.ExecuteNonQuery()
            Update = True
        Catch objException As OleDbException
            Update = False
            ErrorMessage = objException.Message
        End Try
        Closeconnection()
    End Function

    ''' <summary>
    ''' Writes a new row under a fresh PsWdID, which is copied back into PsWdID.
    ''' </summary>
    Public Function AddNew() As Boolean
        Try
            OpenConnection()
            Dim strSql As String = "Insert Into PsWds ([PsWdID], [UserID], [PassWordName], [LogonID], [Pswd], [Hint]) Values (?, ?, ?, ?, ?, ?)"
            Dim myCommand As New OleDbCommand(strSql, SqlConnection)
            ' The new key reaches PsWdID only after the insert succeeds, so a failed insert leaves
            ' PsWdID as it was.
            Dim NewGuid As Guid = Guid.NewGuid
            ' The key parameter goes first, matching [PsWdID] at the head of the column list,
            ' ahead of the five that AddParameters adds.
            myCommand.Parameters.Add(New OleDbParameter("PsWdID", OleDbType.Guid)).Value = NewGuid
            AddParameters(myCommand)
            myCommand.ExecuteNonQuery()
            PsWdID = NewGuid
            AddNew = True
        Catch objException As OleDbException
            AddNew = False
            ErrorMessage = objException.Message
        End Try
        Closeconnection()
    End Function

    ''' <summary>
    ''' Removes the row of the current PsWdID.
    ''' </summary>
    Public Function Delete() As Boolean
        Try
            OpenConnection()
            Dim myCommand As New OleDbCommand("Delete From PsWds Where [PsWdID] = ?", SqlConnection)
            myCommand.Parameters.Add(New OleDbParameter("PsWdID", OleDbType.Guid)).Value = PsWdID
            ' The row count from ExecuteNonQuery is not checked, so True also comes back when no
            ' row had this key.
            myCommand.ExecuteNonQuery()
            Delete = True
        Catch objException As OleDbException
            Delete = False
            ErrorMessage = objException.Message
        End Try
        Closeconnection()
    End Function

    ''' <summary>
    ''' UserID and the text columns in the order Update and AddNew name them; "" is stored as NULL
    ''' and the password is encrypted.
    ''' </summary>
    Private Sub AddParameters(ByVal myCommand As OleDbCommand)
        Dim cr As New CommonLib.CryptoCore
        myCommand.Parameters.Add(New OleDbParameter("UserID", OleDbType.Guid)).Value = UserID
        AddText(myCommand, "PassWordName", PassWordName)
        AddText(myCommand, "LogonID", LogonID)
        ' An empty password is not encrypted. It reaches AddText as "" and is stored as NULL.
        AddText(myCommand, "Pswd", If(Pswd <> "", cr.EncryptString(Pswd), ""))
        AddText(myCommand, "Hint", Hint)
    End Sub

    Private Shared Sub AddText(ByVal myCommand As OleDbCommand, ByVal Column As String, ByVal Value As String)
        Dim Parameter As New OleDbParameter(Column, OleDbType.VarWChar)
        If Value <> "" Then
            Parameter.Value = Value
        Else
            Parameter.Value = DBNull.Value
        End If
        myCommand.Parameters.Add(Parameter)
    End Sub

    Public Sub Clear()
        PsWdID = Guid.Empty
        UserID = Guid.Empty
        PassWordName = ""
        LogonID = ""
        Pswd = ""
        Hint = ""
    End Sub

    Private Shared Function Text(ByVal Row As DataRow, ByVal Column As String) As String
        If IsDBNull(Row(Column)) Then Return ""
        Return Convert.ToString(Row(Column))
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
        ' InStr returns the 1-based position of the match or 0, and any non-zero position counts
        ' as True. For example, a string containing ";Server=tcp:myhost" gives a position above 0
        ' and switches the instance to its own connections.
        If InStr(1, connxstring.ToUpper(), "Server=tcp".ToUpper) Then
            _forcenew = True
        End If
        If _forcenew Then
            ' An own connection still open from an earlier call is reused instead of replaced.
            If SqlConnection.State <> ConnectionState.Open Then
                SqlConnection = New OleDbConnection
                ' The fallback string is written back into ConnectionStringDatabase, so later
                ' calls and the ConnectionDatabase comparison in GetListPsWds see the resolved
                ' string.
                If ConnectionStringDatabase = "" Then
                    ConnectionStringDatabase = ClsGlobal.GetConnectionString()
                End If
                SqlConnection.ConnectionString = ConnectionStringDatabase
                SqlConnection.Open()
            End If
        Else
            If ConnectionStringDatabase <> "" Then
                SqlConnection = ClsGlobal.GetConnection(ConnectionStringDatabase)
            Else
                SqlConnection = ClsGlobal.GetConnection()
            End If
        End If
    End Sub
End Class
