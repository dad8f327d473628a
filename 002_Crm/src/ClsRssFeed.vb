' Maps one row of the RssFeed table onto a set of properties and moves it to and from the database
' through OleDb. Fetch fills the properties from a row by ID, AddNew and Update write them back,
' Delete and DeleteAll remove rows, and GetListRssFeed and the group queries return DataViews.
' Most database members open through OpenConnection and end with Closeconnection, which only
' really closes when the instance owns a private connection; otherwise the connection comes from
' ClsGlobal and is left open. The last list loaded is cached in GlDataView, which DvwRssFeed,
' FetchFirst and GetNewSequence read, so a filtered GetListRssFeed call changes what they see.
' Passwords are decrypted when fetched and encrypted only inside the write commands, so the
' Password property carries plain text while the table holds the encrypted form. ImportDataView
' copies rows from another DataView, inserting those whose IDs are not yet present and keeping
' their IDs through NoNewGuid.
Imports System.ComponentModel
Imports System.Data.OleDb

''' <summary>
''' One instance holds one feed record at a time in the private fields below; Fetch, Clear and
''' ImportDataView overwrite them wholesale, so callers must not expect earlier values to survive
''' those calls.
''' </summary>
Public Class ClsRssFeed
    Public XmlFileName As String
    ''' <summary>
    ''' Cached feed list. GetListRssFeed replaces it on every call, including calls with a Criteria
    ''' filter, and GetNewSequence re-sorts it by Sequence, so DvwRssFeed readers see whatever the
    ''' last of these left behind.
    ''' </summary>
    Private GlDataView As DataView

    ' *********************************************************************
    ' Class clause to manage table RssFeed in database
    ' Date: 02/01/2005
    ' *********************************************************************


    Private _RssFeedID As Guid
    ''' <summary>
    ''' String fields start as empty strings; the write methods send an empty string as NULL, and
    ''' Fetch leaves a NULL column at the empty string Clear set.
    ''' </summary>
    Private _Name As String = ""
    Private _Url As String = ""
    Private _Website As String = ""
    Private _Description As String = ""
    ''' <summary>
    ''' Guid fields default to Guid.Empty, and the write methods send that value as an ordinary
    ''' GUID, so an unset group is stored as Guid.Empty rather than as NULL.
    ''' </summary>
    Private _GroupID As Guid
    Private _NeverClose As Boolean
    Private _PrivateItem As Boolean
    Private _UserID As Guid
    ''' <summary>
    ''' Numeric fields are Long, but the write methods bind them as 32-bit integer parameters and
    ''' Fetch reads them with Convert.ToInt32, so values outside the Int32 range cannot round-trip.
    ''' </summary>
    Private _Sequence As Long
    Private _RefreshByOpen As Boolean
    Private _Refresh As Boolean
    Private _RefreshSeconds As Long
    Private _LastUpdate As String = ""
    Private _WidthTab As Long
    Private _AutoOpenlinks As Boolean
    Private _ImageBlock As String = ""
    Private _Hidden As Boolean
    Private _MaxState As Boolean
    Private _heightScreen As Long
    Private _Encoding As String = ""
    Private _GroupIdentifier As Guid
    Private _logon As String = ""
    ''' <summary>
    ''' Holds plain text: Fetch decrypts the stored value into it, and Update and AddNew encrypt a
    ''' copy only for the command parameter.
    ''' </summary>
    Private _Password As String = ""
    Private _AddToReaderButton As Boolean
    Private _Webservice As Boolean
    Private _Channel As String = ""
    Private _ChannelFeed As Boolean
    Private _HiddenMenu As Boolean
    Private _KeepItem As Boolean
    Private _PictureTop As String = ""
    Private _PictureBackGround As String = ""
    Private _SearchUrl As String = ""
    Private _SchemaColor As String = ""
    Private _IconFeed As String = ""
    Private _FontSize As Long
    Private _VisibleDate As Boolean
    Private _VisibleAuthor As Boolean
    Private _TargetLink As String = ""
    Private _SearchFeed As Boolean
    Private _SearchFeedID As Guid
    Private _Home As Boolean

    ' Connection
    Public SqlConnection As New OleDbConnection
    ''' <summary>
    ''' Set by Update, AddNew, Fetch, Delete, DeleteAll and SetGuidToNothing when they catch an
    ''' OleDbException, and by CheckData on a failed length check; nothing here clears it on
    ''' success, so read it only after a call returned False.
    ''' </summary>
    Public ErrorMessage As String
    ' Properties to let parent set the connectionstring
    Public TheConnectionString As String

    ''' <summary>
    ''' An empty value makes OpenConnection fall back to ClsGlobal.GetConnectionString;
    ''' GetListRssFeed also compares it with ClsGlobal.ConnectionDatabase to decide whether its SQL
    ''' goes through ClsGlobal.AdaptSql.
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
    ''' When True, OpenConnection opens a private OleDbConnection and Closeconnection closes it
    ''' after each call; when False both defer to the connection ClsGlobal.GetConnection hands out,
    ''' which stays open. OpenConnection also sets it True for any connection string containing
    ''' Server=tcp, and no member sets it back to False.
    ''' </summary>
    Private _forcenew As Boolean

    ''' <summary>
    ''' Passing True for fore forces a private connection per call even for connection strings that
    ''' would otherwise use the shared ClsGlobal connection.
    ''' </summary>
    Sub New(ByVal ConnectionString As String, ByVal fore As Boolean)
        _forcenew = fore
        _ConnectionStringDatabase = ConnectionString
    End Sub
    ''' <summary>
    ''' Uses the given connection string; whether the connection is private or shared is then
    ''' decided by OpenConnection from the string's content.
    ''' </summary>
    Sub New(ByVal ConnectionString As String)
        _ConnectionStringDatabase = ConnectionString
    End Sub
    ''' <summary>
    ''' Leaves the connection string empty, so each open resolves it through
    ''' ClsGlobal.GetConnectionString.
    ''' </summary>
    Sub New()
    End Sub


    ''' <summary>
    ''' Reports whether the table holds at least one row by fetching at most one RssFeedID. Unlike
    ''' GetListRssFeed it applies no security filter, so it also counts rows a non-administrator
    ''' could not list. Any exception, including a failed open, is swallowed and reported as False.
    ''' </summary>
    Public Function HasItems() As Boolean
        Try
            OpenConnection()
            Dim dvw As DataView
            Dim cmd As New OleDbCommand()
            Dim ds As DataSet
            Dim da As OleDbDataAdapter

            cmd.Connection = SqlConnection
            cmd.CommandType = CommandType.Text
            cmd.CommandText = "Select Top 1 RssFeedID from RssFeed"

            da = New OleDbDataAdapter(cmd)
            ds = New DataSet()

            da.Fill(ds)

            ' If no table comes back the result stays at its default, False.
            If ds.Tables.Count > 0 Then

                dvw = ds.Tables(0).DefaultView
                If dvw.Count > 0 Then
                    HasItems = True
                Else
                    HasItems = False
                End If
            End If
            Closeconnection()
        Catch ex As Exception
            HasItems = False
            Closeconnection()
        End Try
    End Function

    ' PUBLIC PROPERTIES

    Private _SqlSpecial As String = ""
    ''' <summary>
    ''' When set, replaces the whole default SELECT in GetListRssFeed; any Criteria is still
    ''' appended after a Where keyword and the non-administrator rewrite is still applied to it.
    ''' </summary>
    Public Property SqlSpecial() As String
        Get
            Return _SqlSpecial
        End Get
        Set(ByVal Value As String)
            _SqlSpecial = Value
        End Set
    End Property

    '********************************************************************
    '  Function is the main function to retrieve DataView from class 
    '********************************************************************
    Public Function GetListRssFeed(Optional ByVal Criteria As String = "") As DataView
        ' Loads the feed list with group and search-feed names joined in. Criteria is raw SQL
        ' placed after WHERE, so the caller must quote and escape any values in it, as UrlExist
        ' does. Database errors close the connection and reach the caller.
        Dim Dvw As DataView
        ' Open connection.
        OpenConnection()

        Dim cmd As New OleDbCommand()
        Dim da As OleDbDataAdapter
        Dim Ds As DataSet
        Dim SqlCommand As String

        ' Stays Nothing if the fill returns no table, and that Nothing is then both cached in
        ' GlDataView and returned.
        Dvw = Nothing

        cmd.Connection = SqlConnection
        cmd.CommandType = CommandType.Text

        ' Create SQL statement.
        If SqlSpecial = "" Then

            ' Default query: every RssFeed column plus the joined group name and search-feed name
            ' under aliases distinct from RssFeed's own columns. Left joins keep feeds whose
            ' GroupID or SearchFeedID has no match, with NULL in the alias columns. The first join
            ' is wrapped in parentheses so the second join applies to its result; keep that
            ' nesting when adding joins.
            SqlCommand = "Select  RssFeed.* "
            SqlCommand += ", Groups.GroupName as GroupsGroupName "
            SqlCommand += ", SearchFeed.NameSearch as SearchFeedNameSearch "
            SqlCommand += " From ( RssFeed "
            SqlCommand += " left join  Groups on RssFeed.GroupID = Groups.GroupID "
            SqlCommand += ") "
            SqlCommand += " left join  SearchFeed on RssFeed.SearchFeedID = SearchFeed.SearchFeedID "


        Else
            SqlCommand = SqlSpecial
        End If

        ' Criteria is joined with a plain Where, e.g. Criteria "Hidden = False" turns the default
        ' statement into "... = SearchFeed.SearchFeedID  Where Hidden = False".
        If Criteria <> "" Then
            SqlCommand = SqlCommand & " Where " & Criteria
        End If

        'Security Clause
        If user.Administrator = False Then
            ' For users who are not administrators, the finished statement is rewritten by
            ' ClsCriteria's AddWhere on RssFeed.RssFeedID; the rewritten result is what
            ' DvwRssFeed, GetNewSequence, UrlExist and FetchFirst work from as well.
            Dim SqlCr As New ClsCriteria(SqlCommand)
            SqlCr.AddWhere("RssFeed", "RssFeedID")
            SqlCommand = SqlCr.SqlOutput
        End If


        ' SQL runs unchanged only when this instance points at ClsGlobal.ConnectionDatabase; for
        ' any other connection string it goes through ClsGlobal.AdaptSql first.
        If ConnectionStringDatabase = ClsGlobal.ConnectionDatabase Then
            cmd.CommandText = SqlCommand
        Else
            cmd.CommandText = ClsGlobal.AdaptSql(SqlCommand)
        End If

        da = New OleDbDataAdapter(cmd)
        Ds = New DataSet()
        Try
            da.Fill(Ds)
        Catch
            Closeconnection()
            Throw
        End Try

        If Ds.Tables.Count > 0 Then
            Dvw = Ds.Tables(0).DefaultView
        End If
        ' Caching here means a filtered call, such as the one UrlExist makes, narrows DvwRssFeed
        ' until ResetList or another unfiltered call reloads it.
        GlDataView = Dvw
        GetListRssFeed = Dvw
        Closeconnection()

    End Function

    '
    ' Close SQL connection.
    '
    Public Function Closeconnection()

        ' Close connnection if was open.
        If _forcenew Then
            ' Only private connections (forced, or chosen for a Server=tcp string) are closed; the
            ' shared connection from ClsGlobal is left open. The function returns no value.
            If SqlConnection.State = ConnectionState.Open Then
                SqlConnection.Close()
            End If
        End If

    End Function

    '
    ' Open SQL connection.
    '
    Private Sub OpenConnection()
        ' Resolve the connection string: the instance's own one if set, else the global default.
        Dim ConString As String
        If ConnectionStringDatabase = "" Then
            ConString = ClsGlobal.GetConnectionString
        Else
            ConString = ConnectionStringDatabase
        End If
        ' Open Connection.

        If InStr(1, ConString.ToUpper, "Server=tcp".ToUpper) Then
            _forcenew = True
        End If
        If _forcenew Then
            ' Open DB connection.
            If SqlConnection.State <> ConnectionState.Open Then
                ' A fresh OleDbConnection replaces the field each time the current one is not
                ' open; the old object is not reused.
                SqlConnection = New OleDbConnection()
                ' Unlike the resolution above, this writes the default string back into
                ' ConnectionStringDatabase, so later calls and the AdaptSql comparison in
                ' GetListRssFeed see it as set.
                If ConnectionStringDatabase = "" Then
                    ConnectionStringDatabase = ClsGlobal.GetConnectionString
                End If
                SqlConnection.ConnectionString = ConnectionStringDatabase
                SqlConnection.Open()

            End If
        Else
            ' Create instance of connection.
            If ConnectionStringDatabase <> "" Then
                ' Shared mode: the connection object comes from ClsGlobal and Closeconnection
                ' leaves it open.
                SqlConnection = ClsGlobal.GetConnection(ConnectionStringDatabase)
            Else
                SqlConnection = ClsGlobal.GetConnection()
            End If
        End If
    End Sub

    '
    ' Update function
    '
    Public Function Update() As Boolean
        ' Validation runs before anything touches the database; on failure ErrorMessage already
        ' holds the reason and no connection is opened.
        If Not CheckData() Then
            Update = False
            Exit Function
        End If

        ' DefaultRestore has an empty body, so this call leaves every property as it is.
        DefaultRestore()

        Try
            Dim cr As New CommonLib.CryptoCore
            ' The encrypted text goes only to the Password parameter; the Password property keeps
            ' the plain text.
            Dim EncryptedPassword As String = cr.EncryptString(Password)

            ' Open connection.
            OpenConnection()

            ' Create instance of Command Object
            Dim myCommand As OleDbCommand

            ' Create SQL statement.
            Dim strSQL As String

            ' Every column except RssFeedID is overwritten, so all properties must hold the
            ' record's intended values, normally by calling Fetch first; unset strings are written
            ' as NULL and unset flags as False.
            strSQL = "Update RssFeed Set"

            ' Two spellings of the same statement: named @ markers when ClsGlobal.IsSqlServer is
            ' False, ? markers otherwise. OleDb binds text-command parameters by position in both
            ' cases, so the placeholder order here must match the order of the Parameters.Add
            ' calls below.
            If ClsGlobal.IsSqlServer = False Then


                strSQL += "[Name] = @Name,"
                strSQL += "[Url] = @Url,"
                strSQL += "[Website] = @Website,"
                strSQL += "[Description] = @Description,"
                strSQL += "[GroupID] = @GroupID,"
                strSQL += "[NeverClose] = @NeverClose,"
                strSQL += "[PrivateItem] = @PrivateItem,"
                strSQL += "[UserID] = @UserID,"
                strSQL += "[Sequence] = @Sequence,"
                strSQL += "[RefreshByOpen] = @RefreshByOpen,"
                strSQL += "[Refresh] = @Refresh,"
                strSQL += "[RefreshSeconds] = @RefreshSeconds,"
                strSQL += "[LastUpdate] = @LastUpdate,"
                strSQL += "[WidthTab] = @WidthTab,"
                strSQL += "[AutoOpenlinks] = @AutoOpenlinks,"
                strSQL += "[ImageBlock] = @ImageBlock,"
                strSQL += "[Hidden] = @Hidden,"
                strSQL += "[MaxState] = @MaxState,"
                strSQL += "[heightScreen] = @heightScreen,"
                strSQL += "[Encoding] = @Encoding,"
                strSQL += "[GroupIdentifier] = @GroupIdentifier,"
                strSQL += "[logon] = @logon,"
                strSQL += "[Password] = @Password,"
                strSQL += "[AddToReaderButton] = @AddToReaderButton,"
                strSQL += "[Webservice] = @Webservice,"
                strSQL += "[Channel] = @Channel,"
                strSQL += "[ChannelFeed] = @ChannelFeed,"
                strSQL += "[HiddenMenu] = @HiddenMenu,"
                strSQL += "[KeepItem] = @KeepItem,"
                strSQL += "[PictureTop] = @PictureTop,"
                strSQL += "[PictureBackGround] = @PictureBackGround,"
                strSQL += "[SearchUrl] = @SearchUrl,"
                strSQL += "[SchemaColor] = @SchemaColor,"
                strSQL += "[IconFeed] = @IconFeed,"
                strSQL += "[FontSize] = @FontSize,"
                strSQL += "[VisibleDate] = @VisibleDate,"
                strSQL += "[VisibleAuthor] = @VisibleAuthor,"
                strSQL += "[TargetLink] = @TargetLink,"
                strSQL += "[SearchFeed] = @SearchFeed,"
                strSQL += "[SearchFeedID] = @SearchFeedID,"
                strSQL += "[Home] = @Home"
            Else

                strSQL += "[Name] = ?,"
                strSQL += "[Url] = ?,"
                strSQL += "[Website] = ?,"
                strSQL += "[Description] = ?,"
                strSQL += "[GroupID] = ?,"
                strSQL += "[NeverClose] = ?,"
                strSQL += "[PrivateItem] = ?,"
                strSQL += "[UserID] = ?,"
                strSQL += "[Sequence] = ?,"
                strSQL += "[RefreshByOpen] = ?,"
                strSQL += "[Refresh] = ?,"
                strSQL += "[RefreshSeconds] = ?,"
                strSQL += "[LastUpdate] = ?,"
                strSQL += "[WidthTab] = ?,"
                strSQL += "[AutoOpenlinks] = ?,"
                strSQL += "[ImageBlock] = ?,"
                strSQL += "[Hidden] = ?,"
                strSQL += "[MaxState] = ?,"
                strSQL += "[heightScreen] = ?,"
                strSQL += "[Encoding] = ?,"
                strSQL += "[GroupIdentifier] = ?,"
                strSQL += "[logon] = ?,"
                strSQL += "[Password] = ?,"
                strSQL += "[AddToReaderButton] = ?,"
                strSQL += "[Webservice] = ?,"
                strSQL += "[Channel] = ?,"
                strSQL += "[ChannelFeed] = ?,"
                strSQL += "[HiddenMenu] = ?,"
                strSQL += "[KeepItem] = ?,"
                strSQL += "[PictureTop] = ?,"
                strSQL += "[PictureBackGround] = ?,"
                strSQL += "[SearchUrl] = ?,"
                strSQL += "[SchemaColor] = ?,"
                strSQL += "[IconFeed] = ?,"
                strSQL += "[FontSize] = ?,"
                strSQL += "[VisibleDate] = ?,"
                strSQL += "[VisibleAuthor] = ?,"
                strSQL += "[TargetLink] = ?,"
                strSQL += "[SearchFeed] = ?,"
                strSQL += "[SearchFeedID] = ?,"
                strSQL += "[Home] = ?"

            End If

            ' The key comes last in the text, which is why its parameter is added last.
            If ClsGlobal.IsSqlServer = False Then
                strSQL = strSQL & " Where [RssFeedID] = @RssFeedID"
            Else
                strSQL = strSQL & " Where [RssFeedID] = ?"
            End If

            ' Setup commandobject
            myCommand = New OleDbCommand(strSQL, SqlConnection)

            ' Setup parameters

            'Name
            myCommand.Parameters.Add(New OleDbParameter("Name", OleDbType.VarWChar))
            ' Size matches the 50-character limit CheckData enforces, so a value that passed
            ' CheckData fits.
            myCommand.Parameters("Name").Size = 50
            If Name <> "" Then
                myCommand.Parameters("Name").Value = Name
            Else
                ' Empty text is stored as NULL, and Fetch turns a NULL column back into the empty
                ' string, so "" and NULL come back the same.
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
            'Website
            myCommand.Parameters.Add(New OleDbParameter("Website", OleDbType.VarWChar))
            myCommand.Parameters("Website").Size = 250
            If Website <> "" Then
                myCommand.Parameters("Website").Value = Website
            Else
                myCommand.Parameters("Website").Value = DBNull.Value
            End If
            'Description
            myCommand.Parameters.Add(New OleDbParameter("Description", OleDbType.VarWChar))
            ' Size 0 lets OleDb take the length from the value; CheckData sets no limit for
            ' Description.
            myCommand.Parameters("Description").Size = 0
            If Description <> "" Then
                myCommand.Parameters("Description").Value = Description
            Else
                myCommand.Parameters("Description").Value = DBNull.Value
            End If
            'GroupID
            myCommand.Parameters.Add(New OleDbParameter("GroupID", OleDbType.Guid, 8, "GroupID"))
            ' Guid values are sent as they are; Guid.Empty is written as a GUID value rather than
            ' NULL.
            myCommand.Parameters("GroupID").Value = GroupID
            'NeverClose
            myCommand.Parameters.Add(New OleDbParameter("NeverClose", OleDbType.Boolean))
            myCommand.Parameters("NeverClose").Value = NeverClose
            'PrivateItem
            myCommand.Parameters.Add(New OleDbParameter("PrivateItem", OleDbType.Boolean))
            myCommand.Parameters("PrivateItem").Value = PrivateItem
            'UserID
            myCommand.Parameters.Add(New OleDbParameter("UserID", OleDbType.Guid, 8, "UserID"))
            myCommand.Parameters("UserID").Value = UserID
            'Sequence
            myCommand.Parameters.Add(New OleDbParameter("Sequence", OleDbType.Integer))
            ' Sequence is a Long but goes out as a 32-bit integer parameter.
            myCommand.Parameters("Sequence").Value = Sequence
            'RefreshByOpen
            myCommand.Parameters.Add(New OleDbParameter("RefreshByOpen", OleDbType.Boolean))
            myCommand.Parameters("RefreshByOpen").Value = RefreshByOpen
            'Refresh
            myCommand.Parameters.Add(New OleDbParameter("Refresh", OleDbType.Boolean))
            myCommand.Parameters("Refresh").Value = Refresh
            'RefreshSeconds
            myCommand.Parameters.Add(New OleDbParameter("RefreshSeconds", OleDbType.Integer))
            myCommand.Parameters("RefreshSeconds").Value = RefreshSeconds
            'LastUpdate
            myCommand.Parameters.Add(New OleDbParameter("LastUpdate", OleDbType.VarWChar))
            myCommand.Parameters("LastUpdate").Size = 100
            If LastUpdate <> "" Then
                myCommand.Parameters("LastUpdate").Value = LastUpdate
            Else
                myCommand.Parameters("LastUpdate").Value = DBNull.Value
            End If
            'WidthTab
            myCommand.Parameters.Add(New OleDbParameter("WidthTab", OleDbType.Integer))
            myCommand.Parameters("WidthTab").Value = WidthTab
            'AutoOpenlinks
            myCommand.Parameters.Add(New OleDbParameter("AutoOpenlinks", OleDbType.Boolean))
            myCommand.Parameters("AutoOpenlinks").Value = AutoOpenlinks
            'ImageBlock
            myCommand.Parameters.Add(New OleDbParameter("ImageBlock", OleDbType.VarWChar))
            myCommand.Parameters("ImageBlock").Size = 255
            If ImageBlock <> "" Then
                myCommand.Parameters("ImageBlock").Value = ImageBlock
            Else
                myCommand.Parameters("ImageBlock").Value = DBNull.Value
            End If
            'Hidden
            myCommand.Parameters.Add(New OleDbParameter("Hidden", OleDbType.Boolean))
            myCommand.Parameters("Hidden").Value = Hidden
            'MaxState
            myCommand.Parameters.Add(New OleDbParameter("MaxState", OleDbType.Boolean))
            myCommand.Parameters("MaxState").Value = MaxState
            'heightScreen
            myCommand.Parameters.Add(New OleDbParameter("heightScreen", OleDbType.Integer))
            myCommand.Parameters("heightScreen").Value = heightScreen
            'Encoding
            myCommand.Parameters.Add(New OleDbParameter("Encoding", OleDbType.VarWChar))
            myCommand.Parameters("Encoding").Size = 50
            If Encoding <> "" Then
                myCommand.Parameters("Encoding").Value = Encoding
            Else
                myCommand.Parameters("Encoding").Value = DBNull.Value
            End If
            'GroupIdentifier
            myCommand.Parameters.Add(New OleDbParameter("GroupIdentifier", OleDbType.Guid, 8, "GroupIdentifier"))
            myCommand.Parameters("GroupIdentifier").Value = GroupIdentifier
            'logon
            myCommand.Parameters.Add(New OleDbParameter("logon", OleDbType.VarWChar))
            myCommand.Parameters("logon").Size = 50
            If logon <> "" Then
                myCommand.Parameters("logon").Value = logon
            Else
                myCommand.Parameters("logon").Value = DBNull.Value
            End If
            'Password
            myCommand.Parameters.Add(New OleDbParameter("Password", OleDbType.VarWChar))
            myCommand.Parameters("Password").Size = 100
            ' The test is on the encrypted text, not the property, so the column becomes NULL only
            ' when EncryptString returns an empty string.
            If EncryptedPassword <> "" Then
                myCommand.Parameters("Password").Value = EncryptedPassword
            Else
                myCommand.Parameters("Password").Value = DBNull.Value
            End If
            'AddToReaderButton
            myCommand.Parameters.Add(New OleDbParameter("AddToReaderButton", OleDbType.Boolean))
            myCommand.Parameters("AddToReaderButton").Value = AddToReaderButton
            'Webservice
            myCommand.Parameters.Add(New OleDbParameter("Webservice", OleDbType.Boolean))
            myCommand.Parameters("Webservice").Value = Webservice
            'Channel
            myCommand.Parameters.Add(New OleDbParameter("Channel", OleDbType.VarWChar))
            myCommand.Parameters("Channel").Size = 100
            If Channel <> "" Then
                myCommand.Parameters("Channel").Value = Channel
            Else
                myCommand.Parameters("Channel").Value = DBNull.Value
            End If
            'ChannelFeed
            myCommand.Parameters.Add(New OleDbParameter("ChannelFeed", OleDbType.Boolean))
            myCommand.Parameters("ChannelFeed").Value = ChannelFeed
            'HiddenMenu
            myCommand.Parameters.Add(New OleDbParameter("HiddenMenu", OleDbType.Boolean))
            myCommand.Parameters("HiddenMenu").Value = HiddenMenu
            'KeepItem
            myCommand.Parameters.Add(New OleDbParameter("KeepItem", OleDbType.Boolean))
            myCommand.Parameters("KeepItem").Value = KeepItem
            'PictureTop
            myCommand.Parameters.Add(New OleDbParameter("PictureTop", OleDbType.VarWChar))
            myCommand.Parameters("PictureTop").Size = 250
            If PictureTop <> "" Then
                myCommand.Parameters("PictureTop").Value = PictureTop
            Else
                myCommand.Parameters("PictureTop").Value = DBNull.Value
            End If
            'PictureBackGround
            myCommand.Parameters.Add(New OleDbParameter("PictureBackGround", OleDbType.VarWChar))
            myCommand.Parameters("PictureBackGround").Size = 250
            If PictureBackGround <> "" Then
                myCommand.Parameters("PictureBackGround").Value = PictureBackGround
            Else
                myCommand.Parameters("PictureBackGround").Value = DBNull.Value
            End If
            'SearchUrl
            myCommand.Parameters.Add(New OleDbParameter("SearchUrl", OleDbType.VarWChar))
            myCommand.Parameters("SearchUrl").Size = 250
            If SearchUrl <> "" Then
                myCommand.Parameters("SearchUrl").Value = SearchUrl
            Else
                myCommand.Parameters("SearchUrl").Value = DBNull.Value
            End If
            'SchemaColor
            myCommand.Parameters.Add(New OleDbParameter("SchemaColor", OleDbType.VarWChar))
            myCommand.Parameters("SchemaColor").Size = 50
            If SchemaColor <> "" Then
                myCommand.Parameters("SchemaColor").Value = SchemaColor
            Else
                myCommand.Parameters("SchemaColor").Value = DBNull.Value
            End If
            'IconFeed
            myCommand.Parameters.Add(New OleDbParameter("IconFeed", OleDbType.VarWChar))
            myCommand.Parameters("IconFeed").Size = 250
            If IconFeed <> "" Then
                myCommand.Parameters("IconFeed").Value = IconFeed
            Else
                myCommand.Parameters("IconFeed").Value = DBNull.Value
            End If
            'FontSize
            myCommand.Parameters.Add(New OleDbParameter("FontSize", OleDbType.Integer))
            myCommand.Parameters("FontSize").Value = FontSize
            'VisibleDate
            myCommand.Parameters.Add(New OleDbParameter("VisibleDate", OleDbType.Boolean))
            myCommand.Parameters("VisibleDate").Value = VisibleDate
            'VisibleAuthor
            myCommand.Parameters.Add(New OleDbParameter("VisibleAuthor", OleDbType.Boolean))
            myCommand.Parameters("VisibleAuthor").Value = VisibleAuthor
            'TargetLink
            myCommand.Parameters.Add(New OleDbParameter("TargetLink", OleDbType.VarWChar))
            myCommand.Parameters("TargetLink").Size = 50
            If TargetLink <> "" Then
                myCommand.Parameters("TargetLink").Value = TargetLink
            Else
                myCommand.Parameters("TargetLink").Value = DBNull.Value
            End If
            'SearchFeed
            myCommand.Parameters.Add(New OleDbParameter("SearchFeed", OleDbType.Boolean))
            myCommand.Parameters("SearchFeed").Value = SearchFeed
            'SearchFeedID
            myCommand.Parameters.Add(New OleDbParameter("SearchFeedID", OleDbType.Guid, 8, "SearchFeedID"))
            myCommand.Parameters("SearchFeedID").Value = SearchFeedID
            'Home
            myCommand.Parameters.Add(New OleDbParameter("Home", OleDbType.Boolean))
            myCommand.Parameters("Home").Value = Home

            'RssFeedID
            myCommand.Parameters.Add(New OleDbParameter("RssFeedID", OleDbType.Guid, 8, "RssFeedID"))
            ' Identifies the row to change; the caller must have set RssFeedID, usually through
            ' Fetch or AddNew, before calling Update.
            myCommand.Parameters("RssFeedID").Value = RssFeedID

            ' Run SQL statement.
            myCommand.ExecuteNonQuery()

            ' The number of affected rows is not checked, so an RssFeedID with no matching row
            ' still yields True.
            Update = True

        Catch SQLexc As OleDbException

            ' Only OleDbException is turned into False with ErrorMessage; any other exception
            ' propagates and skips the Closeconnection below.
            Update = False
            ErrorMessage = SQLexc.Message

        End Try

        ' Close connnection.
        Closeconnection()

    End Function


    '
    ' Add funcion
    '
    Public Function AddNew() As Boolean

        ' Same validation gate as Update: nothing is opened or inserted when a length check fails.
        If Not CheckData() Then
            AddNew = False
            Exit Function
        End If
        DefaultRestore()

        Dim cr As New CommonLib.CryptoCore
        ' As in Update, only the Password parameter receives the encrypted text.
        ' ImportDataView relies on this step, so the values it copies in are treated as plain
        ' text.
        Dim EncryptedPassword As String = cr.EncryptString(Password)

        ' Open connection.
        OpenConnection()


        'Sequence Solve

        Sequence = GetNewSequence()
        ' Open connection.
        OpenConnection()

        ' Create SQL statement.
        Dim strSQL As String

        ' By this point Sequence has been overwritten by GetNewSequence, so any Sequence the
        ' caller set is discarded and the new row goes after the highest one in the freshly loaded
        ' list. OpenConnection runs again after it because GetNewSequence ends with
        ' Closeconnection, which closes a private connection.
        strSQL = "Insert Into RssFeed "
        ' The column list, the VALUES list and the Parameters.Add calls below must stay in the
        ' same order, since OleDb binds by position; RssFeedID comes first in all three.
        strSQL = strSQL + "(  [RssFeedID]," 'Key
        strSQL = strSQL + "  [Name],"
        strSQL = strSQL + "  [Url],"
        strSQL = strSQL + "  [Website],"
        strSQL = strSQL + "  [Description],"
        strSQL = strSQL + "  [GroupID],"
        strSQL = strSQL + "  [NeverClose],"
        strSQL = strSQL + "  [PrivateItem],"
        strSQL = strSQL + "  [UserID],"
        strSQL = strSQL + "  [Sequence],"
        strSQL = strSQL + "  [RefreshByOpen],"
        strSQL = strSQL + "  [Refresh],"
        strSQL = strSQL + "  [RefreshSeconds],"
        strSQL = strSQL + "  [LastUpdate],"
        strSQL = strSQL + "  [WidthTab],"
        strSQL = strSQL + "  [AutoOpenlinks],"
        strSQL = strSQL + "  [ImageBlock],"
        strSQL = strSQL + "  [Hidden],"
        strSQL = strSQL + "  [MaxState],"
        strSQL = strSQL + "  [heightScreen],"
        strSQL = strSQL + "  [Encoding],"
        strSQL = strSQL + "  [GroupIdentifier],"
        strSQL = strSQL + "  [logon],"
        strSQL = strSQL + "  [Password],"
        strSQL = strSQL + "  [AddToReaderButton],"
        strSQL = strSQL + "  [Webservice],"
        strSQL = strSQL + "  [Channel],"
        strSQL = strSQL + "  [ChannelFeed],"
        strSQL = strSQL + "  [HiddenMenu],"
        strSQL = strSQL + "  [KeepItem],"
        strSQL = strSQL + "  [PictureTop],"
        strSQL = strSQL + "  [PictureBackGround],"
        strSQL = strSQL + "  [SearchUrl],"
        strSQL = strSQL + "  [SchemaColor],"
        strSQL = strSQL + "  [IconFeed],"
        strSQL = strSQL + "  [FontSize],"
        strSQL = strSQL + "  [VisibleDate],"
        strSQL = strSQL + "  [VisibleAuthor],"
        strSQL = strSQL + "  [TargetLink],"
        strSQL = strSQL + "  [SearchFeed],"
        strSQL = strSQL + "  [SearchFeedID],"
        strSQL = strSQL + "  [Home])"

        ' Named or ? markers are chosen the same way as in Update.
        If ClsGlobal.IsSqlServer = False Then
            strSQL = strSQL + "Values ( @RssFeedID , " 'Key
            strSQL = strSQL + " @Name , "
            strSQL = strSQL + " @Url , "
            strSQL = strSQL + " @Website , "
            strSQL = strSQL + " @Description , "
            strSQL = strSQL + " @GroupID , "
            strSQL = strSQL + " @NeverClose , "
            strSQL = strSQL + " @PrivateItem , "
            strSQL = strSQL + " @UserID , "
            strSQL = strSQL + " @Sequence , "
            strSQL = strSQL + " @RefreshByOpen , "
            strSQL = strSQL + " @Refresh , "
            strSQL = strSQL + " @RefreshSeconds , "
            strSQL = strSQL + " @LastUpdate , "
            strSQL = strSQL + " @WidthTab , "
            strSQL = strSQL + " @AutoOpenlinks , "
            strSQL = strSQL + " @ImageBlock , "
            strSQL = strSQL + " @Hidden , "
            strSQL = strSQL + " @MaxState , "
            strSQL = strSQL + " @heightScreen , "
            strSQL = strSQL + " @Encoding , "
            strSQL = strSQL + " @GroupIdentifier , "
            strSQL = strSQL + " @logon , "
            strSQL = strSQL + " @Password , "
            strSQL = strSQL + " @AddToReaderButton , "
            strSQL = strSQL + " @Webservice , "
            strSQL = strSQL + " @Channel , "
            strSQL = strSQL + " @ChannelFeed , "
            strSQL = strSQL + " @HiddenMenu , "
            strSQL = strSQL + " @KeepItem , "
            strSQL = strSQL + " @PictureTop , "
            strSQL = strSQL + " @PictureBackGround , "
            strSQL = strSQL + " @SearchUrl , "
            strSQL = strSQL + " @SchemaColor , "
            strSQL = strSQL + " @IconFeed , "
            strSQL = strSQL + " @FontSize , "
            strSQL = strSQL + " @VisibleDate , "
            strSQL = strSQL + " @VisibleAuthor , "
            strSQL = strSQL + " @TargetLink , "
            strSQL = strSQL + " @SearchFeed , "
            strSQL = strSQL + " @SearchFeedID , "
            strSQL = strSQL + " @Home )"
        Else
            strSQL = strSQL + "Values ( ?, " 'Key
            strSQL = strSQL + " ?, " 'Name
            strSQL = strSQL + " ?, " 'Url
            strSQL = strSQL + " ?, " 'Website
            strSQL = strSQL + " ?, " 'Description
            strSQL = strSQL + " ?, " 'GroupID
            strSQL = strSQL + " ?, " 'NeverClose
            strSQL = strSQL + " ?, " 'PrivateItem
            strSQL = strSQL + " ?, " 'UserID
            strSQL = strSQL + " ?, " 'Sequence
            strSQL = strSQL + " ?, " 'RefreshByOpen
            strSQL = strSQL + " ?, " 'Refresh
            strSQL = strSQL + " ?, " 'RefreshSeconds
            strSQL = strSQL + " ?, " 'LastUpdate
            strSQL = strSQL + " ?, " 'WidthTab
            strSQL = strSQL + " ?, " 'AutoOpenlinks
            strSQL = strSQL + " ?, " 'ImageBlock
            strSQL = strSQL + " ?, " 'Hidden
            strSQL = strSQL + " ?, " 'MaxState
            strSQL = strSQL + " ?, " 'heightScreen
            strSQL = strSQL + " ?, " 'Encoding
            strSQL = strSQL + " ?, " 'GroupIdentifier
            strSQL = strSQL + " ?, " 'logon
            strSQL = strSQL + " ?, " 'Password
            strSQL = strSQL + " ?, " 'AddToReaderButton
            strSQL = strSQL + " ?, " 'Webservice
            strSQL = strSQL + " ?, " 'Channel
            strSQL = strSQL + " ?, " 'ChannelFeed
            strSQL = strSQL + " ?, " 'HiddenMenu
            strSQL = strSQL + " ?, " 'KeepItem
            strSQL = strSQL + " ?, " 'PictureTop
            strSQL = strSQL + " ?, " 'PictureBackGround
            strSQL = strSQL + " ?, " 'SearchUrl
            strSQL = strSQL + " ?, " 'SchemaColor
            strSQL = strSQL + " ?, " 'IconFeed
            strSQL = strSQL + " ?, " 'FontSize
            strSQL = strSQL + " ?, " 'VisibleDate
            strSQL = strSQL + " ?, " 'VisibleAuthor
            strSQL = strSQL + " ?, " 'TargetLink
            strSQL = strSQL + " ?, " 'SearchFeed
            strSQL = strSQL + " ?, " 'SearchFeedID
            strSQL = strSQL + " ?)" 'Home
        End If
        ' Create instance of Command Object
        Dim myCommand As New OleDbCommand(strSQL, SqlConnection)

        'RssFeedID
        myCommand.Parameters.Add(New OleDbParameter("RssFeedID", OleDbType.Guid, 8, "RssFeedID"))
        ' By default a fresh GUID is generated and written back to RssFeedID, so after a
        ' successful AddNew the instance refers to the new row and Update or Delete can follow.
        ' With NoNewGuid set, as ImportDataView does, the current RssFeedID is inserted, and any
        ' database rejection of that key surfaces as an OleDbException caught below.
        If NoNewGuid = False Then
            Dim mguid As Guid = Guid.NewGuid()
            myCommand.Parameters("RssFeedID").Value = mguid
            RssFeedID = mguid
        Else
            myCommand.Parameters("RssFeedID").Value = RssFeedID
        End If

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
        'Website
        myCommand.Parameters.Add(New OleDbParameter("Website", OleDbType.VarWChar))
        myCommand.Parameters("Website").Size = 250
        If Website <> "" Then
            myCommand.Parameters("Website").Value = Website
        Else
            myCommand.Parameters("Website").Value = DBNull.Value
        End If
        'Description
        myCommand.Parameters.Add(New OleDbParameter("Description", OleDbType.VarWChar))
        myCommand.Parameters("Description").Size = 0
        If Description <> "" Then
            myCommand.Parameters("Description").Value = Description
        Else
            myCommand.Parameters("Description").Value = DBNull.Value
        End If
        'GroupID
        myCommand.Parameters.Add(New OleDbParameter("GroupID", OleDbType.Guid, 8, "GroupID"))
        myCommand.Parameters("GroupID").Value = GroupID
        'NeverClose
        myCommand.Parameters.Add(New OleDbParameter("NeverClose", OleDbType.Boolean))
        myCommand.Parameters("NeverClose").Value = NeverClose
        'PrivateItem
        myCommand.Parameters.Add(New OleDbParameter("PrivateItem", OleDbType.Boolean))
        myCommand.Parameters("PrivateItem").Value = PrivateItem
        'UserID
        myCommand.Parameters.Add(New OleDbParameter("UserID", OleDbType.Guid, 8, "UserID"))
        myCommand.Parameters("UserID").Value = UserID
        'Sequence
        myCommand.Parameters.Add(New OleDbParameter("Sequence", OleDbType.Integer))
        myCommand.Parameters("Sequence").Value = Sequence
        'RefreshByOpen
        myCommand.Parameters.Add(New OleDbParameter("RefreshByOpen", OleDbType.Boolean))
        myCommand.Parameters("RefreshByOpen").Value = RefreshByOpen
        'Refresh
        myCommand.Parameters.Add(New OleDbParameter("Refresh", OleDbType.Boolean))
        myCommand.Parameters("Refresh").Value = Refresh
        'RefreshSeconds
        myCommand.Parameters.Add(New OleDbParameter("RefreshSeconds", OleDbType.Integer))
        myCommand.Parameters("RefreshSeconds").Value = RefreshSeconds
        'LastUpdate
        myCommand.Parameters.Add(New OleDbParameter("LastUpdate", OleDbType.VarWChar))
        myCommand.Parameters("LastUpdate").Size = 100
        If LastUpdate <> "" Then
            myCommand.Parameters("LastUpdate").Value = LastUpdate
        Else
            myCommand.Parameters("LastUpdate").Value = DBNull.Value
        End If
        'WidthTab
        myCommand.Parameters.Add(New OleDbParameter("WidthTab", OleDbType.Integer))
        myCommand.Parameters("WidthTab").Value = WidthTab
        'AutoOpenlinks
        myCommand.Parameters.Add(New OleDbParameter("AutoOpenlinks", OleDbType.Boolean))
        myCommand.Parameters("AutoOpenlinks").Value = AutoOpenlinks
        'ImageBlock
        myCommand.Parameters.Add(New OleDbParameter("ImageBlock", OleDbType.VarWChar))
        myCommand.Parameters("ImageBlock").Size = 255
        If ImageBlock <> "" Then
            myCommand.Parameters("ImageBlock").Value = ImageBlock
        Else
            myCommand.Parameters("ImageBlock").Value = DBNull.Value
        End If
        'Hidden
        myCommand.Parameters.Add(New OleDbParameter("Hidden", OleDbType.Boolean))
        myCommand.Parameters("Hidden").Value = Hidden
        'MaxState
        myCommand.Parameters.Add(New OleDbParameter("MaxState", OleDbType.Boolean))
        myCommand.Parameters("MaxState").Value = MaxState
        'heightScreen
        myCommand.Parameters.Add(New OleDbParameter("heightScreen", OleDbType.Integer))
        myCommand.Parameters("heightScreen").Value = heightScreen
        'Encoding
        myCommand.Parameters.Add(New OleDbParameter("Encoding", OleDbType.VarWChar))
        myCommand.Parameters("Encoding").Size = 50
        If Encoding <> "" Then
            myCommand.Parameters("Encoding").Value = Encoding
        Else
            myCommand.Parameters("Encoding").Value = DBNull.Value
        End If
        'GroupIdentifier
        myCommand.Parameters.Add(New OleDbParameter("GroupIdentifier", OleDbType.Guid, 8, "GroupIdentifier"))
        myCommand.Parameters("GroupIdentifier").Value = GroupIdentifier
        'logon
        myCommand.Parameters.Add(New OleDbParameter("logon", OleDbType.VarWChar))
        myCommand.Parameters("logon").Size = 50
        If logon <> "" Then
            myCommand.Parameters("logon").Value = logon
        Else
            myCommand.Parameters("logon").Value = DBNull.Value
        End If
        'Password
        myCommand.Parameters.Add(New OleDbParameter("Password", OleDbType.VarWChar))
        myCommand.Parameters("Password").Size = 100
        If EncryptedPassword <> "" Then
            myCommand.Parameters("Password").Value = EncryptedPassword
        Else
            myCommand.Parameters("Password").Value = DBNull.Value
        End If
        'AddToReaderButton
        myCommand.Parameters.Add(New OleDbParameter("AddToReaderButton", OleDbType.Boolean))
        myCommand.Parameters("AddToReaderButton").Value = AddToReaderButton
        'Webservice
        myCommand.Parameters.Add(New OleDbParameter("Webservice", OleDbType.Boolean))
        myCommand.Parameters("Webservice").Value = Webservice
        'Channel
        myCommand.Parameters.Add(New OleDbParameter("Channel", OleDbType.VarWChar))
        myCommand.Parameters("Channel").Size = 100
        If Channel <> "" Then
            myCommand.Parameters("Channel").Value = Channel
        Else
            myCommand.Parameters("Channel").Value = DBNull.Value
        End If
        'ChannelFeed
        myCommand.Parameters.Add(New OleDbParameter("ChannelFeed", OleDbType.Boolean))
        myCommand.Parameters("ChannelFeed").Value = ChannelFeed
        'HiddenMenu
        myCommand.Parameters.Add(New OleDbParameter("HiddenMenu", OleDbType.Boolean))
        myCommand.Parameters("HiddenMenu").Value = HiddenMenu
        'KeepItem
        myCommand.Parameters.Add(New OleDbParameter("KeepItem", OleDbType.Boolean))
        myCommand.Parameters("KeepItem").Value = KeepItem
        'PictureTop
        myCommand.Parameters.Add(New OleDbParameter("PictureTop", OleDbType.VarWChar))
        myCommand.Parameters("PictureTop").Size = 250
        If PictureTop <> "" Then
            myCommand.Parameters("PictureTop").Value = PictureTop
        Else
            myCommand.Parameters("PictureTop").Value = DBNull.Value
        End If
        'PictureBackGround
        myCommand.Parameters.Add(New OleDbParameter("PictureBackGround", OleDbType.VarWChar))
        myCommand.Parameters("PictureBackGround").Size = 250
        If PictureBackGround <> "" Then
            myCommand.Parameters("PictureBackGround").Value = PictureBackGround
        Else
            myCommand.Parameters("PictureBackGround").Value = DBNull.Value
        End If
        'SearchUrl
        myCommand.Parameters.Add(New OleDbParameter("SearchUrl", OleDbType.VarWChar))
        myCommand.Parameters("SearchUrl").Size = 250
        If SearchUrl <> "" Then
            myCommand.Parameters("SearchUrl").Value = SearchUrl
        Else
            myCommand.Parameters("SearchUrl").Value = DBNull.Value
        End If
        'SchemaColor
        myCommand.Parameters.Add(New OleDbParameter("SchemaColor", OleDbType.VarWChar))
        myCommand.Parameters("SchemaColor").Size = 50
        If SchemaColor <> "" Then
            myCommand.Parameters("SchemaColor").Value = SchemaColor
        Else
            myCommand.Parameters("SchemaColor").Value = DBNull.Value
        End If
        'IconFeed
        myCommand.Parameters.Add(New OleDbParameter("IconFeed", OleDbType.VarWChar))
        myCommand.Parameters("IconFeed").Size = 250
        If IconFeed <> "" Then
            myCommand.Parameters("IconFeed").Value = IconFeed
        Else
            myCommand.Parameters("IconFeed").Value = DBNull.Value
        End If
        'FontSize
        myCommand.Parameters.Add(New OleDbParameter("FontSize", OleDbType.Integer))
        myCommand.Parameters("FontSize").Value = FontSize
        'VisibleDate
        myCommand.Parameters.Add(New OleDbParameter("VisibleDate", OleDbType.Boolean))
        myCommand.Parameters("VisibleDate").Value = VisibleDate
        'VisibleAuthor
        myCommand.Parameters.Add(New OleDbParameter("VisibleAuthor", OleDbType.Boolean))
        myCommand.Parameters("VisibleAuthor").Value = VisibleAuthor
        'TargetLink
        myCommand.Parameters.Add(New OleDbParameter("TargetLink", OleDbType.VarWChar))
        myCommand.Parameters("TargetLink").Size = 50
        If TargetLink <> "" Then
            myCommand.Parameters("TargetLink").Value = TargetLink
        Else
            myCommand.Parameters("TargetLink").Value = DBNull.Value
        End If
        'SearchFeed
        myCommand.Parameters.Add(New OleDbParameter("SearchFeed", OleDbType.Boolean))
        myCommand.Parameters("SearchFeed").Value = SearchFeed
        'SearchFeedID
        myCommand.Parameters.Add(New OleDbParameter("SearchFeedID", OleDbType.Guid, 8, "SearchFeedID"))
        myCommand.Parameters("SearchFeedID").Value = SearchFeedID
        'Home
        myCommand.Parameters.Add(New OleDbParameter("Home", OleDbType.Boolean))
        myCommand.Parameters("Home").Value = Home

        ' Run SQL statement.
        Try
            ' Only the execution is guarded; exceptions from the encryption or from opening the
            ' connection occur before this Try and propagate to the caller.
            myCommand.ExecuteNonQuery()

            AddNew = True

        Catch SQLexc As OleDbException
            Dim Msg As String = SQLexc.Message
            AddNew = False
            ErrorMessage = SQLexc.Message

        End Try

        ' Close connnection.
        Closeconnection()

    End Function


    '
    ' Function to retrieve the information from database
    ' 
    Public Function Fetch(ByVal RssFeedID As Guid) As Boolean

        ' Clear runs first so that any column that is NULL in the row keeps the value from Clear
        ' and GetDefaulValues rather than one from a previously loaded record; for example a NULL
        ' RefreshSeconds ends up as 600.
        Try
            ' Clear property bag.
            Clear()

            OpenConnection()

            Dim cmd As New OleDbCommand()
            Dim dvw As DataView

            cmd.Connection = SqlConnection
            cmd.CommandType = CommandType.Text

            Dim da As OleDbDataAdapter
            Dim ds As DataSet
            Dim SqlCommand As String

            ' Inside Fetch the name RssFeedID means the parameter, which shadows the property, so
            ' the property is set through its backing field. This happens before the query, so
            ' even when no row is found the instance keeps the requested ID rather than the empty
            ' one Clear set.
            _RssFeedID = RssFeedID
            ' Create SQL statement.
            If ClsGlobal.IsSqlServer = False Then
                ' The tab characters are only whitespace inside the statement; the marker style
                ' follows ClsGlobal.IsSqlServer as elsewhere.
                SqlCommand = "Select * From RssFeed where " _
                             & vbTab & vbTab & "RssFeedID = @RssFeedID"
            Else
                SqlCommand = "Select * From RssFeed where " _
                             & vbTab & vbTab & "RssFeedID = ?"
            End If
            ' Create instance of Command Object
            cmd = New OleDbCommand(SqlCommand, SqlConnection)
            cmd.Parameters.Add(New OleDbParameter("RssFeedID", OleDbType.Guid, 8, "RssFeedID"))
            cmd.Parameters("RssFeedID").Value = RssFeedID

            da = New OleDbDataAdapter(cmd)
            ds = New DataSet()

            da.Fill(ds)

            If ds.Tables.Count > 0 Then

                dvw = ds.Tables(0).DefaultView

                ' Exactly one row is required; zero rows, more than one, or no table at all give
                ' False with the properties left at their cleared defaults apart from the ID.
                If dvw.Count = 1 Then
                    ' The record is in the database.

                    If Not IsDBNull(dvw(0).Item("RssFeedID")) Then
                        ' GuidConverter.ConvertToString accepts the column whether the provider
                        ' returns a Guid or its text, and New Guid parses the result back. Since
                        ' RssFeedID here is the parameter, this step does not change the property.
                        Dim myguid As New GuidConverter()
                        RssFeedID = New Guid(myguid.ConvertToString(dvw(0).Item("RssFeedID")))
                    End If
                    If Not IsDBNull(dvw(0).Item("Name")) Then
                        Name = Convert.ToString(dvw(0).Item("Name"))
                    End If
                    If Not IsDBNull(dvw(0).Item("Url")) Then
                        Url = Convert.ToString(dvw(0).Item("Url"))
                    End If
                    If Not IsDBNull(dvw(0).Item("Website")) Then
                        Website = Convert.ToString(dvw(0).Item("Website"))
                    End If
                    If Not IsDBNull(dvw(0).Item("Description")) Then
                        Description = Convert.ToString(dvw(0).Item("Description"))
                    End If
                    If Not IsDBNull(dvw(0).Item("GroupID")) Then
                        Dim myguid As New GuidConverter()
                        GroupID = New Guid(myguid.ConvertToString(dvw(0).Item("GroupID")))
                    End If
                    If Not IsDBNull(dvw(0).Item("NeverClose")) Then
                        NeverClose = Convert.ToBoolean(dvw(0).Item("NeverClose"))
                    End If
                    If Not IsDBNull(dvw(0).Item("PrivateItem")) Then
                        PrivateItem = Convert.ToBoolean(dvw(0).Item("PrivateItem"))
                    End If
                    If Not IsDBNull(dvw(0).Item("UserID")) Then
                        Dim myguid As New GuidConverter()
                        UserID = New Guid(myguid.ConvertToString(dvw(0).Item("UserID")))
                    End If
                    If Not IsDBNull(dvw(0).Item("Sequence")) Then
                        ' Convert.ToInt32 feeds the Long properties; a stored value beyond the
                        ' Int32 range throws an OverflowException, which is not an OleDbException
                        ' and so leaves Fetch without reaching Closeconnection.
                        Sequence = Convert.ToInt32(dvw(0).Item("Sequence"))
                    End If
                    If Not IsDBNull(dvw(0).Item("RefreshByOpen")) Then
                        RefreshByOpen = Convert.ToBoolean(dvw(0).Item("RefreshByOpen"))
                    End If
                    If Not IsDBNull(dvw(0).Item("Refresh")) Then
                        Refresh = Convert.ToBoolean(dvw(0).Item("Refresh"))
                    End If
                    If Not IsDBNull(dvw(0).Item("RefreshSeconds")) Then
                        RefreshSeconds = Convert.ToInt32(dvw(0).Item("RefreshSeconds"))
                    End If
                    If Not IsDBNull(dvw(0).Item("LastUpdate")) Then
                        LastUpdate = Convert.ToString(dvw(0).Item("LastUpdate"))
                    End If
                    If Not IsDBNull(dvw(0).Item("WidthTab")) Then
                        WidthTab = Convert.ToInt32(dvw(0).Item("WidthTab"))
                    End If
                    If Not IsDBNull(dvw(0).Item("AutoOpenlinks")) Then
                        AutoOpenlinks = Convert.ToBoolean(dvw(0).Item("AutoOpenlinks"))
                    End If
                    If Not IsDBNull(dvw(0).Item("ImageBlock")) Then
                        ImageBlock = Convert.ToString(dvw(0).Item("ImageBlock"))
                    End If
                    If Not IsDBNull(dvw(0).Item("Hidden")) Then
                        Hidden = Convert.ToBoolean(dvw(0).Item("Hidden"))
                    End If
                    If Not IsDBNull(dvw(0).Item("MaxState")) Then
                        MaxState = Convert.ToBoolean(dvw(0).Item("MaxState"))
                    End If
                    If Not IsDBNull(dvw(0).Item("heightScreen")) Then
                        heightScreen = Convert.ToInt32(dvw(0).Item("heightScreen"))
                    End If
                    If Not IsDBNull(dvw(0).Item("Encoding")) Then
                        Encoding = Convert.ToString(dvw(0).Item("Encoding"))
                    End If
                    If Not IsDBNull(dvw(0).Item("GroupIdentifier")) Then
                        Dim myguid As New GuidConverter()
                        GroupIdentifier = New Guid(myguid.ConvertToString(dvw(0).Item("GroupIdentifier")))
                    End If
                    If Not IsDBNull(dvw(0).Item("logon")) Then
                        logon = Convert.ToString(dvw(0).Item("logon"))
                    End If
                    If Not IsDBNull(dvw(0).Item("Password")) Then
                        Password = Convert.ToString(dvw(0).Item("Password"))
                    End If
                    If Not IsDBNull(dvw(0).Item("AddToReaderButton")) Then
                        AddToReaderButton = Convert.ToBoolean(dvw(0).Item("AddToReaderButton"))
                    End If
                    If Not IsDBNull(dvw(0).Item("Webservice")) Then
                        Webservice = Convert.ToBoolean(dvw(0).Item("Webservice"))
                    End If
                    If Not IsDBNull(dvw(0).Item("Channel")) Then
                        Channel = Convert.ToString(dvw(0).Item("Channel"))
                    End If
                    If Not IsDBNull(dvw(0).Item("ChannelFeed")) Then
                        ChannelFeed = Convert.ToBoolean(dvw(0).Item("ChannelFeed"))
                    End If
                    If Not IsDBNull(dvw(0).Item("HiddenMenu")) Then
                        HiddenMenu = Convert.ToBoolean(dvw(0).Item("HiddenMenu"))
                    End If
                    If Not IsDBNull(dvw(0).Item("KeepItem")) Then
                        KeepItem = Convert.ToBoolean(dvw(0).Item("KeepItem"))
                    End If
                    If Not IsDBNull(dvw(0).Item("PictureTop")) Then
                        PictureTop = Convert.ToString(dvw(0).Item("PictureTop"))
                    End If
                    If Not IsDBNull(dvw(0).Item("PictureBackGround")) Then
                        PictureBackGround = Convert.ToString(dvw(0).Item("PictureBackGround"))
                    End If
                    If Not IsDBNull(dvw(0).Item("SearchUrl")) Then
                        SearchUrl = Convert.ToString(dvw(0).Item("SearchUrl"))
                    End If
                    If Not IsDBNull(dvw(0).Item("SchemaColor")) Then
                        SchemaColor = Convert.ToString(dvw(0).Item("SchemaColor"))
                    End If
                    If Not IsDBNull(dvw(0).Item("IconFeed")) Then
                        IconFeed = Convert.ToString(dvw(0).Item("IconFeed"))
                    End If
                    If Not IsDBNull(dvw(0).Item("FontSize")) Then
                        FontSize = Convert.ToInt32(dvw(0).Item("FontSize"))
                    End If
                    If Not IsDBNull(dvw(0).Item("VisibleDate")) Then
                        VisibleDate = Convert.ToBoolean(dvw(0).Item("VisibleDate"))
                    End If
                    If Not IsDBNull(dvw(0).Item("VisibleAuthor")) Then
                        VisibleAuthor = Convert.ToBoolean(dvw(0).Item("VisibleAuthor"))
                    End If
                    If Not IsDBNull(dvw(0).Item("TargetLink")) Then
                        TargetLink = Convert.ToString(dvw(0).Item("TargetLink"))
                    End If
                    If Not IsDBNull(dvw(0).Item("SearchFeed")) Then
                        SearchFeed = Convert.ToBoolean(dvw(0).Item("SearchFeed"))
                    End If
                    If Not IsDBNull(dvw(0).Item("SearchFeedID")) Then
                        Dim myguid As New GuidConverter()
                        SearchFeedID = New Guid(myguid.ConvertToString(dvw(0).Item("SearchFeedID")))
                    End If
                    If Not IsDBNull(dvw(0).Item("Home")) Then
                        Home = Convert.ToBoolean(dvw(0).Item("Home"))
                    End If

                    ' Decryption runs after all columns are read, so Password holds plain text
                    ' once Fetch returns True; an empty or NULL stored password stays the empty
                    ' string and is never passed to DecryptString.
                    Dim cr As New CommonLib.CryptoCore

                    'Input password
                    If Password <> "" Then Password = cr.DecryptString(Password)


                    Fetch = True
                Else
                    Fetch = False

                End If
            End If
        Catch SQLexc As OleDbException

            ' Only OleDbException is caught; other exceptions, such as a malformed GUID or an
            ' overflow, leave before Closeconnection.
            ErrorMessage = SQLexc.Message
            Fetch = False

        End Try

        ' Close connnection.
        Closeconnection()

    End Function

    ''' <summary>
    ''' Hook called by Update and AddNew after CheckData and before the command is built; its body
    ''' is empty, so it currently changes nothing.
    ''' </summary>
    Public Sub DefaultRestore()

    End Sub

    '
    ' Check is right data was sent to the class
    '
    Public Function CheckData() As Boolean
        ' Checks run in a fixed order and stop at the first field that is too long, so
        ' ErrorMessage names only that one; a 51-character Name together with a 300-character Url
        ' reports only Name. The limits match the parameter sizes set in Update and AddNew, and
        ' the string getters turn Nothing into "", so Length is safe to call.
        If Name.Length > 50 Then
            ErrorMessage = "Name can have maximum 50 characters"
            CheckData = False
            Exit Function
        End If
        If Url.Length > 250 Then
            ErrorMessage = "Url can have maximum 250 characters"
            CheckData = False
            Exit Function
        End If
        If Website.Length > 250 Then
            ErrorMessage = "Website can have maximum 250 characters"
            CheckData = False
            Exit Function
        End If
        If LastUpdate.Length > 100 Then
            ErrorMessage = "LastUpdate can have maximum 100 characters"
            CheckData = False
            Exit Function
        End If
        If ImageBlock.Length > 255 Then
            ErrorMessage = "ImageBlock can have maximum 255 characters"
            CheckData = False
            Exit Function
        End If
        If Encoding.Length > 50 Then
            ErrorMessage = "Encoding can have maximum 50 characters"
            CheckData = False
            Exit Function
        End If
        If logon.Length > 50 Then
            ErrorMessage = "logon can have maximum 50 characters"
            CheckData = False
            Exit Function
        End If
        ' Measures the plain-text Password; Update and AddNew send its encrypted form, not this
        ' string, to the database.
        If Password.Length > 100 Then
            ErrorMessage = "Password can have maximum 100 characters"
            CheckData = False
            Exit Function
        End If
        If Channel.Length > 100 Then
            ErrorMessage = "Channel can have maximum 100 characters"
            CheckData = False
            Exit Function
        End If
        If PictureTop.Length > 250 Then
            ErrorMessage = "PictureTop can have maximum 250 characters"
            CheckData = False
            Exit Function
        End If
        If PictureBackGround.Length > 250 Then
            ErrorMessage = "PictureBackGround can have maximum 250 characters"
            CheckData = False
            Exit Function
        End If
        If SearchUrl.Length > 250 Then
            ErrorMessage = "SearchUrl can have maximum 250 characters"
            CheckData = False
            Exit Function
        End If
        If SchemaColor.Length > 50 Then
            ErrorMessage = "SchemaColor can have maximum 50 characters"
            CheckData = False
            Exit Function
        End If
        If IconFeed.Length > 250 Then
            ErrorMessage = "IconFeed can have maximum 250 characters"
            CheckData = False
            Exit Function
        End If
        If TargetLink.Length > 50 Then
            ErrorMessage = "TargetLink can have maximum 50 characters"
            CheckData = False
            Exit Function
        End If
        ' Description, the GUIDs, the flags and the numbers are not checked.
        CheckData = True
    End Function


    ''' <summary>
    ''' Clear sets it to Guid.Empty, Fetch to the requested ID, and AddNew to a new GUID unless
    ''' NoNewGuid is set; Update and Delete use it as the row key.
    ''' </summary>
    Public Property RssFeedID() As Guid
        Get
            Return _RssFeedID
        End Get
        Set(ByVal Value As Guid)
            _RssFeedID = Value
        End Set
    End Property

    Public Property Name() As String
        Get
            ' This and every other string getter turn a Nothing backing field into "" and store
            ' it, so the <> "" tests in the write methods and the Length checks in CheckData never
            ' see Nothing.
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

    Public Property Website() As String
        Get
            If Microsoft.VisualBasic.IsNothing(_Website) Then _Website = ""
            Return _Website
        End Get
        Set(ByVal Value As String)
            _Website = Value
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

    Public Property NeverClose() As Boolean
        Get
            Return _NeverClose
        End Get
        Set(ByVal Value As Boolean)
            _NeverClose = Value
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
    ''' AddNew overrides this with GetNewSequence on insert; Update writes whatever is here.
    ''' </summary>
    Public Property Sequence() As Long
        Get
            Return _Sequence
        End Get
        Set(ByVal Value As Long)
            _Sequence = Value
        End Set
    End Property

    Public Property RefreshByOpen() As Boolean
        Get
            Return _RefreshByOpen
        End Get
        Set(ByVal Value As Boolean)
            _RefreshByOpen = Value
        End Set
    End Property

    Public Property Refresh() As Boolean
        Get
            Return _Refresh
        End Get
        Set(ByVal Value As Boolean)
            _Refresh = Value
        End Set
    End Property

    Public Property RefreshSeconds() As Long
        Get
            Return _RefreshSeconds
        End Get
        Set(ByVal Value As Long)
            _RefreshSeconds = Value
        End Set
    End Property

    Public Property LastUpdate() As String
        Get
            If Microsoft.VisualBasic.IsNothing(_LastUpdate) Then _LastUpdate = ""
            Return _LastUpdate
        End Get
        Set(ByVal Value As String)
            _LastUpdate = Value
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

    Public Property AutoOpenlinks() As Boolean
        Get
            Return _AutoOpenlinks
        End Get
        Set(ByVal Value As Boolean)
            _AutoOpenlinks = Value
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

    Public Property Hidden() As Boolean
        Get
            Return _Hidden
        End Get
        Set(ByVal Value As Boolean)
            _Hidden = Value
        End Set
    End Property

    Public Property MaxState() As Boolean
        Get
            Return _MaxState
        End Get
        Set(ByVal Value As Boolean)
            _MaxState = Value
        End Set
    End Property

    Public Property heightScreen() As Long
        Get
            Return _heightScreen
        End Get
        Set(ByVal Value As Long)
            _heightScreen = Value
        End Set
    End Property

    Public Property Encoding() As String
        Get
            If Microsoft.VisualBasic.IsNothing(_Encoding) Then _Encoding = ""
            Return _Encoding
        End Get
        Set(ByVal Value As String)
            _Encoding = Value
        End Set
    End Property

    Public Property GroupIdentifier() As Guid
        Get
            Return _GroupIdentifier
        End Get
        Set(ByVal Value As Guid)
            _GroupIdentifier = Value
        End Set
    End Property

    Public Property logon() As String
        Get
            If Microsoft.VisualBasic.IsNothing(_logon) Then _logon = ""
            Return _logon
        End Get
        Set(ByVal Value As String)
            _logon = Value
        End Set
    End Property

    Public Property Password() As String
        Get
            If Microsoft.VisualBasic.IsNothing(_Password) Then _Password = ""
            Return _Password
        End Get
        Set(ByVal Value As String)
            _Password = Value
        End Set
    End Property

    Public Property AddToReaderButton() As Boolean
        Get
            Return _AddToReaderButton
        End Get
        Set(ByVal Value As Boolean)
            _AddToReaderButton = Value
        End Set
    End Property

    Public Property Webservice() As Boolean
        Get
            Return _Webservice
        End Get
        Set(ByVal Value As Boolean)
            _Webservice = Value
        End Set
    End Property

    Public Property Channel() As String
        Get
            If Microsoft.VisualBasic.IsNothing(_Channel) Then _Channel = ""
            Return _Channel
        End Get
        Set(ByVal Value As String)
            _Channel = Value
        End Set
    End Property

    Public Property ChannelFeed() As Boolean
        Get
            Return _ChannelFeed
        End Get
        Set(ByVal Value As Boolean)
            _ChannelFeed = Value
        End Set
    End Property

    Public Property HiddenMenu() As Boolean
        Get
            Return _HiddenMenu
        End Get
        Set(ByVal Value As Boolean)
            _HiddenMenu = Value
        End Set
    End Property

    Public Property KeepItem() As Boolean
        Get
            Return _KeepItem
        End Get
        Set(ByVal Value As Boolean)
            _KeepItem = Value
        End Set
    End Property

    Public Property PictureTop() As String
        Get
            If Microsoft.VisualBasic.IsNothing(_PictureTop) Then _PictureTop = ""
            Return _PictureTop
        End Get
        Set(ByVal Value As String)
            _PictureTop = Value
        End Set
    End Property

    Public Property PictureBackGround() As String
        Get
            If Microsoft.VisualBasic.IsNothing(_PictureBackGround) Then _PictureBackGround = ""
            Return _PictureBackGround
        End Get
        Set(ByVal Value As String)
            _PictureBackGround = Value
        End Set
    End Property

    Public Property SearchUrl() As String
        Get
            If Microsoft.VisualBasic.IsNothing(_SearchUrl) Then _SearchUrl = ""
            Return _SearchUrl
        End Get
        Set(ByVal Value As String)
            _SearchUrl = Value
        End Set
    End Property

    Public Property SchemaColor() As String
        Get
            If Microsoft.VisualBasic.IsNothing(_SchemaColor) Then _SchemaColor = ""
            Return _SchemaColor
        End Get
        Set(ByVal Value As String)
            _SchemaColor = Value
        End Set
    End Property

    Public Property IconFeed() As String
        Get
            If Microsoft.VisualBasic.IsNothing(_IconFeed) Then _IconFeed = ""
            Return _IconFeed
        End Get
        Set(ByVal Value As String)
            _IconFeed = Value
        End Set
    End Property

    Public Property FontSize() As Long
        Get
            Return _FontSize
        End Get
        Set(ByVal Value As Long)
            _FontSize = Value
        End Set
    End Property

    Public Property VisibleDate() As Boolean
        Get
            Return _VisibleDate
        End Get
        Set(ByVal Value As Boolean)
            _VisibleDate = Value
        End Set
    End Property

    Public Property VisibleAuthor() As Boolean
        Get
            Return _VisibleAuthor
        End Get
        Set(ByVal Value As Boolean)
            _VisibleAuthor = Value
        End Set
    End Property

    Public Property TargetLink() As String
        Get
            If Microsoft.VisualBasic.IsNothing(_TargetLink) Then _TargetLink = ""
            Return _TargetLink
        End Get
        Set(ByVal Value As String)
            _TargetLink = Value
        End Set
    End Property

    Public Property SearchFeed() As Boolean
        Get
            Return _SearchFeed
        End Get
        Set(ByVal Value As Boolean)
            _SearchFeed = Value
        End Set
    End Property

    Public Property SearchFeedID() As Guid
        Get
            Return _SearchFeedID
        End Get
        Set(ByVal Value As Guid)
            _SearchFeedID = Value
        End Set
    End Property

    Public Property Home() As Boolean
        Get
            Return _Home
        End Get
        Set(ByVal Value As Boolean)
            _Home = Value
        End Set
    End Property
    '
    ' Before update event
    Public Function BeforeUpdate() As Boolean
        ' Returns True unconditionally; neither Update nor AddNew calls it.
        Dim myret As Boolean = True
        ' Do what ever you need to do before update in the database
        Return myret
    End Function

    '
    ' Delete all records
    '
    Public Function DeleteAll() As Boolean
        ' Removes every row of RssFeed with no criteria and no security filter, whoever the user
        ' is. GlDataView is not reloaded, so DvwRssFeed keeps showing the deleted rows until
        ' ResetList.
        Try
            OpenConnection()

            ' Create SQL statement.
            Dim strSQL As String

            strSQL = "Delete From RssFeed "

            ' Create instance of Command Object
            Dim myCommand As OleDbCommand

            ' Setup commandobject
            myCommand = New OleDbCommand(strSQL, SqlConnection)

            ' Run SQL statement.
            myCommand.ExecuteNonQuery()

            DeleteAll = True

        Catch SQLexc As OleDbException

            DeleteAll = False
            ErrorMessage = SQLexc.Message

        End Try

        ' Close connnection.
        Closeconnection()
    End Function

    '
    ' Delete current Record
    '
    Public Function Delete() As Boolean
        Try
            OpenConnection()

            ' Create SQL statement.
            Dim strSQL As String

            ' Deletes the row whose key equals the current RssFeedID property, so Fetch or AddNew
            ' must have set it; a key with no row still returns True because the affected count is
            ' ignored, and the cached list is not reloaded.
            strSQL = "Delete From RssFeed Where "

            If ClsGlobal.IsSqlServer = False Then
                strSQL += " RssFeedID = @RssFeedID"
            Else
                strSQL += " RssFeedID = ?"
            End If

            ' Create instance of Command Object
            Dim myCommand As OleDbCommand

            ' Setup commandobject
            myCommand = New OleDbCommand(strSQL, SqlConnection)

            myCommand.Parameters.Add(New OleDbParameter("RssFeedID", OleDbType.Guid, 8, "RssFeedID"))
            myCommand.Parameters("RssFeedID").Value = RssFeedID
            ' Run SQL statement.
            myCommand.ExecuteNonQuery()

            Delete = True

        Catch SQLexc As OleDbException

            Delete = False
            ErrorMessage = SQLexc.Message

        End Try

        ' Close connnection.
        Closeconnection()
    End Function

    '
    ' Get the highest id
    '   returns the maximum value of ID in database
    '
    Private Function GetNewId() As Long
        ' Returns Max(RssFeedID) converted with Convert.ToInt32; any exception, including the
        ' conversion of a NULL maximum on an empty table, is swallowed and the result stays 0.
        Try
            ' Open connection.
            OpenConnection()
            Dim Dvw As DataView

            Dim cmd As New OleDbCommand()

            cmd.Connection = SqlConnection
            cmd.CommandType = CommandType.Text

            Dim da As OleDbDataAdapter
            Dim ds As DataSet
            Dim SqlCommand As String

            ' Create SQL statement.
            SqlCommand = "Select Max(RssFeedID) as MaxID From RssFeed"

            ' Create instance of Command Object
            cmd = New OleDbCommand(SqlCommand, SqlConnection)

            da = New OleDbDataAdapter(cmd)
            ds = New DataSet()
            da.Fill(ds)
            If ds.Tables.Count > 0 Then
                Dvw = ds.Tables(0).DefaultView
                If Dvw.Count = 1 Then
                    ' The record is in the database.
                    GetNewId = Convert.ToInt32(Dvw(0).Item("MaxID"))
                Else
                    GetNewId = 0
                End If
            End If
        Catch
        End Try
        ' Close connnection.
        Closeconnection()

    End Function

    ''' <summary>
    ''' Makes the instance hold the first row of the cached list, or creates a first record when the
    ''' list is empty. It reads DvwRssFeed, so order and filter are those of the last list load, not
    ''' necessarily the whole table.
    ''' </summary>
    Public Function FetchFirst() As Boolean
        If DvwRssFeed.Count = 0 Then
            ' Retorna un registro por defecte
            GetDefaulValues()
            ' Defaults are applied on top of whatever the properties already hold, since Clear is
            ' not called here; AddNew then inserts them under a new GUID unless NoNewGuid is set,
            ' and AddNew's result is returned.
            FetchFirst = AddNew()
        Else
            ' The key goes through ToString and New Guid, so this works whether the column returns
            ' a Guid or text.
            FetchFirst = Fetch(New Guid(DvwRssFeed(0).Item("RssFeedID").ToString()))
        End If

    End Function

    ''' <summary>
    ''' Sets both refresh flags and AddToReaderButton to True, RefreshSeconds to 600, FontSize to
    ''' 11, and Sequence, WidthTab and heightScreen to 0. Other fields keep their values, which is
    ''' why Clear calls this after resetting everything.
    ''' </summary>
    Public Sub GetDefaulValues()
        Sequence = Convert.ToInt32(0)
        RefreshByOpen = True
        Refresh = True
        RefreshSeconds = Convert.ToInt32(600)
        WidthTab = Convert.ToInt32(0)
        heightScreen = Convert.ToInt32(0)
        AddToReaderButton = True
        FontSize = Convert.ToInt32(11)

    End Sub

    '
    ' Clear (reset) the property bag
    '
    Public Sub Clear()
        ' Guid fields are reset through their backing fields to Guid.Empty; strings through the
        ' properties to "".
        _RssFeedID = System.Guid.Empty
        Name = ""
        Url = ""
        Website = ""
        Description = ""
        _GroupID = System.Guid.Empty
        ' Assigning Nothing to a Boolean or Long gives False or 0 in Visual Basic.
        NeverClose = Nothing
        PrivateItem = Nothing
        _UserID = System.Guid.Empty
        Sequence = Nothing
        RefreshByOpen = Nothing
        Refresh = Nothing
        RefreshSeconds = Nothing
        LastUpdate = ""
        WidthTab = Nothing
        AutoOpenlinks = Nothing
        ImageBlock = ""
        Hidden = Nothing
        MaxState = Nothing
        heightScreen = Nothing
        Encoding = ""
        _GroupIdentifier = System.Guid.Empty
        logon = ""
        Password = ""
        AddToReaderButton = Nothing
        Webservice = Nothing
        Channel = ""
        ChannelFeed = Nothing
        HiddenMenu = Nothing
        KeepItem = Nothing
        PictureTop = ""
        PictureBackGround = ""
        SearchUrl = ""
        SchemaColor = ""
        IconFeed = ""
        FontSize = Nothing
        VisibleDate = Nothing
        VisibleAuthor = Nothing
        TargetLink = ""
        SearchFeed = Nothing
        _SearchFeedID = System.Guid.Empty
        Home = Nothing
        ' Defaults go on last so they replace the zero values just assigned, e.g. RefreshSeconds
        ' goes from 0 to 600 and FontSize from 0 to 11.
        GetDefaulValues()

    End Sub

    Public Sub SaveAll()

    End Sub

    ''' <summary>
    ''' Forces a reload of the cached list with no criteria, undoing the narrowing a filtered
    ''' GetListRssFeed call leaves behind.
    ''' </summary>
    Public Sub ResetList()
        GlDataView = GetListRssFeed()
    End Sub

    ''' <summary>
    ''' Loads the list on first read and returns the same cached DataView afterwards until ResetList
    ''' or another GetListRssFeed call replaces it.
    ''' </summary>
    Public Property DvwRssFeed() As DataView
        Get
            If GlDataView Is Nothing Then
                GlDataView = GetListRssFeed()
            End If
            Return GlDataView
        End Get
        Set(ByVal Value As DataView)
            ' Assignment is not supported: the value is ignored and a message box is shown.
            MsgBox("Unexpected")
        End Set
    End Property
    ''' <summary>
    ''' Computes the next display order as one more than the highest Sequence in the freshly loaded
    ''' list, or 1 when the list is empty. Example: sequences 3, 7 and 5 are sorted to 3, 5, 7, and
    ''' the last row gives 7 + 1 = 8.
    ''' </summary>
    Private Function GetNewSequence() As Long
        Try
            ' Reloads through GetListRssFeed, so for non-administrators the highest value is taken
            ' from the rows the security rewrite lets through, not necessarily from the whole
            ' table.
            ResetList()

            ' Open connection.
            OpenConnection()
            ' Exit Try jumps past the Catch to Closeconnection, returning 1.
            If GlDataView.Count = 0 Then
                GetNewSequence = 1
                Exit Try
            End If
            ' Sorting the shared cached view also changes the order DvwRssFeed returns until the
            ' next reload. Ascending order puts NULL Sequence values first, so the last row holds
            ' the maximum.
            GlDataView.Sort = "Sequence"

            ' If the last Sequence is NULL, meaning every row's is, the conversion throws before
            ' any assignment and the function returns 0.
            GetNewSequence = Convert.ToInt64(GlDataView(GlDataView.Count - 1).Item("Sequence"))

            GetNewSequence = GetNewSequence + 1


        Catch ex As Exception
            ' Errors are shown in a message box rather than passed on; AddNew carries on with the
            ' returned value.
            MsgBox(ex.Message)
        End Try

        Closeconnection()

    End Function


    ''' <summary>
    ''' Returns each group name once, in the order its first feed appears by Sequence. Example:
    ''' feeds in groups A (Sequence 1), B (2) and A (3) give A, B. The inner join drops feeds
    ''' without a matching group, and NULL names are skipped.
    ''' </summary>
    Public Function GrGroupName(ByVal NoHidden As Boolean) As List(Of String)
        ' Open connection.
        OpenConnection()

        Dim cmd As New OleDbCommand()
        Dim dvw As DataView
        Dim ht As New Hashtable
        Dim myList As New List(Of String)
        cmd.Connection = SqlConnection
        cmd.CommandType = CommandType.Text

        Dim da As OleDbDataAdapter
        Dim ds As DataSet
        Dim Sql As String
        ' Create SQL statement.
        Sql = " Select GroupName From   RssFeed inner join Groups on RssFeed.GroupID = Groups.GroupID "
        ' With NoHidden, feeds whose Hidden flag is set do not contribute their group.
        If NoHidden Then
            Sql = Sql & " where Hidden = False "
        End If
        Sql = Sql & " order by Sequence "

        ' This query always passes through ClsGlobal.AdaptSql, unlike GetListRssFeed, which checks
        ' the connection string first.
        Sql = ClsGlobal.AdaptSql(Sql)

        ' Create instance of Command Object
        cmd = New OleDbCommand(Sql, SqlConnection)

        da = New OleDbDataAdapter(cmd)
        ds = New DataSet()

        ' No Try here: database errors propagate and Closeconnection is not reached.
        da.Fill(ds)

        If ds.Tables.Count > 0 Then
            dvw = ds.Tables(0).DefaultView
            For x As Integer = 0 To dvw.Count - 1
                If Not IsDBNull(dvw(x).Item("GroupName")) Then
                    ' Contains is a linear, case-sensitive search that keeps the first-seen order;
                    ' names differing only in case are both kept.
                    If Not myList.Contains(CStr(dvw(x).Item("GroupName"))) Then
                        myList.Add(CStr(dvw(x).Item("GroupName")))
                    End If
                End If
            Next
        End If

        Closeconnection()
        Return myList

    End Function
    ''' <summary>
    ''' Returns one row per group that has at least one feed, ordered by GroupName, with GroupID and
    ''' GroupName columns; database errors propagate as in GrGroupName.
    ''' </summary>
    Public Function GetGroupName(ByVal NoHidden As Boolean) As DataView
        ' Open connection.
        OpenConnection()

        Dim cmd As New OleDbCommand()
        Dim dvw As DataView = Nothing
        Dim ht As New Hashtable

        cmd.Connection = SqlConnection
        cmd.CommandType = CommandType.Text

        Dim da As OleDbDataAdapter
        Dim ds As DataSet
        Dim Sql As String
        ' Create SQL statement.
        If NoHidden Then
            ' Grouping also by hidden and keeping only hidden = false yields the groups that have
            ' at least one visible feed; this branch's result also carries a hidden column, so the
            ' column set differs from the other branch.
            Sql = " Select Groups.GroupID, GroupName, hidden  From  Groups  "
            Sql = Sql & " Inner join  RssFeed  on RssFeed.GroupID = Groups.GroupID  Group by Groups.GroupID, GroupName  , hidden having hidden = false order by GroupName"
        Else
            Sql = " Select Groups.GroupID, GroupName From  Groups  "
            Sql = Sql & " Inner join  RssFeed  on RssFeed.GroupID = Groups.GroupID  Group by Groups.GroupID, GroupName order by GroupName"
        End If

        ' Both branches go through AdaptSql before running.
        Sql = ClsGlobal.AdaptSql(Sql)

        ' Create instance of Command Object
        cmd = New OleDbCommand(Sql, SqlConnection)

        da = New OleDbDataAdapter(cmd)
        ds = New DataSet()

        da.Fill(ds)

        If ds.Tables.Count > 0 Then
            dvw = ds.Tables(0).DefaultView
        End If

        Closeconnection()
        Return dvw

    End Function

    ''' <summary>
    ''' Imports feed rows from another DataView. Rows whose RssFeedID already exists are left
    ''' untouched, not updated; the rest are built up field by field and inserted with their
    ''' original IDs. Columns are optional: a field missing from the source or NULL there keeps the
    ''' default that Fetch's Clear applied.
    ''' </summary>
    Public Function ImportDataView(ByVal Dvw As DataView)
        ' Sets the backing field so AddNew keeps the imported RssFeedID instead of generating one.
        _noNewguid = True

        For x As Integer = 0 To Dvw.Count - 1

            ' RssFeedID is read without a FieldExist or null check, so every source row needs this
            ' column with a value that CStr can turn into GUID text.
            RssFeedID = New Guid(CStr(Dvw.Item(x).Item("RssFeedID")))

            ' Fetch both tests for an existing row and, when none is found, resets the properties
            ' through Clear while keeping this ID, giving a clean starting state for the copy
            ' below. Its by-ID query has no security rewrite, so a row hidden from a
            ' non-administrator still counts as existing.
            If Fetch(RssFeedID) = True Then

            Else
                If FieldExist("RssFeedID", Dvw) Then
                    If Not IsDBNull(Dvw(x).Item("RssFeedID")) Then
                        RssFeedID = New Guid(CStr(Dvw.Item(x).Item("RssFeedID")))
                    End If
                End If


                If FieldExist("Name", Dvw) Then
                    If Not IsDBNull(Dvw(x).Item("Name")) Then
                        ' Values are assigned through late binding, relying on the source column
                        ' types converting to the property types.
                        Name = Dvw.Item(x).Item("Name")
                    End If
                End If


                If FieldExist("Url", Dvw) Then
                    If Not IsDBNull(Dvw(x).Item("Url")) Then
                        Url = Dvw.Item(x).Item("Url")
                    End If
                End If


                If FieldExist("Website", Dvw) Then
                    If Not IsDBNull(Dvw(x).Item("Website")) Then
                        Website = Dvw.Item(x).Item("Website")
                    End If
                End If


                If FieldExist("Description", Dvw) Then
                    If Not IsDBNull(Dvw(x).Item("Description")) Then
                        Description = Dvw.Item(x).Item("Description")
                    End If
                End If


                If FieldExist("GroupID", Dvw) Then
                    If Not IsDBNull(Dvw(x).Item("GroupID")) Then
                        GroupID = New Guid(CStr(Dvw.Item(x).Item("GroupID")))
                    End If
                End If


                If FieldExist("NeverClose", Dvw) Then
                    If Not IsDBNull(Dvw(x).Item("NeverClose")) Then
                        NeverClose = Dvw.Item(x).Item("NeverClose")
                    End If
                End If


                If FieldExist("PrivateItem", Dvw) Then
                    If Not IsDBNull(Dvw(x).Item("PrivateItem")) Then
                        PrivateItem = Dvw.Item(x).Item("PrivateItem")
                    End If
                End If


                If FieldExist("UserID", Dvw) Then
                    If Not IsDBNull(Dvw(x).Item("UserID")) Then
                        UserID = New Guid(CStr(Dvw.Item(x).Item("UserID")))
                    End If
                End If


                If FieldExist("Sequence", Dvw) Then
                    If Not IsDBNull(Dvw(x).Item("Sequence")) Then
                        ' Copied, but AddNew replaces Sequence with GetNewSequence, so imported
                        ' rows are appended after the current highest sequence instead of keeping
                        ' their own.
                        Sequence = Dvw.Item(x).Item("Sequence")
                    End If
                End If


                If FieldExist("RefreshByOpen", Dvw) Then
                    If Not IsDBNull(Dvw(x).Item("RefreshByOpen")) Then
                        RefreshByOpen = Dvw.Item(x).Item("RefreshByOpen")
                    End If
                End If


                If FieldExist("Refresh", Dvw) Then
                    If Not IsDBNull(Dvw(x).Item("Refresh")) Then
                        Refresh = Dvw.Item(x).Item("Refresh")
                    End If
                End If


                If FieldExist("RefreshSeconds", Dvw) Then
                    If Not IsDBNull(Dvw(x).Item("RefreshSeconds")) Then
                        RefreshSeconds = Dvw.Item(x).Item("RefreshSeconds")
                    End If
                End If


                If FieldExist("LastUpdate", Dvw) Then
                    If Not IsDBNull(Dvw(x).Item("LastUpdate")) Then
                        LastUpdate = Dvw.Item(x).Item("LastUpdate")
                    End If
                End If


                If FieldExist("WidthTab", Dvw) Then
                    If Not IsDBNull(Dvw(x).Item("WidthTab")) Then
                        WidthTab = Dvw.Item(x).Item("WidthTab")
                    End If
                End If


                If FieldExist("AutoOpenlinks", Dvw) Then
                    If Not IsDBNull(Dvw(x).Item("AutoOpenlinks")) Then
                        AutoOpenlinks = Dvw.Item(x).Item("AutoOpenlinks")
                    End If
                End If


                If FieldExist("ImageBlock", Dvw) Then
                    If Not IsDBNull(Dvw(x).Item("ImageBlock")) Then
                        ImageBlock = Dvw.Item(x).Item("ImageBlock")
                    End If
                End If


                If FieldExist("Hidden", Dvw) Then
                    If Not IsDBNull(Dvw(x).Item("Hidden")) Then
                        Hidden = Dvw.Item(x).Item("Hidden")
                    End If
                End If


                If FieldExist("MaxState", Dvw) Then
                    If Not IsDBNull(Dvw(x).Item("MaxState")) Then
                        MaxState = Dvw.Item(x).Item("MaxState")
                    End If
                End If


                If FieldExist("heightScreen", Dvw) Then
                    If Not IsDBNull(Dvw(x).Item("heightScreen")) Then
                        heightScreen = Dvw.Item(x).Item("heightScreen")
                    End If
                End If


                If FieldExist("Encoding", Dvw) Then
                    If Not IsDBNull(Dvw(x).Item("Encoding")) Then
                        Encoding = Dvw.Item(x).Item("Encoding")
                    End If
                End If


                If FieldExist("GroupIdentifier", Dvw) Then
                    If Not IsDBNull(Dvw(x).Item("GroupIdentifier")) Then
                        GroupIdentifier = New Guid(CStr(Dvw.Item(x).Item("GroupIdentifier")))
                    End If
                End If


                If FieldExist("logon", Dvw) Then
                    If Not IsDBNull(Dvw(x).Item("logon")) Then
                        logon = Dvw.Item(x).Item("logon")
                    End If
                End If


                If FieldExist("Password", Dvw) Then
                    If Not IsDBNull(Dvw(x).Item("Password")) Then
                        Password = Dvw.Item(x).Item("Password")
                    End If
                End If


                If FieldExist("AddToReaderButton", Dvw) Then
                    If Not IsDBNull(Dvw(x).Item("AddToReaderButton")) Then
                        AddToReaderButton = Dvw.Item(x).Item("AddToReaderButton")
                    End If
                End If


                If FieldExist("Webservice", Dvw) Then
                    If Not IsDBNull(Dvw(x).Item("Webservice")) Then
                        Webservice = Dvw.Item(x).Item("Webservice")
                    End If
                End If


                If FieldExist("Channel", Dvw) Then
                    If Not IsDBNull(Dvw(x).Item("Channel")) Then
                        Channel = Dvw.Item(x).Item("Channel")
                    End If
                End If


                If FieldExist("ChannelFeed", Dvw) Then
                    If Not IsDBNull(Dvw(x).Item("ChannelFeed")) Then
                        ChannelFeed = Dvw.Item(x).Item("ChannelFeed")
                    End If
                End If


                If FieldExist("HiddenMenu", Dvw) Then
                    If Not IsDBNull(Dvw(x).Item("HiddenMenu")) Then
                        HiddenMenu = Dvw.Item(x).Item("HiddenMenu")
                    End If
                End If


                If FieldExist("KeepItem", Dvw) Then
                    If Not IsDBNull(Dvw(x).Item("KeepItem")) Then
                        KeepItem = Dvw.Item(x).Item("KeepItem")
                    End If
                End If


                If FieldExist("PictureTop", Dvw) Then
                    If Not IsDBNull(Dvw(x).Item("PictureTop")) Then
                        PictureTop = Dvw.Item(x).Item("PictureTop")
                    End If
                End If


                If FieldExist("PictureBackGround", Dvw) Then
                    If Not IsDBNull(Dvw(x).Item("PictureBackGround")) Then
                        PictureBackGround = Dvw.Item(x).Item("PictureBackGround")
                    End If
                End If


                If FieldExist("SearchUrl", Dvw) Then
                    If Not IsDBNull(Dvw(x).Item("SearchUrl")) Then
                        SearchUrl = Dvw.Item(x).Item("SearchUrl")
                    End If
                End If


                If FieldExist("SchemaColor", Dvw) Then
                    If Not IsDBNull(Dvw(x).Item("SchemaColor")) Then
                        SchemaColor = Dvw.Item(x).Item("SchemaColor")
                    End If
                End If


                If FieldExist("IconFeed", Dvw) Then
                    If Not IsDBNull(Dvw(x).Item("IconFeed")) Then
                        IconFeed = Dvw.Item(x).Item("IconFeed")
                    End If
                End If


                If FieldExist("FontSize", Dvw) Then
                    If Not IsDBNull(Dvw(x).Item("FontSize")) Then
                        FontSize = Dvw.Item(x).Item("FontSize")
                    End If
                End If


                If FieldExist("VisibleDate", Dvw) Then
                    If Not IsDBNull(Dvw(x).Item("VisibleDate")) Then
                        VisibleDate = Dvw.Item(x).Item("VisibleDate")
                    End If
                End If


                If FieldExist("VisibleAuthor", Dvw) Then
                    If Not IsDBNull(Dvw(x).Item("VisibleAuthor")) Then
                        VisibleAuthor = Dvw.Item(x).Item("VisibleAuthor")
                    End If
                End If


                If FieldExist("TargetLink", Dvw) Then
                    If Not IsDBNull(Dvw(x).Item("TargetLink")) Then
                        TargetLink = Dvw.Item(x).Item("TargetLink")
                    End If
                End If


                If FieldExist("SearchFeed", Dvw) Then
                    If Not IsDBNull(Dvw(x).Item("SearchFeed")) Then
                        SearchFeed = Dvw.Item(x).Item("SearchFeed")
                    End If
                End If


                If FieldExist("SearchFeedID", Dvw) Then
                    If Not IsDBNull(Dvw(x).Item("SearchFeedID")) Then
                        SearchFeedID = New Guid(CStr(Dvw.Item(x).Item("SearchFeedID")))
                    End If
                End If


                If FieldExist("Home", Dvw) Then
                    If Not IsDBNull(Dvw(x).Item("Home")) Then
                        Home = Dvw.Item(x).Item("Home")
                    End If
                End If


                ' AddNew's result is ignored; a row that fails validation or insertion is skipped,
                ' with only ErrorMessage recording the last failure.
                AddNew()
            End If
        Next

        ' Resets to False whatever NoNewGuid was before the call; an exception inside the loop
        ' leaves it True, so later AddNew calls on this instance would keep reusing RssFeedID.
        _noNewguid = False
    End Function

    ''' <summary>
    ''' Case-insensitive match of a column name in the view's underlying table, e.g. "name" matches
    ''' "Name"; a table with no columns gives False.
    ''' </summary>
    Public Function FieldExist(ByVal Name As String, ByVal dvw As DataView) As Boolean
        For x As Integer = 0 To dvw.Table.Columns.Count - 1
            If Name.ToUpper = dvw.Table.Columns.Item(x).ColumnName.ToUpper Then
                Return True
            End If
        Next
        Return False
    End Function

    Private _noNewguid As Boolean
    ''' <summary>
    ''' When True, AddNew inserts the current RssFeedID instead of generating a new GUID.
    ''' </summary>
    Public Property NoNewGuid() As Boolean
        Get
            Return _noNewguid
        End Get
        Set(ByVal Value As Boolean)
            _noNewguid = Value
        End Set
    End Property
    ''' <summary>
    ''' Tells whether any feed in the current GroupID has ChannelFeed set; the current record itself
    ''' counts once it is saved with the flag. It runs through ClsGlobal.Query rather than this
    ''' class's connection handling, with the group ID embedded as a {guid {...}} literal.
    ''' </summary>
    Public Function HasChannelFeed() As Boolean

        Dim Dvw As DataView = ClsGlobal.Query("Select  RssFeedID from RssFeed where GroupID = {guid {" & _
        GroupID.ToString & "}} and Channelfeed = True ")
        If Dvw.Count > 0 Then
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Looks up a feed by exact URL through GetListRssFeed, so the security rewrite applies and the
    ''' cached list is replaced by the matching rows. On a match Feedid receives the first row's ID
    ''' and True is returned; otherwise Feedid is left unchanged.
    ''' </summary>
    Public Function UrlExist(ByVal url As String, ByRef Feedid As Guid) As Boolean
        ' Single quotes are doubled so a URL such as x'y stays inside the string literal.
        Dim Dvw As DataView = GetListRssFeed(" url = '" & Replace(url, "'", "''") & "'")
        If Dvw.Count = 0 Then
            Return False
        Else
            ' The column value is converted straight to the ByRef Guid, so the provider has to
            ' return it as a Guid.
            Feedid = Dvw(0).Item("RssFeedID")
            Return True
        End If

    End Function
    ''' <summary>
    ''' Lists groups that contain feeds linked through GroupToRssFeed to the current user's
    ''' UserGroupID, one row per group, ordered by name.
    ''' </summary>
    Public Function GetGroupsCurrentuser() As DataView
        ' Open connection.
        OpenConnection()

        Dim cmd As New OleDbCommand()
        Dim dvw As DataView = Nothing
        Dim ht As New Hashtable

        cmd.Connection = SqlConnection
        cmd.CommandType = CommandType.Text

        Dim da As OleDbDataAdapter
        Dim ds As DataSet
        Dim Sql As String
        ' Create SQL statement.
        Sql = " SELECT Groups.GroupID, Groups.GroupName, GroupToRssFeed.UserGroupID"
        Sql = Sql & " FROM (Groups INNER JOIN RssFeed ON Groups.GroupID = RssFeed.GroupID) INNER JOIN GroupToRssFeed ON RssFeed.RssFeedID = GroupToRssFeed.RssFeedID"
        Sql = Sql & " GROUP BY Groups.GroupID, Groups.GroupName, GroupToRssFeed.UserGroupID"
        ' HAVING filters on a grouped column, so it acts like a WHERE here; the user's group ID is
        ' written into the text as a {guid {...}} literal.
        Sql = Sql & " HAVING (((GroupToRssFeed.UserGroupID)={guid {" & user.UserGroupID.ToString & "}}))"
        Sql = Sql & " ORDER BY Groups.GroupName;"

        Sql = ClsGlobal.AdaptSql(Sql)

        ' Create instance of Command Object
        cmd = New OleDbCommand(Sql, SqlConnection)

        da = New OleDbDataAdapter(cmd)
        ds = New DataSet()

        da.Fill(ds)

        If ds.Tables.Count > 0 Then
            dvw = ds.Tables(0).DefaultView
        End If

        Closeconnection()
        Return dvw

    End Function

    ''' <summary>
    ''' Clears GroupIdentifier on every feed that holds the given value, leaving other columns
    ''' alone; returns True once the statement runs and False with ErrorMessage on an
    ''' OleDbException. The number of rows changed is not reported.
    ''' </summary>
    Public Function SetGuidToNothing(ByVal Uniqueidentifier As Guid) As Boolean
        Try
            OpenConnection()

            Dim strSQL As String
            Dim cmdDeleteAllSeats As OleDbCommand

            ' Guid.ToString gives the hyphenated text that goes inside the {guid {...}} literal;
            ' unlike the group queries, this statement is not passed through AdaptSql.
            strSQL = "UPDATE RssFeed SET GroupIdentifier = NULL where GroupIdentifier = {guid {" & Uniqueidentifier.ToString & "}}"
            ' Create instance of Command Object
            cmdDeleteAllSeats = New OleDbCommand(strSQL, SqlConnection)
            ' Run SQL statement.
            cmdDeleteAllSeats.ExecuteNonQuery()
            SetGuidToNothing = True

        Catch SQLexc As OleDbException
            ErrorMessage = SQLexc.Message
        End Try

        ' Close connnection.
        Closeconnection()
    End Function

End Class
