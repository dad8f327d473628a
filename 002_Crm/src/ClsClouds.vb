Imports System.ComponentModel
Imports System.Data.OleDb

''' <summary>
''' Property bag for one Clouds row (a web application opened in its own tab, with its logon
''' details), plus the list query. An instance holds one record at a time; Fetch, Clear and
''' ImportDataView overwrite its properties. Most database failures come back as False with
''' ErrorMessage set.
''' </summary>
Public Class ClsClouds
    ''' <summary>
    ''' Cached result of the last GetListClouds call, with whatever criteria that call used.
    ''' </summary>
    Private GlDataView As DataView

    ''' <summary>
    ''' Key of the loaded record. Fetch sets it to the requested ID even when no row matches, and
    ''' AddNew replaces it with a fresh Guid unless NoNewGuid is set.
    ''' </summary>
    Private _CloudID As Guid
    ''' <summary>
    ''' CheckData limits it to 50 characters, the same size AddParameters gives the Name parameter.
    ''' </summary>
    Private _Name As String = ""
    ''' <summary>
    ''' CheckData limits it to 250 characters, the same as the Url parameter size.
    ''' </summary>
    Private _Url As String = ""
    Private _Description As String = ""
    ''' <summary>
    ''' GetListClouds joins on it to Groups.GroupID to supply GroupsGroupName. AddParameters always
    ''' writes it as a Guid value, never as NULL.
    ''' </summary>
    Private _GroupID As Guid
    Private _Logon As String = ""
    ''' <summary>
    ''' Holds plain text while in memory. Only the database column holds the encrypted form:
    ''' AddParameters produces it and Fetch undoes it.
    ''' </summary>
    Private _PassWord As String = ""
    Private _Hint As String = ""
    Private _LogonHTMLFiekd As String = ""
    Private _PasswordHTMLFiekd As String = ""
    Private _ShowLogonScreen As Boolean
    Private _SecuredConnection As Boolean
    Private _PopupBlocker As Boolean
    Private _PopupInNewTab As Boolean
    Private _NavigationHide As Boolean
    Private _NewWindowSametab As Boolean
    Private _ConfirmationBeforeClose As Boolean
    Private _DefaultBrowser As Boolean
    Private _NeverClose As Boolean
    Private _Hidden As Boolean
    ''' <summary>
    ''' CheckData limits it to 255 characters, matching its parameter size.
    ''' </summary>
    Private _ImageBlock As String = ""
    ''' <summary>
    ''' Kept as Long, but bound as a 32-bit OleDbType.Integer parameter and read back with
    ''' Convert.ToInt64.
    ''' </summary>
    Private _WidthTab As Long
    Private _PrivateItem As Boolean
    Private _UserID As Guid
    ''' <summary>
    ''' The row's place in the list. AddNew replaces whatever is set here with GetNewSequence, so
    ''' only Update stores a caller's own value.
    ''' </summary>
    Private _Sequence As Long

    ' Connection
    Public SqlConnection As New OleDbConnection
    ''' <summary>
    ''' Holds the message of the last failure. Success never clears it.
    ''' </summary>
    Public ErrorMessage As String

    ''' <summary>
    ''' Empty means the string from ClsGlobal.GetConnectionString. In forced mode OpenConnection
    ''' writes that string in here, so afterwards the property is no longer empty.
    ''' </summary>
    Private _ConnectionStringDatabase As String = ""
    Public Property ConnectionStringDatabase() As String
        Get
            Return _ConnectionStringDatabase
        End Get
        Set(ByVal Value As String)
            _ConnectionStringDatabase = Value
        End Set
    End Property

    ''' <summary>
    ''' When True, each operation opens its own OleDbConnection and closes it afterwards. When
    ''' False, the connection comes from ClsGlobal.GetConnection and is left open. OpenConnection
    ''' turns it on for a connection string containing "Server=tcp" and never off.
    ''' </summary>
    Private _forcenew As Boolean

    ''' <summary>
    ''' Nothing is opened here. The first operation opens a connection through OpenConnection, using
    ''' the global string unless ConnectionStringDatabase was set first.
    ''' </summary>
    Sub New()
    End Sub

    ''' <summary>
    ''' True when Clouds has at least one row; no security clause is applied. Any error, including
    ''' a failed open, returns False.
    ''' </summary>
    Public Function HasItems() As Boolean
        ' Every exception is caught, not only OleDbException. A caller cannot tell an empty table
        ' from a database that could not be reached.
        Try
            OpenConnection()
            ' Top 1 keeps the read to at most one row, which is enough for a yes or no answer.
            Dim cmd As New OleDbCommand("Select Top 1 CloudID from Clouds", SqlConnection)
            Dim da As New OleDbDataAdapter(cmd)
            Dim ds As New DataSet()
            da.Fill(ds)
            ' AndAlso keeps Tables(0) from being read when Fill produced no table.
            HasItems = ds.Tables.Count > 0 AndAlso ds.Tables(0).DefaultView.Count > 0
        Catch ex As Exception
            HasItems = False
        End Try
        ' It sits after the Try block, so it runs both after success and after a caught error.
        Closeconnection()
    End Function

    ''' <summary>
    ''' Loads the Clouds rows with the group name joined in as GroupsGroupName. Criteria is raw SQL
    ''' placed after WHERE, so it may name the joined table, e.g. "Groups.GroupID = {guid {...}}",
    ''' and the caller must quote any values in it. For a user who is not an administrator the
    ''' ClsCriteria security clause is added. The result also replaces the cached list. Database
    ''' errors close the connection and reach the caller.
    ''' </summary>
    Public Function GetListClouds(Optional ByVal Criteria As String = "") As DataView
        Dim Dvw As DataView = Nothing
        ' Unlike in Fetch, the open is not inside a Try here, so a failure to connect reaches the
        ' caller as an exception.
        OpenConnection()

        Dim cmd As New OleDbCommand()
        Dim da As OleDbDataAdapter
        Dim Ds As DataSet
        Dim SqlCommand As String

        cmd.Connection = SqlConnection
        cmd.CommandType = CommandType.Text

        SqlCommand = "Select  Clouds.* "
        SqlCommand += ", Groups.GroupName as GroupsGroupName "
        SqlCommand += " From Clouds "
        ' The left join keeps clouds with no group, or with a GroupID that matches no Groups row;
        ' their GroupsGroupName is NULL.
        SqlCommand += " left join  Groups on Clouds.GroupID = Groups.GroupID "

        If Criteria <> "" Then
            ' The criteria are pasted into the text, not bound as parameters. Example: Criteria
            ' "Clouds.Hidden = False" ends the statement with "... Clouds.GroupID = Groups.GroupID
            ' Where Clouds.Hidden = False".
            SqlCommand = SqlCommand & " Where " & Criteria
        End If

        'Security Clause
        If user.Administrator = False Then
            ' The security step works on the complete statement, so it runs only after the
            ' caller's criteria have been appended.
            Dim SqlCr As New ClsCriteria(SqlCommand)
            SqlCr.AddWhere("Clouds", "CloudID")
            SqlCommand = SqlCr.SqlOutput
        End If

        ' Only the default database gets the statement unchanged; any other database gets it
        ' through ClsGlobal.AdaptSql.
        If ConnectionStringDatabase = ClsGlobal.ConnectionDatabase Then
            cmd.CommandText = SqlCommand
        Else
            cmd.CommandText = ClsGlobal.AdaptSql(SqlCommand)
        End If

        da = New OleDbDataAdapter(cmd)
        Ds = New DataSet()
        ' This Try only closes a forced connection before the exception is passed on. GlDataView
        ' keeps its earlier value, because the assignment below is never reached.
        Try
            da.Fill(Ds)
        Catch
            Closeconnection()
            Throw
        End Try

        If Ds.Tables.Count > 0 Then
            Dvw = Ds.Tables(0).DefaultView
        End If
        ' The cache now holds this possibly filtered view. DvwClouds returns it until ResetList or
        ' another GetListClouds call replaces it.
        GlDataView = Dvw
        GetListClouds = Dvw
        Closeconnection()
    End Function

    ''' <summary>
    ''' Only a connection this instance opened for itself (forced mode) is closed; a connection
    ''' from ClsGlobal.GetConnection is left open.
    ''' </summary>
    Public Function Closeconnection()
        If _forcenew Then
            If SqlConnection.State = ConnectionState.Open Then
                SqlConnection.Close()
            End If
        End If
    End Function

    Private Sub OpenConnection()
        Dim ConString As String
        ' An empty property defers to ClsGlobal.GetConnectionString, so the test below looks at
        ' the string that will actually be used.
        If ConnectionStringDatabase = "" Then
            ConString = ClsGlobal.GetConnectionString
        Else
            ConString = ConnectionStringDatabase
        End If
        ' InStr returns a 1-based position or 0, and any nonzero position counts as True;
        ' upper-casing both sides ignores case. Example: "Provider=SQLOLEDB;server=TCP:db,1433"
        ' finds SERVER=TCP at position 19, so forced mode starts.
        If InStr(1, ConString.ToUpper, "Server=tcp".ToUpper) Then
            _forcenew = True
        End If
        If _forcenew Then
            ' A connection that is still open is reused as it is. Otherwise a new OleDbConnection
            ' object replaces the old one rather than reopening it.
            If SqlConnection.State <> ConnectionState.Open Then
                SqlConnection = New OleDbConnection()
                If ConnectionStringDatabase = "" Then
                    ' Once the global string is written into the property, later forced opens skip
                    ' this lookup. It also changes what GetListClouds compares with
                    ' ClsGlobal.ConnectionDatabase.
                    ConnectionStringDatabase = ClsGlobal.GetConnectionString
                End If
                SqlConnection.ConnectionString = ConnectionStringDatabase
                SqlConnection.Open()
            End If
        Else
            If ConnectionStringDatabase <> "" Then
                ' Shared mode: each call takes the connection object from ClsGlobal, and this
                ' class never closes it.
                SqlConnection = ClsGlobal.GetConnection(ConnectionStringDatabase)
            Else
                SqlConnection = ClsGlobal.GetConnection()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Adds one parameter per column, in the column order of Update and AddNew: OLE DB binds
    ''' parameters by position, for both placeholder styles. Empty strings are written as NULL,
    ''' which Fetch reads back as "".
    ''' PassWord is written encrypted; the property itself keeps the plain text.
    ''' </summary>
    Private Sub AddParameters(ByVal myCommand As OleDbCommand)
        ' A CryptoCore is created on each call and used only for the PassWord value.
        Dim cr As New CommonLib.CryptoCore
        'Name
        myCommand.Parameters.Add(New OleDbParameter("Name", OleDbType.VarWChar))
        myCommand.Parameters("Name").Size = 50
        If Name <> "" Then
            myCommand.Parameters("Name").Value = Name
        Else
            myCommand.Parameters("Name").Value = DBNull.Value
        End If
        'Url
        myCommand.Parameters.Add(New OleDbParameter("Url", OleDbType.VarWChar))
        myCommand.Parameters("Url").Size = 250
        If Url <> "" Then
            myCommand.Parameters("Url").Value = Url
        Else
            myCommand.Parameters("Url").Value = DBNull.Value
        End If
        'Description
        myCommand.Parameters.Add(New OleDbParameter("Description", OleDbType.VarWChar))
        If Description <> "" Then
            myCommand.Parameters("Description").Value = Description
        Else
            myCommand.Parameters("Description").Value = DBNull.Value
        End If
        'GroupID
        myCommand.Parameters.Add(New OleDbParameter("GroupID", OleDbType.Guid))
        ' GroupID gets no empty check, unlike the strings. The Guid is always written as a value.
        myCommand.Parameters("GroupID").Value = GroupID
        'Logon
        myCommand.Parameters.Add(New OleDbParameter("Logon", OleDbType.VarWChar))
        If Logon <> "" Then
            myCommand.Parameters("Logon").Value = Logon
        Else
            myCommand.Parameters("Logon").Value = DBNull.Value
        End If
        'PassWord
        myCommand.Parameters.Add(New OleDbParameter("PassWord", OleDbType.VarWChar))
        If PassWord <> "" Then
            ' Example: PassWord "abc" is stored as cr.EncryptString("abc"), while the PassWord
            ' property keeps "abc".
            myCommand.Parameters("PassWord").Value = cr.EncryptString(PassWord)
        Else
            myCommand.Parameters("PassWord").Value = DBNull.Value
        End If
        'Hint
        myCommand.Parameters.Add(New OleDbParameter("Hint", OleDbType.VarWChar))
        If Hint <> "" Then
            myCommand.Parameters("Hint").Value = Hint
        Else
            myCommand.Parameters("Hint").Value = DBNull.Value
        End If
        'LogonHTMLFiekd
        myCommand.Parameters.Add(New OleDbParameter("LogonHTMLFiekd", OleDbType.VarWChar))
        If LogonHTMLFiekd <> "" Then
            myCommand.Parameters("LogonHTMLFiekd").Value = LogonHTMLFiekd
        Else
            myCommand.Parameters("LogonHTMLFiekd").Value = DBNull.Value
        End If
        'PasswordHTMLFiekd
        myCommand.Parameters.Add(New OleDbParameter("PasswordHTMLFiekd", OleDbType.VarWChar))
        If PasswordHTMLFiekd <> "" Then
            myCommand.Parameters("PasswordHTMLFiekd").Value = PasswordHTMLFiekd
        Else
            myCommand.Parameters("PasswordHTMLFiekd").Value = DBNull.Value
        End If
        'ShowLogonScreen
        myCommand.Parameters.Add(New OleDbParameter("ShowLogonScreen", OleDbType.Boolean))
        myCommand.Parameters("ShowLogonScreen").Value = ShowLogonScreen
        'SecuredConnection
        myCommand.Parameters.Add(New OleDbParameter("SecuredConnection", OleDbType.Boolean))
        myCommand.Parameters("SecuredConnection").Value = SecuredConnection
        'PopupBlocker
        myCommand.Parameters.Add(New OleDbParameter("PopupBlocker", OleDbType.Boolean))
        myCommand.Parameters("PopupBlocker").Value = PopupBlocker
        'PopupInNewTab
        myCommand.Parameters.Add(New OleDbParameter("PopupInNewTab", OleDbType.Boolean))
        myCommand.Parameters("PopupInNewTab").Value = PopupInNewTab
        'NavigationHide
        myCommand.Parameters.Add(New OleDbParameter("NavigationHide", OleDbType.Boolean))
        myCommand.Parameters("NavigationHide").Value = NavigationHide
        'NewWindowSametab
        myCommand.Parameters.Add(New OleDbParameter("NewWindowSametab", OleDbType.Boolean))
        myCommand.Parameters("NewWindowSametab").Value = NewWindowSametab
        'ConfirmationBeforeClose
        myCommand.Parameters.Add(New OleDbParameter("ConfirmationBeforeClose", OleDbType.Boolean))
        myCommand.Parameters("ConfirmationBeforeClose").Value = ConfirmationBeforeClose
        'DefaultBrowser
        myCommand.Parameters.Add(New OleDbParameter("DefaultBrowser", OleDbType.Boolean))
        myCommand.Parameters("DefaultBrowser").Value = DefaultBrowser
        'NeverClose
        myCommand.Parameters.Add(New OleDbParameter("NeverClose", OleDbType.Boolean))
        myCommand.Parameters("NeverClose").Value = NeverClose
        'Hidden
        myCommand.Parameters.Add(New OleDbParameter("Hidden", OleDbType.Boolean))
        myCommand.Parameters("Hidden").Value = Hidden
        'ImageBlock
        myCommand.Parameters.Add(New OleDbParameter("ImageBlock", OleDbType.VarWChar))
        myCommand.Parameters("ImageBlock").Size = 255
        If ImageBlock <> "" Then
            myCommand.Parameters("ImageBlock").Value = ImageBlock
        Else
            myCommand.Parameters("ImageBlock").Value = DBNull.Value
        End If
        'WidthTab
        myCommand.Parameters.Add(New OleDbParameter("WidthTab", OleDbType.Integer))
        ' WidthTab and Sequence are Long properties bound here as 32-bit Integer parameters.
        myCommand.Parameters("WidthTab").Value = WidthTab
        'PrivateItem
        myCommand.Parameters.Add(New OleDbParameter("PrivateItem", OleDbType.Boolean))
        myCommand.Parameters("PrivateItem").Value = PrivateItem
        'UserID
        myCommand.Parameters.Add(New OleDbParameter("UserID", OleDbType.Guid))
        myCommand.Parameters("UserID").Value = UserID
        'Sequence
        myCommand.Parameters.Add(New OleDbParameter("Sequence", OleDbType.Integer))
        myCommand.Parameters("Sequence").Value = Sequence
    End Sub

    ''' <summary>
    ''' Writes every field to the row with the current CloudID. True means the statement ran, even
    ''' if no row had that key.
    ''' </summary>
    Public Function Update() As Boolean
        ' Checking first means an oversized field fails before a connection is opened or a
        ' statement is built.
        If Not CheckData() Then
            Update = False
            Exit Function
        End If

        Try
            OpenConnection()

            Dim strSQL As String
            strSQL = "Update Clouds Set "
            ' Both branches set the same 24 columns in the same order. Only the placeholder style
            ' differs: named @ markers when IsSqlServer is False, ? markers otherwise.
            If ClsGlobal.IsSqlServer = False Then
                strSQL += "[Name] = @Name,"
                strSQL += "[Url] = @Url,"
                strSQL += "[Description] = @Description,"
                strSQL += "[GroupID] = @GroupID,"
                strSQL += "[Logon] = @Logon,"
                strSQL += "[PassWord] = @PassWord,"
                strSQL += "[Hint] = @Hint,"
                strSQL += "[LogonHTMLFiekd] = @LogonHTMLFiekd,"
                strSQL += "[PasswordHTMLFiekd] = @PasswordHTMLFiekd,"
                strSQL += "[ShowLogonScreen] = @ShowLogonScreen,"
                strSQL += "[SecuredConnection] = @SecuredConnection,"
                strSQL += "[PopupBlocker] = @PopupBlocker,"
                strSQL += "[PopupInNewTab] = @PopupInNewTab,"
                strSQL += "[NavigationHide] = @NavigationHide,"
                strSQL += "[NewWindowSametab] = @NewWindowSametab,"
                strSQL += "[ConfirmationBeforeClose] = @ConfirmationBeforeClose,"
                strSQL += "[DefaultBrowser] = @DefaultBrowser,"
                strSQL += "[NeverClose] = @NeverClose,"
                strSQL += "[Hidden] = @Hidden,"
                strSQL += "[ImageBlock] = @ImageBlock,"
                strSQL += "[WidthTab] = @WidthTab,"
                strSQL += "[PrivateItem] = @PrivateItem,"
                strSQL += "[UserID] = @UserID,"
                strSQL += "[Sequence] = @Sequence"
            Else
                strSQL += "[Name] = ?,"
                strSQL += "[Url] = ?,"
                strSQL += "[Description] = ?,"
                strSQL += "[GroupID] = ?,"
                strSQL += "[Logon] = ?,"
                strSQL += "[PassWord] = ?,"
                strSQL += "[Hint] = ?,"
                strSQL += "[LogonHTMLFiekd] = ?,"
                strSQL += "[PasswordHTMLFiekd] = ?,"
                strSQL += "[ShowLogonScreen] = ?,"
                strSQL += "[SecuredConnection] = ?,"
                strSQL += "[PopupBlocker] = ?,"
                strSQL += "[PopupInNewTab] = ?,"
                strSQL += "[NavigationHide] = ?,"
                strSQL += "[NewWindowSametab] = ?,"
                strSQL += "[ConfirmationBeforeClose] = ?,"
                strSQL += "[DefaultBrowser] = ?,"
                strSQL += "[NeverClose] = ?,"
                strSQL += "[Hidden] = ?,"
                strSQL += "[ImageBlock] = ?,"
                strSQL += "[WidthTab] = ?,"
                strSQL += "[PrivateItem] = ?,"
                strSQL += "[UserID] = ?,"
                strSQL += "[Sequence] = ?"
            End If
            If ClsGlobal.IsSqlServer = False Then
                strSQL = strSQL & " Where [CloudID] = @CloudID"
            Else
                strSQL = strSQL & " Where [CloudID] = ?"
            End If

            Dim myCommand As New OleDbCommand(strSQL, SqlConnection)
            ' AddParameters supplies the 24 Set values in the order of the Set list above. That is
            ' why the key parameter has to be added after this call.
            AddParameters(myCommand)
            ' The key belongs to the Where clause, so its parameter comes last.
            myCommand.Parameters.Add(New OleDbParameter("CloudID", OleDbType.Guid))
            myCommand.Parameters("CloudID").Value = CloudID
            myCommand.ExecuteNonQuery()
            Update = True
        Catch SQLexc As OleDbException
            Update = False
            ErrorMessage = SQLexc.Message
        End Try
        ' It runs after the Try, so a forced connection is also closed after a caught
        ' OleDbException.
        Closeconnection()
    End Function

    ''' <summary>
    ''' Inserts the fields as a new row. With NoNewGuid False a fresh key is written and copied
    ''' back into CloudID, also when the insert fails; with NoNewGuid True the current CloudID is
    ''' used as it is.
    ''' Sequence is always replaced by the next free value, so a new row goes to the end of the
    ''' list.
    ''' </summary>
    Public Function AddNew() As Boolean
        ' CheckData runs before GetNewSequence, so a rejected record costs no database read.
        If Not CheckData() Then
            AddNew = False
            Exit Function
        End If

        ' GetNewSequence reloads the whole list through ResetList. That call opens and closes its
        ' own connection and replaces the cached view with the unfiltered list, all before this
        ' insert opens a connection.
        Sequence = GetNewSequence()
        ' This open is outside the Try below, so a failure to connect reaches the caller as an
        ' exception rather than as False.
        OpenConnection()

        Dim strSQL As String
        strSQL = "Insert Into Clouds "
        strSQL += "(  [CloudID],"
        strSQL += "  [Name],"
        strSQL += "  [Url],"
        strSQL += "  [Description],"
        strSQL += "  [GroupID],"
        strSQL += "  [Logon],"
        strSQL += "  [PassWord],"
        strSQL += "  [Hint],"
        strSQL += "  [LogonHTMLFiekd],"
        strSQL += "  [PasswordHTMLFiekd],"
        strSQL += "  [ShowLogonScreen],"
        strSQL += "  [SecuredConnection],"
        strSQL += "  [PopupBlocker],"
        strSQL += "  [PopupInNewTab],"
        strSQL += "  [NavigationHide],"
        strSQL += "  [NewWindowSametab],"
        strSQL += "  [ConfirmationBeforeClose],"
        strSQL += "  [DefaultBrowser],"
        strSQL += "  [NeverClose],"
        strSQL += "  [Hidden],"
        strSQL += "  [ImageBlock],"
        strSQL += "  [WidthTab],"
        strSQL += "  [PrivateItem],"
        strSQL += "  [UserID],"
        strSQL += "  [Sequence])"
        ' Both dialects share the column list above; only the 25 Values placeholders differ.
        If ClsGlobal.IsSqlServer = False Then
            strSQL += " Values ( @CloudID , "
            strSQL += " @Name , "
            strSQL += " @Url , "
            strSQL += " @Description , "
            strSQL += " @GroupID , "
            strSQL += " @Logon , "
            strSQL += " @PassWord , "
            strSQL += " @Hint , "
            strSQL += " @LogonHTMLFiekd , "
            strSQL += " @PasswordHTMLFiekd , "
            strSQL += " @ShowLogonScreen , "
            strSQL += " @SecuredConnection , "
            strSQL += " @PopupBlocker , "
            strSQL += " @PopupInNewTab , "
            strSQL += " @NavigationHide , "
            strSQL += " @NewWindowSametab , "
            strSQL += " @ConfirmationBeforeClose , "
            strSQL += " @DefaultBrowser , "
            strSQL += " @NeverClose , "
            strSQL += " @Hidden , "
            strSQL += " @ImageBlock , "
            strSQL += " @WidthTab , "
            strSQL += " @PrivateItem , "
            strSQL += " @UserID , "
            strSQL += " @Sequence )"
        Else
            strSQL += " Values ( ?, "
            strSQL += " ?, " 'Name
            strSQL += " ?, " 'Url
            strSQL += " ?, " 'Description
            strSQL += " ?, " 'GroupID
            strSQL += " ?, " 'Logon
            strSQL += " ?, " 'PassWord
            strSQL += " ?, " 'Hint
            strSQL += " ?, " 'LogonHTMLFiekd
            strSQL += " ?, " 'PasswordHTMLFiekd
            strSQL += " ?, " 'ShowLogonScreen
            strSQL += " ?, " 'SecuredConnection
            strSQL += " ?, " 'PopupBlocker
            strSQL += " ?, " 'PopupInNewTab
            strSQL += " ?, " 'NavigationHide
            strSQL += " ?, " 'NewWindowSametab
            strSQL += " ?, " 'ConfirmationBeforeClose
            strSQL += " ?, " 'DefaultBrowser
            strSQL += " ?, " 'NeverClose
            strSQL += " ?, " 'Hidden
            strSQL += " ?, " 'ImageBlock
            strSQL += " ?, " 'WidthTab
            strSQL += " ?, " 'PrivateItem
            strSQL += " ?, " 'UserID
            strSQL += " ?)" 'Sequence
        End If

        Dim myCommand As New OleDbCommand(strSQL, SqlConnection)
        ' The key parameter is added first because CloudID heads the column list. AddParameters
        ' then supplies the other 24 in the same order, so parameter 2 binds Name and parameter 25
        ' binds Sequence.
        myCommand.Parameters.Add(New OleDbParameter("CloudID", OleDbType.Guid))
        If NoNewGuid = False Then
            Dim mguid As Guid = Guid.NewGuid()
            myCommand.Parameters("CloudID").Value = mguid
            CloudID = mguid
        Else
            ' NoNewGuid is True during ImportDataView, whose Fetch call left the source row's key
            ' in CloudID.
            myCommand.Parameters("CloudID").Value = CloudID
        End If
        AddParameters(myCommand)

        Try
            myCommand.ExecuteNonQuery()
            AddNew = True
        Catch SQLexc As OleDbException
            AddNew = False
            ErrorMessage = SQLexc.Message
        End Try
        ' Closes a forced connection whether or not the insert succeeded.
        Closeconnection()
    End Function

    ''' <summary>
    ''' Loads one record by key into the property bag. Returns False when no single row matches
    ''' or on an OleDbException, with ErrorMessage set in the latter case.
    ''' </summary>
    Public Function Fetch(ByVal ID As Guid) As Boolean
        Try
            ' Clear runs first, so NULL columns, or a row that is not found, leave blank fields
            ' rather than values of an earlier record.
            Clear()
            ' The open is inside the Try, so an OleDbException while connecting also ends as False
            ' with ErrorMessage set.
            OpenConnection()

            Dim dvw As DataView
            Dim da As OleDbDataAdapter
            Dim ds As DataSet
            Dim SqlCommand As String

            ' Set after Clear, so that on a miss the instance still carries the requested key.
            ' ImportDataView depends on this when it inserts a missing row with NoNewGuid set.
            _CloudID = ID
            If ClsGlobal.IsSqlServer = False Then
                SqlCommand = "Select * From Clouds where CloudID = @CloudID"
            Else
                SqlCommand = "Select * From Clouds where CloudID = ?"
            End If
            Dim cmd As New OleDbCommand(SqlCommand, SqlConnection)
            cmd.Parameters.Add(New OleDbParameter("CloudID", OleDbType.Guid))
            cmd.Parameters("CloudID").Value = ID

            da = New OleDbDataAdapter(cmd)
            ds = New DataSet()
            da.Fill(ds)

            ' Fetch stays False for zero rows and also for more than one. A duplicated key is
            ' therefore treated like a missing one, and the cleared fields remain.
            Fetch = False
            If ds.Tables.Count > 0 Then
                dvw = ds.Tables(0).DefaultView
                If dvw.Count = 1 Then
                    If Not IsDBNull(dvw(0).Item("CloudID")) Then
                        Dim myguid As New GuidConverter()
                        ' GuidConverter turns the column value into text, which is then parsed
                        ' into a new Guid for the property.
                        CloudID = New Guid(myguid.ConvertToString(dvw(0).Item("CloudID")))
                    End If
                    If Not IsDBNull(dvw(0).Item("Name")) Then
                        Name = Convert.ToString(dvw(0).Item("Name"))
                    End If
                    If Not IsDBNull(dvw(0).Item("Url")) Then
                        Url = Convert.ToString(dvw(0).Item("Url"))
                    End If
                    If Not IsDBNull(dvw(0).Item("Description")) Then
                        Description = Convert.ToString(dvw(0).Item("Description"))
                    End If
                    If Not IsDBNull(dvw(0).Item("GroupID")) Then
                        Dim myguid As New GuidConverter()
                        GroupID = New Guid(myguid.ConvertToString(dvw(0).Item("GroupID")))
                    End If
                    If Not IsDBNull(dvw(0).Item("Logon")) Then
                        Logon = Convert.ToString(dvw(0).Item("Logon"))
                    End If
                    ' Until the decryption step below, this holds the encrypted text read from the
                    ' column.
                    If Not IsDBNull(dvw(0).Item("PassWord")) Then
                        PassWord = Convert.ToString(dvw(0).Item("PassWord"))
                    End If
                    If Not IsDBNull(dvw(0).Item("Hint")) Then
                        Hint = Convert.ToString(dvw(0).Item("Hint"))
                    End If
                    If Not IsDBNull(dvw(0).Item("LogonHTMLFiekd")) Then
                        LogonHTMLFiekd = Convert.ToString(dvw(0).Item("LogonHTMLFiekd"))
                    End If
                    If Not IsDBNull(dvw(0).Item("PasswordHTMLFiekd")) Then
                        PasswordHTMLFiekd = Convert.ToString(dvw(0).Item("PasswordHTMLFiekd"))
                    End If
                    If Not IsDBNull(dvw(0).Item("ShowLogonScreen")) Then
                        ShowLogonScreen = Convert.ToBoolean(dvw(0).Item("ShowLogonScreen"))
                    End If
                    If Not IsDBNull(dvw(0).Item("SecuredConnection")) Then
                        SecuredConnection = Convert.ToBoolean(dvw(0).Item("SecuredConnection"))
                    End If
                    If Not IsDBNull(dvw(0).Item("PopupBlocker")) Then
                        PopupBlocker = Convert.ToBoolean(dvw(0).Item("PopupBlocker"))
                    End If
                    If Not IsDBNull(dvw(0).Item("PopupInNewTab")) Then
                        PopupInNewTab = Convert.ToBoolean(dvw(0).Item("PopupInNewTab"))
                    End If
                    If Not IsDBNull(dvw(0).Item("NavigationHide")) Then
                        NavigationHide = Convert.ToBoolean(dvw(0).Item("NavigationHide"))
                    End If
                    If Not IsDBNull(dvw(0).Item("NewWindowSametab")) Then
                        NewWindowSametab = Convert.ToBoolean(dvw(0).Item("NewWindowSametab"))
                    End If
                    If Not IsDBNull(dvw(0).Item("ConfirmationBeforeClose")) Then
                        ConfirmationBeforeClose = Convert.ToBoolean(dvw(0).Item("ConfirmationBeforeClose"))
                    End If
                    If Not IsDBNull(dvw(0).Item("DefaultBrowser")) Then
                        DefaultBrowser = Convert.ToBoolean(dvw(0).Item("DefaultBrowser"))
                    End If
                    If Not IsDBNull(dvw(0).Item("NeverClose")) Then
                        NeverClose = Convert.ToBoolean(dvw(0).Item("NeverClose"))
                    End If
                    If Not IsDBNull(dvw(0).Item("Hidden")) Then
                        Hidden = Convert.ToBoolean(dvw(0).Item("Hidden"))
                    End If
                    If Not IsDBNull(dvw(0).Item("ImageBlock")) Then
                        ImageBlock = Convert.ToString(dvw(0).Item("ImageBlock"))
                    End If
                    If Not IsDBNull(dvw(0).Item("WidthTab")) Then
                        WidthTab = Convert.ToInt64(dvw(0).Item("WidthTab"))
                    End If
                    If Not IsDBNull(dvw(0).Item("PrivateItem")) Then
                        PrivateItem = Convert.ToBoolean(dvw(0).Item("PrivateItem"))
                    End If
                    If Not IsDBNull(dvw(0).Item("UserID")) Then
                        Dim myguid As New GuidConverter()
                        UserID = New Guid(myguid.ConvertToString(dvw(0).Item("UserID")))
                    End If
                    If Not IsDBNull(dvw(0).Item("Sequence")) Then
                        Sequence = Convert.ToInt64(dvw(0).Item("Sequence"))
                    End If

                    ' The column holds the encrypted text; an empty one stays "".
                    Dim cr As New CommonLib.CryptoCore
                    ' Decryption runs only after every field is read, leaving the property in
                    ' plain text. AddParameters encrypts it again on the next Update.
                    If PassWord <> "" Then PassWord = cr.DecryptString(PassWord)
                    Fetch = True
                End If
            End If
        Catch SQLexc As OleDbException
            ErrorMessage = SQLexc.Message
            Fetch = False
        End Try
        ' It is outside the Try, so a forced connection is closed whether or not the fetch
        ' succeeded.
        Closeconnection()
    End Function

    ''' <summary>
    ''' The limits match the parameter sizes in AddParameters. The first field over its limit sets
    ''' ErrorMessage and ends the check, before any database work.
    ''' </summary>
    Private Function CheckData() As Boolean
        ' The getters turn Nothing into "", so Length never meets a null string. Example: a
        ' 51-character Name fails here, and Url and ImageBlock are not checked.
        If Name.Length > 50 Then
            ErrorMessage = "Name can have maximum 50 characters"
            Return False
        End If
        If Url.Length > 250 Then
            ErrorMessage = "Url can have maximum 250 characters"
            Return False
        End If
        If ImageBlock.Length > 255 Then
            ErrorMessage = "ImageBlock can have maximum 255 characters"
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' A plain property. Fetch writes _CloudID directly before loading, so that a miss keeps the
    ''' requested key.
    ''' </summary>
    Public Property CloudID() As Guid
        Get
            Return _CloudID
        End Get
        Set(ByVal Value As Guid)
            _CloudID = Value
        End Set
    End Property

    ''' <summary>
    ''' Like the other string properties, the getter replaces a stored Nothing with "" and keeps it.
    ''' CheckData and AddParameters therefore see "" rather than Nothing.
    ''' </summary>
    Public Property Name() As String
        Get
            If Microsoft.VisualBasic.IsNothing(_Name) Then _Name = ""
            Return _Name
        End Get
        Set(ByVal Value As String)
            _Name = Value
        End Set
    End Property

    Public Property Url() As String
        Get
            If Microsoft.VisualBasic.IsNothing(_Url) Then _Url = ""
            Return _Url
        End Get
        Set(ByVal Value As String)
            _Url = Value
        End Set
    End Property

    Public Property Description() As String
        Get
            If Microsoft.VisualBasic.IsNothing(_Description) Then _Description = ""
            Return _Description
        End Get
        Set(ByVal Value As String)
            _Description = Value
        End Set
    End Property

    Public Property GroupID() As Guid
        Get
            Return _GroupID
        End Get
        Set(ByVal Value As Guid)
            _GroupID = Value
        End Set
    End Property

    Public Property Logon() As String
        Get
            If Microsoft.VisualBasic.IsNothing(_Logon) Then _Logon = ""
            Return _Logon
        End Get
        Set(ByVal Value As String)
            _Logon = Value
        End Set
    End Property

    ''' <summary>
    ''' Holds the plain text. The encrypted form exists only inside AddParameters and in the column.
    ''' </summary>
    Public Property PassWord() As String
        Get
            If Microsoft.VisualBasic.IsNothing(_PassWord) Then _PassWord = ""
            Return _PassWord
        End Get
        Set(ByVal Value As String)
            _PassWord = Value
        End Set
    End Property

    Public Property Hint() As String
        Get
            If Microsoft.VisualBasic.IsNothing(_Hint) Then _Hint = ""
            Return _Hint
        End Get
        Set(ByVal Value As String)
            _Hint = Value
        End Set
    End Property

    Public Property LogonHTMLFiekd() As String
        Get
            If Microsoft.VisualBasic.IsNothing(_LogonHTMLFiekd) Then _LogonHTMLFiekd = ""
            Return _LogonHTMLFiekd
        End Get
        Set(ByVal Value As String)
            _LogonHTMLFiekd = Value
        End Set
    End Property

    Public Property PasswordHTMLFiekd() As String
        Get
            If Microsoft.VisualBasic.IsNothing(_PasswordHTMLFiekd) Then _PasswordHTMLFiekd = ""
            Return _PasswordHTMLFiekd
        End Get
        Set(ByVal Value As String)
            _PasswordHTMLFiekd = Value
        End Set
    End Property

    Public Property ShowLogonScreen() As Boolean
        Get
            Return _ShowLogonScreen
        End Get
        Set(ByVal Value As Boolean)
            _ShowLogonScreen = Value
        End Set
    End Property

    Public Property SecuredConnection() As Boolean
        Get
            Return _SecuredConnection
        End Get
        Set(ByVal Value As Boolean)
            _SecuredConnection = Value
        End Set
    End Property

    Public Property PopupBlocker() As Boolean
        Get
            Return _PopupBlocker
        End Get
        Set(ByVal Value As Boolean)
            _PopupBlocker = Value
        End Set
    End Property

    Public Property PopupInNewTab() As Boolean
        Get
            Return _PopupInNewTab
        End Get
        Set(ByVal Value As Boolean)
            _PopupInNewTab = Value
        End Set
    End Property

    Public Property NavigationHide() As Boolean
        Get
            Return _NavigationHide
        End Get
        Set(ByVal Value As Boolean)
            _NavigationHide = Value
        End Set
    End Property

    Public Property NewWindowSametab() As Boolean
        Get
            Return _NewWindowSametab
        End Get
        Set(ByVal Value As Boolean)
            _NewWindowSametab = Value
        End Set
    End Property

    Public Property ConfirmationBeforeClose() As Boolean
        Get
            Return _ConfirmationBeforeClose
        End Get
        Set(ByVal Value As Boolean)
            _ConfirmationBeforeClose = Value
        End Set
    End Property

    Public Property DefaultBrowser() As Boolean
        Get
            Return _DefaultBrowser
        End Get
        Set(ByVal Value As Boolean)
            _DefaultBrowser = Value
        End Set
    End Property

    Public Property NeverClose() As Boolean
        Get
            Return _NeverClose
        End Get
        Set(ByVal Value As Boolean)
            _NeverClose = Value
        End Set
    End Property

    Public Property Hidden() As Boolean
        Get
            Return _Hidden
        End Get
        Set(ByVal Value As Boolean)
            _Hidden = Value
        End Set
    End Property

    Public Property ImageBlock() As String
        Get
            If Microsoft.VisualBasic.IsNothing(_ImageBlock) Then _ImageBlock = ""
            Return _ImageBlock
        End Get
        Set(ByVal Value As String)
            _ImageBlock = Value
        End Set
    End Property

    Public Property WidthTab() As Long
        Get
            Return _WidthTab
        End Get
        Set(ByVal Value As Long)
            _WidthTab = Value
        End Set
    End Property

    Public Property PrivateItem() As Boolean
        Get
            Return _PrivateItem
        End Get
        Set(ByVal Value As Boolean)
            _PrivateItem = Value
        End Set
    End Property

    Public Property UserID() As Guid
        Get
            Return _UserID
        End Get
        Set(ByVal Value As Guid)
            _UserID = Value
        End Set
    End Property

    ''' <summary>
    ''' AddNew overwrites this with GetNewSequence; Update writes it exactly as set.
    ''' </summary>
    Public Property Sequence() As Long
        Get
            Return _Sequence
        End Get
        Set(ByVal Value As Long)
            _Sequence = Value
        End Set
    End Property

    ''' <summary>
    ''' Deletes by the current CloudID. True means the statement ran, even if no row had that key.
    ''' </summary>
    Public Function Delete() As Boolean
        Try
            OpenConnection()
            Dim strSQL As String
            ' Only CloudID is used, so a record can be deleted right after Fetch, or after setting
            ' CloudID alone.
            strSQL = "Delete From Clouds Where "
            If ClsGlobal.IsSqlServer = False Then
                strSQL += " CloudID = @CloudID"
            Else
                strSQL += " CloudID = ?"
            End If
            Dim myCommand As New OleDbCommand(strSQL, SqlConnection)
            myCommand.Parameters.Add(New OleDbParameter("CloudID", OleDbType.Guid))
            myCommand.Parameters("CloudID").Value = CloudID
            myCommand.ExecuteNonQuery()
            Delete = True
        Catch SQLexc As OleDbException
            Delete = False
            ErrorMessage = SQLexc.Message
        End Try
        ' Closes a forced connection after either outcome.
        Closeconnection()
    End Function

    ''' <summary>
    ''' The highest Sequence in the freshly loaded list plus 1; an empty list gives 1. For a
    ''' user who is not an administrator only the rows the security clause lets through count.
    ''' </summary>
    Private Function GetNewSequence() As Long
        Try
            ' Requerying here, instead of reading the cache, counts rows added since the last load
            ' and drops any criteria an earlier GetListClouds call used.
            ResetList()
            ' If GetListClouds found no table, GlDataView is Nothing and this line throws. The
            ' Catch below then shows the message and 0 is returned.
            If GlDataView.Count = 0 Then
                GetNewSequence = 1
                Exit Try
            End If
            ' An ascending sort puts DBNull first, so the last row holds the highest value whenever
            ' any row has one. The Sort stays on the cached view.
            GlDataView.Sort = "Sequence"
            ' Example: stored Sequences 1, 3 and 7 sort as 1, 3, 7, giving 7 + 1 = 8. If every row
            ' holds NULL, Convert.ToInt64 on DBNull throws and the Catch returns 0.
            GetNewSequence = Convert.ToInt64(GlDataView(GlDataView.Count - 1).Item("Sequence")) + 1
        Catch ex As Exception
            ' Any error is shown to the user and the function returns 0.
            MsgBox(ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Resets every field and the key to empty values.
    ''' </summary>
    Public Sub Clear()
        ' The key is reset through its field; every other value goes through its property.
        _CloudID = System.Guid.Empty
        Name = ""
        Url = ""
        Description = ""
        GroupID = System.Guid.Empty
        Logon = ""
        PassWord = ""
        Hint = ""
        LogonHTMLFiekd = ""
        PasswordHTMLFiekd = ""
        ShowLogonScreen = False
        SecuredConnection = False
        PopupBlocker = False
        PopupInNewTab = False
        NavigationHide = False
        NewWindowSametab = False
        ConfirmationBeforeClose = False
        DefaultBrowser = False
        NeverClose = False
        Hidden = False
        ImageBlock = ""
        WidthTab = 0
        PrivateItem = False
        UserID = System.Guid.Empty
        Sequence = 0
    End Sub

    Public Sub SaveAll()

    End Sub

    ''' <summary>
    ''' Rebuilds the cache with no criteria, after a GetListClouds call with criteria replaced it.
    ''' </summary>
    Public Sub ResetList()
        ' Each call runs a full query, with the security clause for a user who is not an
        ' administrator.
        GlDataView = GetListClouds()
    End Sub

    ''' <summary>
    ''' The cached list, filled from GetListClouds on first use.
    ''' </summary>
    Public ReadOnly Property DvwClouds() As DataView
        Get
            ' When GetListClouds returns Nothing the cache stays empty, and the next read queries
            ' again.
            If GlDataView Is Nothing Then
                GlDataView = GetListClouds()
            End If
            Return GlDataView
        End Get
    End Property

    ''' <summary>
    ''' True when a Clouds row with this Name exists, whoever owns it. An error gives False.
    ''' </summary>
    Public Function ExistsName(ByVal SearchName As String) As Boolean
        Try
            OpenConnection()
            Dim SqlCommand As String
            If ClsGlobal.IsSqlServer = False Then
                ' Unlike GetListClouds, no security clause is added, so the check also sees rows
                ' the current user cannot list.
                SqlCommand = "Select Top 1 CloudID From Clouds Where [Name] = @Name"
            Else
                SqlCommand = "Select Top 1 CloudID From Clouds Where [Name] = ?"
            End If
            Dim cmd As New OleDbCommand(SqlCommand, SqlConnection)
            cmd.Parameters.Add(New OleDbParameter("Name", OleDbType.VarWChar))
            ' SearchName is bound as a parameter rather than pasted into the text, so quotes in it
            ' need no escaping.
            cmd.Parameters("Name").Value = SearchName
            Dim da As New OleDbDataAdapter(cmd)
            Dim ds As New DataSet()
            da.Fill(ds)
            ' The same empty-or-not test as in HasItems.
            ExistsName = ds.Tables.Count > 0 AndAlso ds.Tables(0).DefaultView.Count > 0
        Catch SQLexc As OleDbException
            ErrorMessage = SQLexc.Message
            ExistsName = False
        End Try
        Closeconnection()
    End Function

    ''' <summary>
    ''' Adds the source rows whose CloudID is not yet in Clouds, keeping their keys. Rows whose key
    ''' already exists are left as stored. Every row must have a CloudID that reads as a Guid.
    ''' AddNew gives each added row the next free Sequence.
    ''' </summary>
    Public Function ImportDataView(ByVal Dvw As DataView)
        ' Set before the loop, so that every AddNew inside it inserts with the CloudID that Fetch
        ' left from the source row.
        NoNewGuid = True
        Dim cr As New CommonLib.CryptoCore
        ' Rows are added in the view's current order and filter, and each AddNew reloads the list.
        ' Sequence numbers therefore follow that order: with a highest Sequence of 7, two new rows
        ' get 8 and 9.
        For x As Integer = 0 To Dvw.Count - 1
            ' Even a miss clears the property bag, so columns absent from the source get empty
            ' values instead of those of the previous row.
            If Fetch(New Guid(CStr(Dvw(x).Item("CloudID")))) = False Then
                If FieldExist("Name", Dvw) Then
                    ' A NULL source value leaves the field as Fetch cleared it.
                    If Not IsDBNull(Dvw(x).Item("Name")) Then
                        ' The column value is assigned to the String property through an implicit
                        ' conversion.
                        Name = Dvw(x).Item("Name")
                    End If
                End If
                If FieldExist("Url", Dvw) Then
                    If Not IsDBNull(Dvw(x).Item("Url")) Then
                        Url = Dvw(x).Item("Url")
                    End If
                End If
                If FieldExist("Description", Dvw) Then
                    If Not IsDBNull(Dvw(x).Item("Description")) Then
                        Description = Dvw(x).Item("Description")
                    End If
                End If
                If FieldExist("GroupID", Dvw) Then
                    If Not IsDBNull(Dvw(x).Item("GroupID")) Then
                        ' GroupID, like CloudID and UserID, is read through CStr, so the source
                        ' column can hold the key as text.
                        GroupID = New Guid(CStr(Dvw(x).Item("GroupID")))
                    End If
                End If
                If FieldExist("Logon", Dvw) Then
                    If Not IsDBNull(Dvw(x).Item("Logon")) Then
                        Logon = Dvw(x).Item("Logon")
                    End If
                End If
                If FieldExist("PassWord", Dvw) Then
                    If Not IsDBNull(Dvw(x).Item("PassWord")) Then
                        ' An export holds the stored, encrypted text; AddNew encrypts the plain
                        ' text.
                        PassWord = cr.DecryptString(CStr(Dvw(x).Item("PassWord")))
                    End If
                End If
                If FieldExist("Hint", Dvw) Then
                    If Not IsDBNull(Dvw(x).Item("Hint")) Then
                        Hint = Dvw(x).Item("Hint")
                    End If
                End If
                If FieldExist("LogonHTMLFiekd", Dvw) Then
                    If Not IsDBNull(Dvw(x).Item("LogonHTMLFiekd")) Then
                        LogonHTMLFiekd = Dvw(x).Item("LogonHTMLFiekd")
                    End If
                End If
                If FieldExist("PasswordHTMLFiekd", Dvw) Then
                    If Not IsDBNull(Dvw(x).Item("PasswordHTMLFiekd")) Then
                        PasswordHTMLFiekd = Dvw(x).Item("PasswordHTMLFiekd")
                    End If
                End If
                If FieldExist("ShowLogonScreen", Dvw) Then
                    If Not IsDBNull(Dvw(x).Item("ShowLogonScreen")) Then
                        ' The Boolean fields are assigned through implicit conversion, so each
                        ' source value must convert to Boolean.
                        ShowLogonScreen = Dvw(x).Item("ShowLogonScreen")
                    End If
                End If
                If FieldExist("SecuredConnection", Dvw) Then
                    If Not IsDBNull(Dvw(x).Item("SecuredConnection")) Then
                        SecuredConnection = Dvw(x).Item("SecuredConnection")
                    End If
                End If
                If FieldExist("PopupBlocker", Dvw) Then
                    If Not IsDBNull(Dvw(x).Item("PopupBlocker")) Then
                        PopupBlocker = Dvw(x).Item("PopupBlocker")
                    End If
                End If
                If FieldExist("PopupInNewTab", Dvw) Then
                    If Not IsDBNull(Dvw(x).Item("PopupInNewTab")) Then
                        PopupInNewTab = Dvw(x).Item("PopupInNewTab")
                    End If
                End If
                If FieldExist("NavigationHide", Dvw) Then
                    If Not IsDBNull(Dvw(x).Item("NavigationHide")) Then
                        NavigationHide = Dvw(x).Item("NavigationHide")
                    End If
                End If
                If FieldExist("NewWindowSametab", Dvw) Then
                    If Not IsDBNull(Dvw(x).Item("NewWindowSametab")) Then
                        NewWindowSametab = Dvw(x).Item("NewWindowSametab")
                    End If
                End If
                If FieldExist("ConfirmationBeforeClose", Dvw) Then
                    If Not IsDBNull(Dvw(x).Item("ConfirmationBeforeClose")) Then
                        ConfirmationBeforeClose = Dvw(x).Item("ConfirmationBeforeClose")
                    End If
                End If
                If FieldExist("DefaultBrowser", Dvw) Then
                    If Not IsDBNull(Dvw(x).Item("DefaultBrowser")) Then
                        DefaultBrowser = Dvw(x).Item("DefaultBrowser")
                    End If
                End If
                If FieldExist("NeverClose", Dvw) Then
                    If Not IsDBNull(Dvw(x).Item("NeverClose")) Then
                        NeverClose = Dvw(x).Item("NeverClose")
                    End If
                End If
                If FieldExist("Hidden", Dvw) Then
                    If Not IsDBNull(Dvw(x).Item("Hidden")) Then
                        Hidden = Dvw(x).Item("Hidden")
                    End If
                End If
                If FieldExist("ImageBlock", Dvw) Then
                    If Not IsDBNull(Dvw(x).Item("ImageBlock")) Then
                        ImageBlock = Dvw(x).Item("ImageBlock")
                    End If
                End If
                If FieldExist("WidthTab", Dvw) Then
                    If Not IsDBNull(Dvw(x).Item("WidthTab")) Then
                        ' Converted to Long implicitly before AddNew binds it as a 32-bit Integer.
                        WidthTab = Dvw(x).Item("WidthTab")
                    End If
                End If
                If FieldExist("PrivateItem", Dvw) Then
                    If Not IsDBNull(Dvw(x).Item("PrivateItem")) Then
                        PrivateItem = Dvw(x).Item("PrivateItem")
                    End If
                End If
                If FieldExist("UserID", Dvw) Then
                    If Not IsDBNull(Dvw(x).Item("UserID")) Then
                        UserID = New Guid(CStr(Dvw(x).Item("UserID")))
                    End If
                End If
                ' The result is not checked; a failed insert leaves only ErrorMessage.
                AddNew()
            End If
        Next
        ' Reached only when the loop completes. An exception inside the loop leaves NoNewGuid True
        ' for later AddNew calls on this instance.
        NoNewGuid = False
    End Function

    ''' <summary>
    ''' Column names are matched without regard to case.
    ''' </summary>
    Private Function FieldExist(ByVal Name As String, ByVal dvw As DataView) As Boolean
        ' Only the column names of the underlying table are compared. Each call scans all of them,
        ' so an import scans once per field for every row.
        For x As Integer = 0 To dvw.Table.Columns.Count - 1
            ' Example: "name" and "NAME" both match a column named Name.
            If Name.ToUpper = dvw.Table.Columns.Item(x).ColumnName.ToUpper Then
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' While True, AddNew inserts with the current CloudID instead of a fresh one.
    ''' </summary>
    Private _noNewguid As Boolean
    ''' <summary>
    ''' AddNew reads this when it chooses the key; ImportDataView sets it for the length of its
    ''' loop.
    ''' </summary>
    Public Property NoNewGuid() As Boolean
        Get
            Return _noNewguid
        End Get
        Set(ByVal Value As Boolean)
            _noNewguid = Value
        End Set
    End Property
End Class
