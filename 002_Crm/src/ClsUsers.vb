Imports System.Data.OleDb

''' <summary>
''' Property bag for one Users row: the logon data and the person's details. The password is stored
''' encrypted and read back in plain text.
''' </summary>
Public Class ClsUsers
    Public Property UserID As Guid
    ''' <summary>
    ''' Stays Guid.Empty after Fetch when the stored column is NULL.
    ''' </summary>
    Public Property UserGroupID As Guid
    Public Property Name As String = ""
    Public Property FirstName As String = ""
    Public Property Logon As String = ""
    ''' <summary>
    ''' Holds plain text in memory only: AddTextParameters encrypts it for the Update and Fetch
    ''' decrypts it after reading; an empty password skips both steps and is stored as NULL.
    ''' </summary>
    Public Property PassWord As String = ""
    Public Property Email As String = ""
    Public Property SecondEmail As String = ""
    Public Property CompanyName As String = ""
    Public Property JobTitle As String = ""
    Public Property Street As String = ""
    Public Property Zip As String = ""
    Public Property City As String = ""
    Public Property State As String = ""
    Public Property Country As String = ""
    Public Property PhoneHome As String = ""
    Public Property PhoneWork As String = ""
    Public Property MobilePhone As String = ""
    Public Property Fax As String = ""
    Public Property WebsiteHome As String = ""
    Public Property WebsiteProf As String = ""
    Public Property Free1 As String = ""
    Public Property Free2 As String = ""
    Public Property Free3 As String = ""
    Public Property Free4 As String = ""
    Public Property Free5 As String = ""

    ' The text columns in the order Update writes them.
    Private Shared ReadOnly TextColumns As String() = {"Name", "FirstName", "Logon", "PassWord", "Email",
        "SecondEmail", "CompanyName", "JobTitle", "Street", "Zip", "City", "State", "Country", "PhoneHome",
        "PhoneWork", "MobilePhone", "Fax", "WebsiteHome", "WebsiteProf", "Free1", "Free2", "Free3", "Free4", "Free5"}

    Public SqlConnection As New OleDbConnection
    Public ErrorMessage As String
    ''' <summary>
    ''' Turned on by OpenConnection when the connection string contains server=tcp in any case;
    ''' nothing here turns it off again, and while it is on Closeconnection closes after each
    ''' operation.
    ''' </summary>
    Private _forcenew As Boolean
    Public Property ConnectionStringDatabase As String = ""

    ''' <summary>
    ''' The ID of the user marked DefaultValue, or Guid.Empty when there is none.
    ''' </summary>
    Public Function GetDefaultID() As Guid
        ' Starts as Guid.Empty, the result for no matching row or a NULL key; nothing here catches
        ' exceptions, so query errors reach the caller.
        GetDefaultID = Guid.Empty
        OpenConnection()
        Dim cmd As New OleDbCommand("Select UserID From Users Where DefaultValue = ?", SqlConnection)
        cmd.Parameters.Add(New OleDbParameter("DefaultValue", OleDbType.Boolean)).Value = True
        Dim da As New OleDbDataAdapter(cmd), ds As New DataSet
        da.Fill(ds)
        ' With several rows marked DefaultValue, the first row Fill returns is used.
        If ds.Tables.Count > 0 AndAlso ds.Tables(0).Rows.Count > 0 Then
            If Not IsDBNull(ds.Tables(0).Rows(0)("UserID")) Then
                ' The key is read through its string form, so the column must hold text the Guid
                ' constructor accepts.
                GetDefaultID = New Guid(Convert.ToString(ds.Tables(0).Rows(0)("UserID")))
            End If
        End If
        Closeconnection()
    End Function

    ''' <summary>
    ''' Criteria is raw SQL placed after WHERE; the caller quotes its values.
    ''' </summary>
    Public Function GetListUsers(Optional ByVal Criteria As String = "") As DataView
        ' Fill errors close the connection and are rethrown, not stored in ErrorMessage.
        OpenConnection()
        Dim strCmd As String = "Select Users.* From Users "
        If Criteria <> "" Then
            strCmd += " Where " & Criteria
        End If
        Dim cmd As New OleDbCommand
        cmd.Connection = SqlConnection
        ' The SQL is sent as written only when this instance's connection string equals
        ' ClsGlobal.ConnectionDatabase; otherwise it is passed through ClsGlobal.AdaptSql first.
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
        GetListUsers = dvw
        Closeconnection()
    End Function

    Public Function Fetch(ByVal UserID As Guid) As Boolean
        Try
            ' Clearing first means a miss or failure leaves empty strings and Guid.Empty, not the
            ' previous user's data.
            Clear()
            OpenConnection()
            Me.UserID = UserID
            Dim cmd As New OleDbCommand("Select * From Users Where UserID = ?", SqlConnection)
            cmd.Parameters.Add(New OleDbParameter("UserID", OleDbType.Guid)).Value = UserID
            Dim da As New OleDbDataAdapter(cmd), ds As New DataSet
            da.Fill(ds)
            ' No row and several rows both return False without setting ErrorMessage.
            If ds.Tables.Count > 0 AndAlso ds.Tables(0).Rows.Count = 1 Then
                Dim Row As DataRow = ds.Tables(0).Rows(0)
                If Not IsDBNull(Row("UserGroupID")) Then
                    UserGroupID = New Guid(Convert.ToString(Row("UserGroupID")))
                End If
                ' Text turns NULL into "", the same value AddTextParameters turns back into NULL,
                ' so empty fields round-trip unchanged.
                Name = Text(Row, "Name")
                FirstName = Text(Row, "FirstName")
                Logon = Text(Row, "Logon")
                PassWord = Text(Row, "PassWord")
                Email = Text(Row, "Email")
                SecondEmail = Text(Row, "SecondEmail")
                CompanyName = Text(Row, "CompanyName")
                JobTitle = Text(Row, "JobTitle")
                Street = Text(Row, "Street")
                Zip = Text(Row, "Zip")
                City = Text(Row, "City")
                State = Text(Row, "State")
                Country = Text(Row, "Country")
                PhoneHome = Text(Row, "PhoneHome")
                PhoneWork = Text(Row, "PhoneWork")
                MobilePhone = Text(Row, "MobilePhone")
                Fax = Text(Row, "Fax")
                WebsiteHome = Text(Row, "WebsiteHome")
                WebsiteProf = Text(Row, "WebsiteProf")
                Free1 = Text(Row, "Free1")
                Free2 = Text(Row, "Free2")
                Free3 = Text(Row, "Free3")
                Free4 = Text(Row, "Free4")
                Free5 = Text(Row, "Free5")
                Dim cr As New CommonLib.CryptoCore
                ' Decryption runs only after all columns are read, and only for a non-empty value,
                ' matching AddTextParameters which never encrypts an empty password.
                If PassWord <> "" Then PassWord = cr.DecryptString(PassWord)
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
            ' Built from TextColumns, so the statement reads "Update Users Set [UserGroupID] = ?,
            ' [Name] = ?, [FirstName] = ?, ... [Free5] = ? Where [UserID] = ?" with 26
            ' placeholders: the group key, 24 text columns, then the user key.
            Dim strSql As String = "Update Users Set [UserGroupID] = ?"
            For Each Column As String In TextColumns
                strSql &= ", [" & Column & "] = ?"
            Next
            strSql &= " Where [UserID] = ?"
            Dim myCommand As New OleDbCommand(strSql, SqlConnection)
            ' Parameters must follow that placeholder order because OLE DB binds ? by position:
            ' group key first, text values next, user key last.
            myCommand.Parameters.Add(New OleDbParameter("UserGroupID", OleDbType.Guid)).Value = UserGroupID
            AddTextParameters(myCommand)
            myCommand.Parameters.Add(New OleDbParameter("UserID", OleDbType.Guid)).Value = UserID
            myCommand.ExecuteNonQuery()
            ' True means the statement ran without error, also when no row has this UserID.
            Update = True
        Catch objException As OleDbException
            Update = False
            ErrorMessage = objException.Message
        End Try
        Closeconnection()
    End Function

    ''' <summary>
    ''' One parameter per entry of TextColumns, in that order; "" is stored as NULL and the password
    ''' is encrypted.
    ''' </summary>
    Private Sub AddTextParameters(ByVal myCommand As OleDbCommand)
        Dim cr As New CommonLib.CryptoCore
        ' Values must list the properties in exactly the TextColumns order, since index i pairs
        ' column i with value i; a new column means editing both arrays and Fetch and Clear.
        Dim Values As String() = {Name, FirstName, Logon, If(PassWord <> "", cr.EncryptString(PassWord), ""), Email,
            SecondEmail, CompanyName, JobTitle, Street, Zip, City, State, Country, PhoneHome,
            PhoneWork, MobilePhone, Fax, WebsiteHome, WebsiteProf, Free1, Free2, Free3, Free4, Free5}
        For i As Integer = 0 To TextColumns.Length - 1
            Dim Parameter As New OleDbParameter(TextColumns(i), OleDbType.VarWChar)
            ' In VB a Nothing string compares equal to "", so Nothing and empty both go to the
            ' database as NULL.
            If Values(i) <> "" Then
                Parameter.Value = Values(i)
            Else
                Parameter.Value = DBNull.Value
            End If
            myCommand.Parameters.Add(Parameter)
        Next
    End Sub

    Public Sub Clear()
        UserID = Guid.Empty
        UserGroupID = Guid.Empty
        Name = "" : FirstName = "" : Logon = "" : PassWord = "" : Email = "" : SecondEmail = ""
        CompanyName = "" : JobTitle = "" : Street = "" : Zip = "" : City = "" : State = "" : Country = ""
        PhoneHome = "" : PhoneWork = "" : MobilePhone = "" : Fax = "" : WebsiteHome = "" : WebsiteProf = ""
        Free1 = "" : Free2 = "" : Free3 = "" : Free4 = "" : Free5 = ""
    End Sub

    Private Shared Function Text(ByVal Row As DataRow, ByVal Column As String) As String
        ' NULL reads as "", so after Fetch the String properties never hold Nothing.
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
        ' InStr returns the 1-based match position or 0, and VB treats any nonzero Integer as
        ' True; both sides are upper-cased, so Server=TCP and server=tcp match alike.
        If InStr(1, connxstring.ToUpper(), "Server=tcp".ToUpper) Then
            _forcenew = True
        End If
        If _forcenew Then
            ' A connection that is already open is reused whatever its source; only a closed one
            ' is replaced by a new OleDbConnection.
            If SqlConnection.State <> ConnectionState.Open Then
                SqlConnection = New OleDbConnection
                ' Copies the global string into the property, so later calls and the
                ' ConnectionDatabase comparison in GetListUsers see it.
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
