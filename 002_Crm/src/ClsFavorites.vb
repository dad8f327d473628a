Imports System.ComponentModel
Imports System.Data.OleDb

''' <summary>
''' Property bag for one Favorites row (a stored link), plus the list query. An instance holds one
''' record at a time; Fetch, Clear and ImportDataView overwrite its properties. Most database
''' failures come back as False with ErrorMessage set.
''' </summary>
Public Class ClsFavorites
    ''' <summary>
    ''' Cached result of the last GetListFavorites call, with whatever criteria that call used.
    ''' </summary>
    Private GlDataView As DataView

    Private _FavoriteID As Guid
    Private _Name As String = ""
    Private _Url As String = ""
    Private _Description As String = ""
    Private _GroupID As Guid
    Private _UserID As Guid
    Private _Sequence As Long
    Private _WidthTab As Long
    Private _NewWindowSametab As Boolean
    Private _NavigationHide As Boolean
    Private _DefaultBrowser As Boolean
    Private _ConfirmationBeforeClose As Boolean
    Private _OpenRssFeeds As Boolean
    Private _Hidden As Boolean
    Private _ImageBlock As String = ""
    Private _ExcludeCloudWeb As Boolean
    Private _CloudNewWindow As Boolean
    Private _Checked As Boolean
    Private _SearchInSite As String = ""
    Private _ExcludeMultiSearh As Boolean
    Private _PrivateItem As Boolean

    ' Connection
    Public SqlConnection As New OleDbConnection
    ''' <summary>
    ''' Holds the message of the last failure. Success never clears it.
    ''' </summary>
    Public ErrorMessage As String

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

    Sub New()
    End Sub

    ''' <summary>
    ''' True when Favorites has at least one row; no security clause is applied. Any error,
    ''' including a failed open, returns False.
    ''' </summary>
    Public Function HasItems() As Boolean
        Try
            OpenConnection()
            Dim cmd As New OleDbCommand("Select Top 1 FavoriteID from Favorites", SqlConnection)
            Dim da As New OleDbDataAdapter(cmd)
            Dim ds As New DataSet()
            da.Fill(ds)
            HasItems = ds.Tables.Count > 0 AndAlso ds.Tables(0).DefaultView.Count > 0
        Catch ex As Exception
            HasItems = False
        End Try
        Closeconnection()
    End Function

    ''' <summary>
    ''' Loads the Favorites rows with the group name joined in as GroupsGroupName. Criteria is raw
    ''' SQL placed after WHERE, so it may name the joined table, e.g. "Groups.GroupID = {guid
    ''' {...}}", and the caller must quote any values in it. For a user who is not an administrator
    ''' the ClsCriteria security clause is added. The result also replaces the cached list. Database
    ''' errors close the connection and reach the caller.
    ''' </summary>
    Public Function GetListFavorites(Optional ByVal Criteria As String = "") As DataView
        Dim Dvw As DataView = Nothing
        OpenConnection()

        Dim cmd As New OleDbCommand()
        Dim da As OleDbDataAdapter
        Dim Ds As DataSet
        Dim SqlCommand As String

        cmd.Connection = SqlConnection
        cmd.CommandType = CommandType.Text

        SqlCommand = "Select  Favorites.* "
        SqlCommand += ", Groups.GroupName as GroupsGroupName "
        SqlCommand += " From Favorites "
        SqlCommand += " left join  Groups on Favorites.GroupID = Groups.GroupID "

        If Criteria <> "" Then
            SqlCommand = SqlCommand & " Where " & Criteria
        End If

        'Security Clause
        If user.Administrator = False Then
            Dim SqlCr As New ClsCriteria(SqlCommand)
            SqlCr.AddWhere("Favorites", "FavoriteID")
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
        Try
            da.Fill(Ds)
        Catch
            Closeconnection()
            Throw
        End Try

        If Ds.Tables.Count > 0 Then
            Dvw = Ds.Tables(0).DefaultView
        End If
        GlDataView = Dvw
        GetListFavorites = Dvw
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
        If ConnectionStringDatabase = "" Then
            ConString = ClsGlobal.GetConnectionString
        Else
            ConString = ConnectionStringDatabase
        End If
        If InStr(1, ConString.ToUpper, "Server=tcp".ToUpper) Then
            _forcenew = True
        End If
        If _forcenew Then
            If SqlConnection.State <> ConnectionState.Open Then
                SqlConnection = New OleDbConnection()
                If ConnectionStringDatabase = "" Then
                    ConnectionStringDatabase = ClsGlobal.GetConnectionString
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

    ''' <summary>
    ''' Adds one parameter per column, in the column order of Update and AddNew: OLE DB binds
    ''' parameters by position, for both placeholder styles. Empty strings are written as NULL,
    ''' which Fetch reads back as "".
    ''' </summary>
    Private Sub AddParameters(ByVal myCommand As OleDbCommand)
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
        myCommand.Parameters("GroupID").Value = GroupID
        'UserID
        myCommand.Parameters.Add(New OleDbParameter("UserID", OleDbType.Guid))
        myCommand.Parameters("UserID").Value = UserID
        'Sequence
        myCommand.Parameters.Add(New OleDbParameter("Sequence", OleDbType.Integer))
        myCommand.Parameters("Sequence").Value = Sequence
        'WidthTab
        myCommand.Parameters.Add(New OleDbParameter("WidthTab", OleDbType.Integer))
        myCommand.Parameters("WidthTab").Value = WidthTab
        'NewWindowSametab
        myCommand.Parameters.Add(New OleDbParameter("NewWindowSametab", OleDbType.Boolean))
        myCommand.Parameters("NewWindowSametab").Value = NewWindowSametab
        'NavigationHide
        myCommand.Parameters.Add(New OleDbParameter("NavigationHide", OleDbType.Boolean))
        myCommand.Parameters("NavigationHide").Value = NavigationHide
        'DefaultBrowser
        myCommand.Parameters.Add(New OleDbParameter("DefaultBrowser", OleDbType.Boolean))
        myCommand.Parameters("DefaultBrowser").Value = DefaultBrowser
        'ConfirmationBeforeClose
        myCommand.Parameters.Add(New OleDbParameter("ConfirmationBeforeClose", OleDbType.Boolean))
        myCommand.Parameters("ConfirmationBeforeClose").Value = ConfirmationBeforeClose
        'OpenRssFeeds
        myCommand.Parameters.Add(New OleDbParameter("OpenRssFeeds", OleDbType.Boolean))
        myCommand.Parameters("OpenRssFeeds").Value = OpenRssFeeds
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
        'ExcludeCloudWeb
        myCommand.Parameters.Add(New OleDbParameter("ExcludeCloudWeb", OleDbType.Boolean))
        myCommand.Parameters("ExcludeCloudWeb").Value = ExcludeCloudWeb
        'CloudNewWindow
        myCommand.Parameters.Add(New OleDbParameter("CloudNewWindow", OleDbType.Boolean))
        myCommand.Parameters("CloudNewWindow").Value = CloudNewWindow
        'Checked
        myCommand.Parameters.Add(New OleDbParameter("Checked", OleDbType.Boolean))
        myCommand.Parameters("Checked").Value = Checked
        'SearchInSite
        myCommand.Parameters.Add(New OleDbParameter("SearchInSite", OleDbType.VarWChar))
        myCommand.Parameters("SearchInSite").Size = 255
        If SearchInSite <> "" Then
            myCommand.Parameters("SearchInSite").Value = SearchInSite
        Else
            myCommand.Parameters("SearchInSite").Value = DBNull.Value
        End If
        'ExcludeMultiSearh
        myCommand.Parameters.Add(New OleDbParameter("ExcludeMultiSearh", OleDbType.Boolean))
        myCommand.Parameters("ExcludeMultiSearh").Value = ExcludeMultiSearh
        'PrivateItem
        myCommand.Parameters.Add(New OleDbParameter("PrivateItem", OleDbType.Boolean))
        myCommand.Parameters("PrivateItem").Value = PrivateItem
    End Sub

    ''' <summary>
    ''' Writes every field to the row with the current FavoriteID. True means the statement ran,
    ''' even if no row had that key.
    ''' </summary>
    Public Function Update() As Boolean
        If Not CheckData() Then
            Update = False
            Exit Function
        End If

        Try
            OpenConnection()

            Dim strSQL As String
            strSQL = "Update Favorites Set "
            If ClsGlobal.IsSqlServer = False Then
                strSQL += "[Name] = @Name,"
                strSQL += "[Url] = @Url,"
                strSQL += "[Description] = @Description,"
                strSQL += "[GroupID] = @GroupID,"
                strSQL += "[UserID] = @UserID,"
                strSQL += "[Sequence] = @Sequence,"
                strSQL += "[WidthTab] = @WidthTab,"
                strSQL += "[NewWindowSametab] = @NewWindowSametab,"
                strSQL += "[NavigationHide] = @NavigationHide,"
                strSQL += "[DefaultBrowser] = @DefaultBrowser,"
                strSQL += "[ConfirmationBeforeClose] = @ConfirmationBeforeClose,"
                strSQL += "[OpenRssFeeds] = @OpenRssFeeds,"
                strSQL += "[Hidden] = @Hidden,"
                strSQL += "[ImageBlock] = @ImageBlock,"
                strSQL += "[ExcludeCloudWeb] = @ExcludeCloudWeb,"
                strSQL += "[CloudNewWindow] = @CloudNewWindow,"
                strSQL += "[Checked] = @Checked,"
                strSQL += "[SearchInSite] = @SearchInSite,"
                strSQL += "[ExcludeMultiSearh] = @ExcludeMultiSearh,"
                strSQL += "[PrivateItem] = @PrivateItem"
            Else
                strSQL += "[Name] = ?,"
                strSQL += "[Url] = ?,"
                strSQL += "[Description] = ?,"
                strSQL += "[GroupID] = ?,"
                strSQL += "[UserID] = ?,"
                strSQL += "[Sequence] = ?,"
                strSQL += "[WidthTab] = ?,"
                strSQL += "[NewWindowSametab] = ?,"
                strSQL += "[NavigationHide] = ?,"
                strSQL += "[DefaultBrowser] = ?,"
                strSQL += "[ConfirmationBeforeClose] = ?,"
                strSQL += "[OpenRssFeeds] = ?,"
                strSQL += "[Hidden] = ?,"
                strSQL += "[ImageBlock] = ?,"
                strSQL += "[ExcludeCloudWeb] = ?,"
                strSQL += "[CloudNewWindow] = ?,"
                strSQL += "[Checked] = ?,"
                strSQL += "[SearchInSite] = ?,"
                strSQL += "[ExcludeMultiSearh] = ?,"
                strSQL += "[PrivateItem] = ?"
            End If
            If ClsGlobal.IsSqlServer = False Then
                strSQL = strSQL & " Where [FavoriteID] = @FavoriteID"
            Else
                strSQL = strSQL & " Where [FavoriteID] = ?"
            End If

            Dim myCommand As New OleDbCommand(strSQL, SqlConnection)
            AddParameters(myCommand)
            ' The key belongs to the Where clause, so its parameter comes last.
            myCommand.Parameters.Add(New OleDbParameter("FavoriteID", OleDbType.Guid))
            myCommand.Parameters("FavoriteID").Value = FavoriteID
            myCommand.ExecuteNonQuery()
            Update = True
        Catch SQLexc As OleDbException
            Update = False
            ErrorMessage = SQLexc.Message
        End Try
        Closeconnection()
    End Function

    ''' <summary>
    ''' Inserts the fields as a new row. With NoNewGuid False a fresh key is written and copied back
    ''' into FavoriteID, also when the insert fails; with NoNewGuid True the current FavoriteID is
    ''' used as it is. Sequence is always replaced by the next free value, so a new row goes to the
    ''' end of the list.
    ''' </summary>
    Public Function AddNew() As Boolean
        If Not CheckData() Then
            AddNew = False
            Exit Function
        End If

        Sequence = GetNewSequence()
        OpenConnection()

        Dim strSQL As String
        strSQL = "Insert Into Favorites "
        strSQL += "(  [FavoriteID],"
        strSQL += "  [Name],"
        strSQL += "  [Url],"
        strSQL += "  [Description],"
        strSQL += "  [GroupID],"
        strSQL += "  [UserID],"
        strSQL += "  [Sequence],"
        strSQL += "  [WidthTab],"
        strSQL += "  [NewWindowSametab],"
        strSQL += "  [NavigationHide],"
        strSQL += "  [DefaultBrowser],"
        strSQL += "  [ConfirmationBeforeClose],"
        strSQL += "  [OpenRssFeeds],"
        strSQL += "  [Hidden],"
        strSQL += "  [ImageBlock],"
        strSQL += "  [ExcludeCloudWeb],"
        strSQL += "  [CloudNewWindow],"
        strSQL += "  [Checked],"
        strSQL += "  [SearchInSite],"
        strSQL += "  [ExcludeMultiSearh],"
        strSQL += "  [PrivateItem])"
        If ClsGlobal.IsSqlServer = False Then
            strSQL += " Values ( @FavoriteID , "
            strSQL += " @Name , "
            strSQL += " @Url , "
            strSQL += " @Description , "
            strSQL += " @GroupID , "
            strSQL += " @UserID , "
            strSQL += " @Sequence , "
            strSQL += " @WidthTab , "
            strSQL += " @NewWindowSametab , "
            strSQL += " @NavigationHide , "
            strSQL += " @DefaultBrowser , "
            strSQL += " @ConfirmationBeforeClose , "
            strSQL += " @OpenRssFeeds , "
            strSQL += " @Hidden , "
            strSQL += " @ImageBlock , "
            strSQL += " @ExcludeCloudWeb , "
            strSQL += " @CloudNewWindow , "
            strSQL += " @Checked , "
            strSQL += " @SearchInSite , "
            strSQL += " @ExcludeMultiSearh , "
            strSQL += " @PrivateItem )"
        Else
            strSQL += " Values ( ?, "
            strSQL += " ?, " 'Name
            strSQL += " ?, " 'Url
            strSQL += " ?, " 'Description
            strSQL += " ?, " 'GroupID
            strSQL += " ?, " 'UserID
            strSQL += " ?, " 'Sequence
            strSQL += " ?, " 'WidthTab
            strSQL += " ?, " 'NewWindowSametab
            strSQL += " ?, " 'NavigationHide
            strSQL += " ?, " 'DefaultBrowser
            strSQL += " ?, " 'ConfirmationBeforeClose
            strSQL += " ?, " 'OpenRssFeeds
            strSQL += " ?, " 'Hidden
            strSQL += " ?, " 'ImageBlock
            strSQL += " ?, " 'ExcludeCloudWeb
            strSQL += " ?, " 'CloudNewWindow
            strSQL += " ?, " 'Checked
            strSQL += " ?, " 'SearchInSite
            strSQL += " ?, " 'ExcludeMultiSearh
            strSQL += " ?)" 'PrivateItem
        End If

        Dim myCommand As New OleDbCommand(strSQL, SqlConnection)
        myCommand.Parameters.Add(New OleDbParameter("FavoriteID", OleDbType.Guid))
        If NoNewGuid = False Then
            Dim mguid As Guid = Guid.NewGuid()
            myCommand.Parameters("FavoriteID").Value = mguid
            FavoriteID = mguid
        Else
            myCommand.Parameters("FavoriteID").Value = FavoriteID
        End If
        AddParameters(myCommand)

        Try
            myCommand.ExecuteNonQuery()
            AddNew = True
        Catch SQLexc As OleDbException
            AddNew = False
            ErrorMessage = SQLexc.Message
        End Try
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
            OpenConnection()

            Dim dvw As DataView
            Dim da As OleDbDataAdapter
            Dim ds As DataSet
            Dim SqlCommand As String

            ' Set after Clear, so that on a miss the instance still carries the requested key.
            ' ImportDataView depends on this when it inserts a missing row with NoNewGuid set.
            _FavoriteID = ID
            If ClsGlobal.IsSqlServer = False Then
                SqlCommand = "Select * From Favorites where FavoriteID = @FavoriteID"
            Else
                SqlCommand = "Select * From Favorites where FavoriteID = ?"
            End If
            Dim cmd As New OleDbCommand(SqlCommand, SqlConnection)
            cmd.Parameters.Add(New OleDbParameter("FavoriteID", OleDbType.Guid))
            cmd.Parameters("FavoriteID").Value = ID

            da = New OleDbDataAdapter(cmd)
            ds = New DataSet()
            da.Fill(ds)

            Fetch = False
            If ds.Tables.Count > 0 Then
                dvw = ds.Tables(0).DefaultView
                If dvw.Count = 1 Then
                    If Not IsDBNull(dvw(0).Item("FavoriteID")) Then
                        Dim myguid As New GuidConverter()
                        FavoriteID = New Guid(myguid.ConvertToString(dvw(0).Item("FavoriteID")))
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
                    If Not IsDBNull(dvw(0).Item("UserID")) Then
                        Dim myguid As New GuidConverter()
                        UserID = New Guid(myguid.ConvertToString(dvw(0).Item("UserID")))
                    End If
                    If Not IsDBNull(dvw(0).Item("Sequence")) Then
                        Sequence = Convert.ToInt64(dvw(0).Item("Sequence"))
                    End If
                    If Not IsDBNull(dvw(0).Item("WidthTab")) Then
                        WidthTab = Convert.ToInt64(dvw(0).Item("WidthTab"))
                    End If
                    If Not IsDBNull(dvw(0).Item("NewWindowSametab")) Then
                        NewWindowSametab = Convert.ToBoolean(dvw(0).Item("NewWindowSametab"))
                    End If
                    If Not IsDBNull(dvw(0).Item("NavigationHide")) Then
                        NavigationHide = Convert.ToBoolean(dvw(0).Item("NavigationHide"))
                    End If
                    If Not IsDBNull(dvw(0).Item("DefaultBrowser")) Then
                        DefaultBrowser = Convert.ToBoolean(dvw(0).Item("DefaultBrowser"))
                    End If
                    If Not IsDBNull(dvw(0).Item("ConfirmationBeforeClose")) Then
                        ConfirmationBeforeClose = Convert.ToBoolean(dvw(0).Item("ConfirmationBeforeClose"))
                    End If
                    If Not IsDBNull(dvw(0).Item("OpenRssFeeds")) Then
                        OpenRssFeeds = Convert.ToBoolean(dvw(0).Item("OpenRssFeeds"))
                    End If
                    If Not IsDBNull(dvw(0).Item("Hidden")) Then
                        Hidden = Convert.ToBoolean(dvw(0).Item("Hidden"))
                    End If
                    If Not IsDBNull(dvw(0).Item("ImageBlock")) Then
                        ImageBlock = Convert.ToString(dvw(0).Item("ImageBlock"))
                    End If
                    If Not IsDBNull(dvw(0).Item("ExcludeCloudWeb")) Then
                        ExcludeCloudWeb = Convert.ToBoolean(dvw(0).Item("ExcludeCloudWeb"))
                    End If
                    If Not IsDBNull(dvw(0).Item("CloudNewWindow")) Then
                        CloudNewWindow = Convert.ToBoolean(dvw(0).Item("CloudNewWindow"))
                    End If
                    If Not IsDBNull(dvw(0).Item("Checked")) Then
                        Checked = Convert.ToBoolean(dvw(0).Item("Checked"))
                    End If
                    If Not IsDBNull(dvw(0).Item("SearchInSite")) Then
                        SearchInSite = Convert.ToString(dvw(0).Item("SearchInSite"))
                    End If
                    If Not IsDBNull(dvw(0).Item("ExcludeMultiSearh")) Then
                        ExcludeMultiSearh = Convert.ToBoolean(dvw(0).Item("ExcludeMultiSearh"))
                    End If
                    If Not IsDBNull(dvw(0).Item("PrivateItem")) Then
                        PrivateItem = Convert.ToBoolean(dvw(0).Item("PrivateItem"))
                    End If
                    Fetch = True
                End If
            End If
        Catch SQLexc As OleDbException
            ErrorMessage = SQLexc.Message
            Fetch = False
        End Try
        Closeconnection()
    End Function

    ''' <summary>
    ''' The limits match the parameter sizes in AddParameters. The first field over its limit sets
    ''' ErrorMessage and ends the check, before any database work.
    ''' </summary>
    Private Function CheckData() As Boolean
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
        If SearchInSite.Length > 255 Then
            ErrorMessage = "SearchInSite can have maximum 255 characters"
            Return False
        End If
        Return True
    End Function

    Public Property FavoriteID() As Guid
        Get
            Return _FavoriteID
        End Get
        Set(ByVal Value As Guid)
            _FavoriteID = Value
        End Set
    End Property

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

    Public Property UserID() As Guid
        Get
            Return _UserID
        End Get
        Set(ByVal Value As Guid)
            _UserID = Value
        End Set
    End Property

    Public Property Sequence() As Long
        Get
            Return _Sequence
        End Get
        Set(ByVal Value As Long)
            _Sequence = Value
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

    Public Property NewWindowSametab() As Boolean
        Get
            Return _NewWindowSametab
        End Get
        Set(ByVal Value As Boolean)
            _NewWindowSametab = Value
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

    Public Property DefaultBrowser() As Boolean
        Get
            Return _DefaultBrowser
        End Get
        Set(ByVal Value As Boolean)
            _DefaultBrowser = Value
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

    Public Property OpenRssFeeds() As Boolean
        Get
            Return _OpenRssFeeds
        End Get
        Set(ByVal Value As Boolean)
            _OpenRssFeeds = Value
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

    Public Property ExcludeCloudWeb() As Boolean
        Get
            Return _ExcludeCloudWeb
        End Get
        Set(ByVal Value As Boolean)
            _ExcludeCloudWeb = Value
        End Set
    End Property

    Public Property CloudNewWindow() As Boolean
        Get
            Return _CloudNewWindow
        End Get
        Set(ByVal Value As Boolean)
            _CloudNewWindow = Value
        End Set
    End Property

    Public Property Checked() As Boolean
        Get
            Return _Checked
        End Get
        Set(ByVal Value As Boolean)
            _Checked = Value
        End Set
    End Property

    Public Property SearchInSite() As String
        Get
            If Microsoft.VisualBasic.IsNothing(_SearchInSite) Then _SearchInSite = ""
            Return _SearchInSite
        End Get
        Set(ByVal Value As String)
            _SearchInSite = Value
        End Set
    End Property

    Public Property ExcludeMultiSearh() As Boolean
        Get
            Return _ExcludeMultiSearh
        End Get
        Set(ByVal Value As Boolean)
            _ExcludeMultiSearh = Value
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

    ''' <summary>
    ''' Deletes by the current FavoriteID. True means the statement ran, even if no row had that
    ''' key.
    ''' </summary>
    Public Function Delete() As Boolean
        Try
            OpenConnection()
            Dim strSQL As String
            strSQL = "Delete From Favorites Where "
            If ClsGlobal.IsSqlServer = False Then
                strSQL += " FavoriteID = @FavoriteID"
            Else
                strSQL += " FavoriteID = ?"
            End If
            Dim myCommand As New OleDbCommand(strSQL, SqlConnection)
            myCommand.Parameters.Add(New OleDbParameter("FavoriteID", OleDbType.Guid))
            myCommand.Parameters("FavoriteID").Value = FavoriteID
            myCommand.ExecuteNonQuery()
            Delete = True
        Catch SQLexc As OleDbException
            Delete = False
            ErrorMessage = SQLexc.Message
        End Try
        Closeconnection()
    End Function

    ''' <summary>
    ''' The highest Sequence in the freshly loaded list plus 1; an empty list gives 1. For a
    ''' user who is not an administrator only the rows the security clause lets through count.
    ''' </summary>
    Private Function GetNewSequence() As Long
        Try
            ResetList()
            If GlDataView.Count = 0 Then
                GetNewSequence = 1
                Exit Try
            End If
            ' An ascending sort puts DBNull first, so the last row holds the highest value whenever
            ' any row has one. The Sort stays on the cached view.
            GlDataView.Sort = "Sequence"
            GetNewSequence = Convert.ToInt64(GlDataView(GlDataView.Count - 1).Item("Sequence")) + 1
        Catch ex As Exception
            ' Any error is shown to the user and the function returns 0.
            MsgBox(ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Empty: a new record starts with the values Clear sets.
    ''' </summary>
    Public Sub GetDefaulValues()
    End Sub

    ''' <summary>
    ''' Resets every field and the key to empty values.
    ''' </summary>
    Public Sub Clear()
        _FavoriteID = System.Guid.Empty
        Name = ""
        Url = ""
        Description = ""
        GroupID = System.Guid.Empty
        UserID = System.Guid.Empty
        Sequence = 0
        WidthTab = 0
        NewWindowSametab = False
        NavigationHide = False
        DefaultBrowser = False
        ConfirmationBeforeClose = False
        OpenRssFeeds = False
        Hidden = False
        ImageBlock = ""
        ExcludeCloudWeb = False
        CloudNewWindow = False
        Checked = False
        SearchInSite = ""
        ExcludeMultiSearh = False
        PrivateItem = False
        GetDefaulValues()
    End Sub

    ''' <summary>
    ''' Rebuilds the cache with no criteria, after a GetListFavorites call with criteria replaced
    ''' it.
    ''' </summary>
    Public Sub ResetList()
        GlDataView = GetListFavorites()
    End Sub

    ''' <summary>
    ''' True when a Favorites row with this Name exists, whoever owns it. An error gives False.
    ''' </summary>
    Public Function ExistsName(ByVal SearchName As String) As Boolean
        Try
            OpenConnection()
            Dim SqlCommand As String
            If ClsGlobal.IsSqlServer = False Then
                SqlCommand = "Select Top 1 FavoriteID From Favorites Where [Name] = @Name"
            Else
                SqlCommand = "Select Top 1 FavoriteID From Favorites Where [Name] = ?"
            End If
            Dim cmd As New OleDbCommand(SqlCommand, SqlConnection)
            cmd.Parameters.Add(New OleDbParameter("Name", OleDbType.VarWChar))
            cmd.Parameters("Name").Value = SearchName
            Dim da As New OleDbDataAdapter(cmd)
            Dim ds As New DataSet()
            da.Fill(ds)
            ExistsName = ds.Tables.Count > 0 AndAlso ds.Tables(0).DefaultView.Count > 0
        Catch SQLexc As OleDbException
            ErrorMessage = SQLexc.Message
            ExistsName = False
        End Try
        Closeconnection()
    End Function

    ''' <summary>
    ''' Adds the source rows whose FavoriteID is not yet in Favorites, keeping their keys. Rows
    ''' whose key already exists are left as stored. Every row must have a FavoriteID that reads as
    ''' a Guid. AddNew gives each added row the next free Sequence.
    ''' </summary>
    Public Function ImportDataView(ByVal Dvw As DataView)
        NoNewGuid = True
        For x As Integer = 0 To Dvw.Count - 1
            ' Even a miss clears the property bag, so columns absent from the source get empty
            ' values instead of those of the previous row.
            If Fetch(New Guid(CStr(Dvw(x).Item("FavoriteID")))) = False Then
                If FieldExist("Name", Dvw) Then
                    If Not IsDBNull(Dvw(x).Item("Name")) Then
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
                        GroupID = New Guid(CStr(Dvw(x).Item("GroupID")))
                    End If
                End If
                If FieldExist("UserID", Dvw) Then
                    If Not IsDBNull(Dvw(x).Item("UserID")) Then
                        UserID = New Guid(CStr(Dvw(x).Item("UserID")))
                    End If
                End If
                If FieldExist("WidthTab", Dvw) Then
                    If Not IsDBNull(Dvw(x).Item("WidthTab")) Then
                        WidthTab = Dvw(x).Item("WidthTab")
                    End If
                End If
                If FieldExist("NewWindowSametab", Dvw) Then
                    If Not IsDBNull(Dvw(x).Item("NewWindowSametab")) Then
                        NewWindowSametab = Dvw(x).Item("NewWindowSametab")
                    End If
                End If
                If FieldExist("NavigationHide", Dvw) Then
                    If Not IsDBNull(Dvw(x).Item("NavigationHide")) Then
                        NavigationHide = Dvw(x).Item("NavigationHide")
                    End If
                End If
                If FieldExist("DefaultBrowser", Dvw) Then
                    If Not IsDBNull(Dvw(x).Item("DefaultBrowser")) Then
                        DefaultBrowser = Dvw(x).Item("DefaultBrowser")
                    End If
                End If
                If FieldExist("ConfirmationBeforeClose", Dvw) Then
                    If Not IsDBNull(Dvw(x).Item("ConfirmationBeforeClose")) Then
                        ConfirmationBeforeClose = Dvw(x).Item("ConfirmationBeforeClose")
                    End If
                End If
                If FieldExist("OpenRssFeeds", Dvw) Then
                    If Not IsDBNull(Dvw(x).Item("OpenRssFeeds")) Then
                        OpenRssFeeds = Dvw(x).Item("OpenRssFeeds")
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
                If FieldExist("ExcludeCloudWeb", Dvw) Then
                    If Not IsDBNull(Dvw(x).Item("ExcludeCloudWeb")) Then
                        ExcludeCloudWeb = Dvw(x).Item("ExcludeCloudWeb")
                    End If
                End If
                If FieldExist("CloudNewWindow", Dvw) Then
                    If Not IsDBNull(Dvw(x).Item("CloudNewWindow")) Then
                        CloudNewWindow = Dvw(x).Item("CloudNewWindow")
                    End If
                End If
                If FieldExist("Checked", Dvw) Then
                    If Not IsDBNull(Dvw(x).Item("Checked")) Then
                        Checked = Dvw(x).Item("Checked")
                    End If
                End If
                If FieldExist("SearchInSite", Dvw) Then
                    If Not IsDBNull(Dvw(x).Item("SearchInSite")) Then
                        SearchInSite = Dvw(x).Item("SearchInSite")
                    End If
                End If
                If FieldExist("ExcludeMultiSearh", Dvw) Then
                    If Not IsDBNull(Dvw(x).Item("ExcludeMultiSearh")) Then
                        ExcludeMultiSearh = Dvw(x).Item("ExcludeMultiSearh")
                    End If
                End If
                If FieldExist("PrivateItem", Dvw) Then
                    If Not IsDBNull(Dvw(x).Item("PrivateItem")) Then
                        PrivateItem = Dvw(x).Item("PrivateItem")
                    End If
                End If
                ' The result is not checked; a failed insert leaves only ErrorMessage.
                AddNew()
            End If
        Next
        NoNewGuid = False
    End Function

    ''' <summary>
    ''' Column names are matched without regard to case.
    ''' </summary>
    Private Function FieldExist(ByVal Name As String, ByVal dvw As DataView) As Boolean
        For x As Integer = 0 To dvw.Table.Columns.Count - 1
            If Name.ToUpper = dvw.Table.Columns.Item(x).ColumnName.ToUpper Then
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' While True, AddNew inserts with the current FavoriteID instead of a fresh one.
    ''' </summary>
    Private _noNewguid As Boolean
    Public Property NoNewGuid() As Boolean
        Get
            Return _noNewguid
        End Get
        Set(ByVal Value As Boolean)
            _noNewguid = Value
        End Set
    End Property
End Class
