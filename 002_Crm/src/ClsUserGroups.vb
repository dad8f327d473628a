Imports System.Data.OleDb

''' <summary>
''' Property bag for one UserGroups row: the rights the members of a user group have.
''' </summary>
Public Class ClsUserGroups
    ''' <summary>
    ''' Fetch sets this before querying, so it keeps the requested ID even when no row matches.
    ''' </summary>
    Public Property UserGroupID As Guid
    Public Property Administrator As Boolean
    ''' <summary>The members see every item except those linked to their group.</summary>
    Public Property EveryThingExceptThis As Boolean
    Public Property ForbiddenIsAllowed As Boolean
    Public Property UserCanAddPrivateLinks As Boolean

    ''' <summary>
    ''' OpenConnection replaces this on each call, with a new OleDbConnection or with the one
    ''' ClsGlobal.GetConnection returns.
    ''' </summary>
    Public SqlConnection As New OleDbConnection
    Public ErrorMessage As String
    ''' <summary>
    ''' Turned on by OpenConnection when the connection string contains server=tcp in any case;
    ''' nothing here turns it off again.
    ''' </summary>
    Private _forcenew As Boolean
    ''' <summary>
    ''' When empty, the connection string from ClsGlobal.GetConnectionString is used; on the
    ''' _forcenew path OpenConnection copies that string in here.
    ''' </summary>
    Public Property ConnectionStringDatabase As String = ""

    ''' <summary>
    ''' Criteria is raw SQL placed after WHERE, such as "Administrator = True".
    ''' </summary>
    Public Function GetListUserGroups(Optional ByVal Criteria As String = "") As DataView
        ' Fill errors close the connection and are rethrown to the caller rather than stored in
        ' ErrorMessage as the other methods do.
        OpenConnection()
        Dim strCmd As String = "Select UserGroups.* From UserGroups "
        If Criteria <> "" Then
            strCmd += " Where " & Criteria
        End If
        Dim cmd As New OleDbCommand
        cmd.Connection = SqlConnection
        ' The statement is sent as written only when this instance's connection string equals
        ' ClsGlobal.ConnectionDatabase; for any other database it is passed through
        ' ClsGlobal.AdaptSql first.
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
        If ds.Tables.Count > 0 Then
            dvw = ds.Tables(0).DefaultView
        End If
        GetListUserGroups = dvw
        Closeconnection()
    End Function

    Public Function Fetch(ByVal UserGroupID As Guid) As Boolean
        Try
            ' Clearing first means a miss or failure leaves all flags False and no values from the
            ' previously loaded group.
            Clear()
            OpenConnection()
            Me.UserGroupID = UserGroupID
            Dim cmd As New OleDbCommand("Select * From UserGroups Where UserGroupID = ?", SqlConnection)
            cmd.Parameters.Add(New OleDbParameter("UserGroupID", OleDbType.Guid)).Value = UserGroupID
            Dim da As New OleDbDataAdapter(cmd), ds As New DataSet
            da.Fill(ds)
            ' No row and more than one row both give False, and neither sets ErrorMessage, which
            ' only an OleDbException does.
            If ds.Tables.Count > 0 AndAlso ds.Tables(0).Rows.Count = 1 Then
                Dim Row As DataRow = ds.Tables(0).Rows(0)
                Administrator = Flag(Row, "Administrator")
                EveryThingExceptThis = Flag(Row, "EveryThingExceptThis")
                ForbiddenIsAllowed = Flag(Row, "ForbiddenIsAllowed")
                UserCanAddPrivateLinks = Flag(Row, "UserCanAddPrivateLinks")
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
            Dim strSql As String = "Update UserGroups Set [Administrator] = ?, [EveryThingExceptThis] = ?, " &
                "[ForbiddenIsAllowed] = ?, [UserCanAddPrivateLinks] = ? Where [UserGroupID] = ?"
            Dim myCommand As New OleDbCommand(strSql, SqlConnection)
            ' OLE DB binds ? placeholders by position, so the four flags must be added in the
            ' SET-list order before the key that fills the WHERE placeholder.
            AddFlagParameters(myCommand)
            myCommand.Parameters.Add(New OleDbParameter("UserGroupID", OleDbType.Guid)).Value = UserGroupID
            myCommand.ExecuteNonQuery()
            ' True means the statement ran without error, also when no row has this UserGroupID.
            Update = True
        Catch objException As OleDbException
            Update = False
            ErrorMessage = objException.Message
        End Try
        Closeconnection()
    End Function

    ''' <summary>
    ''' Writes a new row under a fresh UserGroupID, which is copied back into UserGroupID.
    ''' </summary>
    Public Function AddNew() As Boolean
        Try
            OpenConnection()
            Dim strSql As String = "Insert Into UserGroups ([UserGroupID], [Administrator], [EveryThingExceptThis], " &
                "[ForbiddenIsAllowed], [UserCanAddPrivateLinks]) Values (?, ?, ?, ?, ?)"
            Dim myCommand As New OleDbCommand(strSql, SqlConnection)
            Dim NewGuid As Guid = Guid.NewGuid
            ' The key is added first because it is the first column of the INSERT list;
            ' AddFlagParameters then fills the remaining four in order.
            myCommand.Parameters.Add(New OleDbParameter("UserGroupID", OleDbType.Guid)).Value = NewGuid
            AddFlagParameters(myCommand)
            myCommand.ExecuteNonQuery()
            ' The new key is copied back only after ExecuteNonQuery succeeds, so a failed insert
            ' leaves UserGroupID unchanged.
            UserGroupID = NewGuid
            AddNew = True
        Catch objException As OleDbException
            AddNew = False
            ErrorMessage = objException.Message
        End Try
        Closeconnection()
    End Function

    Private Sub AddFlagParameters(ByVal myCommand As OleDbCommand)
        myCommand.Parameters.Add(New OleDbParameter("Administrator", OleDbType.Boolean)).Value = Administrator
        myCommand.Parameters.Add(New OleDbParameter("EveryThingExceptThis", OleDbType.Boolean)).Value = EveryThingExceptThis
        myCommand.Parameters.Add(New OleDbParameter("ForbiddenIsAllowed", OleDbType.Boolean)).Value = ForbiddenIsAllowed
        myCommand.Parameters.Add(New OleDbParameter("UserCanAddPrivateLinks", OleDbType.Boolean)).Value = UserCanAddPrivateLinks
    End Sub

    Public Sub Clear()
        UserGroupID = Guid.Empty
        Administrator = False
        EveryThingExceptThis = False
        ForbiddenIsAllowed = False
        UserCanAddPrivateLinks = False
    End Sub

    Private Shared Function Flag(ByVal Row As DataRow, ByVal Column As String) As Boolean
        ' A NULL column reads as False; other values go through Convert.ToBoolean.
        If IsDBNull(Row(Column)) Then Return False
        Return Convert.ToBoolean(Row(Column))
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
        ' InStr returns the 1-based match position or 0, and VB treats any nonzero Integer as
        ' True; both sides are upper-cased, so Server=TCP and server=tcp match alike.
        If InStr(1, connxstring.ToUpper(), "Server=tcp".ToUpper) Then
            _forcenew = True
        End If
        If _forcenew Then
            If SqlConnection.State <> ConnectionState.Open Then
                SqlConnection = New OleDbConnection
                ' Writes the global string into the property, so later calls and the
                ' ConnectionDatabase comparison in GetListUserGroups see it.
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
