Imports System.Data.OleDb

''' <summary>
''' Property bag for one SearchRobots row (a search page), plus the list query. An instance holds
''' one record at a time; Fetch, Clear and ImportDataView overwrite its properties.
''' </summary>
Public Class ClsSearchRobots
    ''' <summary>
    ''' The key. Fetch writes this field directly with the requested value before it queries, so
    ''' after a failed Fetch it still holds that key.
    ''' </summary>
    Private _SearchRobotsID As Guid
    Private _Name As String = ""
    Private _Url As String = ""
    Private _Description As String = ""
    ''' <summary>
    ''' GetListSearchRobots joins this to Groups.GroupID. Clear and an unset property leave
    ''' Guid.Empty, which AddParameters writes as a value, not as NULL.
    ''' </summary>
    Private _GroupID As Guid
    Private _AutoLoad As Boolean
    Private _DualView As Boolean
    ''' <summary>
    ''' Kept as Long but written through an OleDbType.Integer parameter and read back with
    ''' Convert.ToInt64. WidthTab is handled the same way.
    ''' </summary>
    Private _DualWidth As Long
    Private _OpenLinksNewScreen As Boolean
    Private _OpenRssFeeds As Boolean
    Private _RemoveTabs As Boolean
    Private _NeverClose As Boolean
    Private _WidthTab As Long
    Private _ImageBlock As String = ""
    Private _DefaultValue As Boolean
    Private _Hidden As Boolean

    ''' <summary>
    ''' OpenConnection replaces this on every call, either with a newly opened connection or with
    ''' the one ClsGlobal.GetConnection returns.
    ''' </summary>
    Public SqlConnection As New OleDbConnection
    ''' <summary>
    ''' Holds the message of the last failure. Success never clears it.
    ''' </summary>
    Public ErrorMessage As String

    ''' <summary>
    ''' Empty means the string ClsGlobal.GetConnectionString returns. When own connections are in
    ''' use, OpenConnection fills this field with that string.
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
    ''' When True, each operation opens its own connection and closes it afterwards; otherwise the
    ''' shared connection from ClsGlobal is used and left open.
    ''' </summary>
    Private _forcenew As Boolean

    Sub New()
    End Sub

    ''' <summary>
    ''' True when SearchRobots has at least one row. Any error returns False.
    ''' </summary>
    Public Function HasItems() As Boolean
        ' Top 1 reads at most one key, which is enough to tell an empty table from a filled one.
        ' Every exception is caught and turned into False, and ErrorMessage is not set.
        Try
            OpenConnection()
            Dim cmd As New OleDbCommand("Select Top 1 SearchRobotsID from SearchRobots", SqlConnection)
            Dim da As New OleDbDataAdapter(cmd)
            Dim ds As New DataSet()
            da.Fill(ds)
            HasItems = ds.Tables.Count > 0 AndAlso ds.Tables(0).Rows.Count > 0
            ' Closeconnection is called in both the Try and the Catch because there is no Finally.
            Closeconnection()
        Catch ex As Exception
            HasItems = False
            Closeconnection()
        End Try
    End Function

    ''' <summary>
    ''' The ID of a search robot marked DefaultValue, or Guid.Empty when there is none or the
    ''' query fails.
    ''' </summary>
    Public Function GetDefaultID() As Guid
        ' Preset so that no match, a NULL result and a caught exception all return Guid.Empty.
        GetDefaultID = Guid.Empty
        Try
            OpenConnection()
            ' When several rows are marked DefaultValue, Top 1 without ORDER BY does not decide
            ' which one is returned.
            Dim cmd As New OleDbCommand("Select Top 1 SearchRobotsID from SearchRobots where DefaultValue = ?", SqlConnection)
            cmd.Parameters.Add(New OleDbParameter("DefaultValue", OleDbType.Boolean))
            cmd.Parameters("DefaultValue").Value = True
            Dim Result As Object = cmd.ExecuteScalar()
            If Not (Result Is Nothing OrElse IsDBNull(Result)) Then
                ' The scalar is turned into a Guid through its string form, which works whether
                ' the provider returns a Guid or its text.
                GetDefaultID = New Guid(Convert.ToString(Result))
            End If
            Closeconnection()
        Catch ex As Exception
            ' Any exception type is caught here, not only OleDbException. The message goes to
            ' ErrorMessage and the caller sees Guid.Empty.
            ErrorMessage = ex.Message
        End Try
    End Function

    ''' <summary>
    ''' The search robots with their group name (GroupsGroupName) joined in. Criteria is raw SQL
    ''' placed after WHERE, e.g. "Groups.GroupID = {guid {...}}" or "SearchRobotsID = '...'".
    ''' </summary>
    Public Function GetListSearchRobots(Optional ByVal Criteria As String = "") As DataView
        ' The result stays Nothing only when the fill yields no table.
        Dim Dvw As DataView = Nothing
        OpenConnection()

        Dim SqlCommand As String
        SqlCommand = "Select  SearchRobots.* "
        SqlCommand += ", Groups.GroupName as GroupsGroupName "
        SqlCommand += " From SearchRobots "
        ' A left join keeps search robots whose GroupID matches no group, and their
        ' GroupsGroupName is NULL. Both tables have GroupID, so a Criteria on that column needs a
        ' table prefix, as in the example above.
        SqlCommand += " left join  Groups on SearchRobots.GroupID = Groups.GroupID "

        If Criteria <> "" Then
            SqlCommand = SqlCommand & " Where " & Criteria
        End If

        Dim cmd As New OleDbCommand()
        cmd.Connection = SqlConnection
        cmd.CommandType = CommandType.Text
        ' Used as written only when ConnectionStringDatabase equals ClsGlobal.ConnectionDatabase.
        ' Any other connection gets the text converted by ClsGlobal.AdaptSql.
        If ConnectionStringDatabase = ClsGlobal.ConnectionDatabase Then
            cmd.CommandText = SqlCommand
        Else
            cmd.CommandText = ClsGlobal.AdaptSql(SqlCommand)
        End If

        Dim da As New OleDbDataAdapter(cmd)
        Dim Ds As New DataSet()
        ' A failed fill closes an own connection and rethrows the exception unchanged, so callers
        ' see provider errors here instead of an ErrorMessage.
        Try
            da.Fill(Ds)
        Catch
            Closeconnection()
            Throw
        End Try
        If Ds.Tables.Count > 0 Then
            Dvw = Ds.Tables(0).DefaultView
        End If
        GetListSearchRobots = Dvw
        Closeconnection()
    End Function

    Public Function Closeconnection()
        ' Only an own connection is closed. The ClsGlobal connection stays open for its next user.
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
        ' InStr gives the 1-based position of "SERVER=TCP" in the upper-cased string, or 0, and
        ' any non-zero position counts as True.
        If InStr(1, ConString.ToUpper, "Server=tcp".ToUpper) Then
            ' Never reset to False, so once a tcp string has been seen the instance keeps opening
            ' its own connections even if ConnectionStringDatabase later changes.
            _forcenew = True
        End If
        If _forcenew Then
            ' An own connection still open from an earlier call is reused, not replaced.
            If SqlConnection.State <> ConnectionState.Open Then
                SqlConnection = New OleDbConnection()
                If ConnectionStringDatabase = "" Then
                    ' The resolved default is stored in the property, so later calls and the
                    ' ConnectionDatabase comparison in GetListSearchRobots use the same string.
                    ConnectionStringDatabase = ClsGlobal.GetConnectionString
                End If
                SqlConnection.ConnectionString = ConnectionStringDatabase
                SqlConnection.Open()
            End If
        Else
            ' Without tcp, the instance uses the ClsGlobal connection for the given string, or the
            ' default one. Opening it is left to ClsGlobal.
            If ConnectionStringDatabase <> "" Then
                SqlConnection = ClsGlobal.GetConnection(ConnectionStringDatabase)
            Else
                SqlConnection = ClsGlobal.GetConnection()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Writes the properties to the row with the current SearchRobotsID. True means the statement
    ''' ran, also when no row has that key.
    ''' </summary>
    Public Function Update() As Boolean
        Try
            OpenConnection()
            Dim strSQL As String
            strSQL = "Update SearchRobots Set [Name] = ?, [Url] = ?, [Description] = ?, [GroupID] = ?, " & _
                     "[AutoLoad] = ?, [DualView] = ?, [DualWidth] = ?, [OpenLinksNewScreen] = ?, [OpenRssFeeds] = ?, " & _
                     "[RemoveTabs] = ?, [NeverClose] = ?, [WidthTab] = ?, [ImageBlock] = ?, [DefaultValue] = ?, " & _
                     "[Hidden] = ? Where [SearchRobotsID] = ?"
            Dim myCommand As New OleDbCommand(strSQL, SqlConnection)
            ' The fifteen column parameters come first and the key is added last, matching the
            ' order of the placeholders in the SET list and WHERE clause.
            AddParameters(myCommand)
            myCommand.Parameters.Add(New OleDbParameter("SearchRobotsID", OleDbType.Guid, 8, "SearchRobotsID"))
            myCommand.Parameters("SearchRobotsID").Value = SearchRobotsID
            myCommand.ExecuteNonQuery()
            Update = True
        Catch SQLexc As OleDbException
            Update = False
            ErrorMessage = SQLexc.Message
        End Try
        Closeconnection()
    End Function

    ''' <summary>
    ''' Inserts the properties as a new row. With NoNewGuid False a fresh key is written back to
    ''' SearchRobotsID; with NoNewGuid True the current SearchRobotsID is kept.
    ''' </summary>
    Public Function AddNew() As Boolean
        ' OpenConnection sits outside the Try, so a connection failure reaches the caller as an
        ' exception rather than as False.
        OpenConnection()
        Dim strSQL As String
        strSQL = "Insert Into SearchRobots ( [SearchRobotsID], [Name], [Url], [Description], [GroupID], " & _
                 "[AutoLoad], [DualView], [DualWidth], [OpenLinksNewScreen], [OpenRssFeeds], [RemoveTabs], " & _
                 "[NeverClose], [WidthTab], [ImageBlock], [DefaultValue], [Hidden]) " & _
                 "Values ( ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?)"
        Dim myCommand As New OleDbCommand(strSQL, SqlConnection)
        ' The key parameter comes first, matching [SearchRobotsID] at the head of the column list.
        ' The fifteen parameters of AddParameters follow, giving sixteen placeholders in all.
        myCommand.Parameters.Add(New OleDbParameter("SearchRobotsID", OleDbType.Guid, 8, "SearchRobotsID"))
        ' During ImportDataView NoNewGuid is True, so the row keeps the key taken from the source.
        If NoNewGuid = False Then
            SearchRobotsID = Guid.NewGuid()
        End If
        myCommand.Parameters("SearchRobotsID").Value = SearchRobotsID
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
    ''' The parameters of every column but the key, in the order of the column lists of Update and
    ''' AddNew (OLE DB binds them by position). An empty text is stored as NULL.
    ''' </summary>
    Private Sub AddParameters(ByVal myCommand As OleDbCommand)
        ' Adds fifteen parameters in column order: Name, Url, Description, GroupID, then the flags
        ' and widths, ImageBlock, DefaultValue and Hidden. Adding, removing or moving one here
        ' needs the same change in both SQL column lists.
        AddText(myCommand, "Name", Name)
        AddText(myCommand, "Url", Url)
        AddText(myCommand, "Description", Description)
        myCommand.Parameters.Add(New OleDbParameter("GroupID", OleDbType.Guid, 8, "GroupID"))
        myCommand.Parameters("GroupID").Value = GroupID
        AddBoolean(myCommand, "AutoLoad", AutoLoad)
        AddBoolean(myCommand, "DualView", DualView)
        myCommand.Parameters.Add(New OleDbParameter("DualWidth", OleDbType.Integer))
        myCommand.Parameters("DualWidth").Value = DualWidth
        AddBoolean(myCommand, "OpenLinksNewScreen", OpenLinksNewScreen)
        AddBoolean(myCommand, "OpenRssFeeds", OpenRssFeeds)
        AddBoolean(myCommand, "RemoveTabs", RemoveTabs)
        AddBoolean(myCommand, "NeverClose", NeverClose)
        myCommand.Parameters.Add(New OleDbParameter("WidthTab", OleDbType.Integer))
        myCommand.Parameters("WidthTab").Value = WidthTab
        AddText(myCommand, "ImageBlock", ImageBlock)
        AddBoolean(myCommand, "DefaultValue", DefaultValue)
        AddBoolean(myCommand, "Hidden", Hidden)
    End Sub

    ''' <summary>
    ''' An empty string becomes DBNull. Fetch leaves a NULL column at the "" that Clear set, so ""
    ''' comes back unchanged after a save and reload.
    ''' </summary>
    Private Sub AddText(ByVal myCommand As OleDbCommand, ByVal ParameterName As String, ByVal Value As String)
        myCommand.Parameters.Add(New OleDbParameter(ParameterName, OleDbType.VarWChar))
        If Value <> "" Then
            myCommand.Parameters(ParameterName).Value = Value
        Else
            myCommand.Parameters(ParameterName).Value = DBNull.Value
        End If
    End Sub

    ''' <summary>
    ''' Booleans are always written as a value, with no NULL path.
    ''' </summary>
    Private Sub AddBoolean(ByVal myCommand As OleDbCommand, ByVal ParameterName As String, ByVal Value As Boolean)
        myCommand.Parameters.Add(New OleDbParameter(ParameterName, OleDbType.Boolean))
        myCommand.Parameters(ParameterName).Value = Value
    End Sub

    ''' <summary>
    ''' Loads one record by key. False when no single row matches (the properties are then
    ''' cleared) or on an OleDbException, with ErrorMessage set.
    ''' </summary>
    Public Function Fetch(ByVal SearchRobotsID As Guid) As Boolean
        Try
            ' Clear runs first so that NULL columns keep their cleared defaults instead of values
            ' from a previously loaded record.
            Clear()
            OpenConnection()
            ' Kept even when no row matches, so ImportDataView can insert the missing row under it.
            _SearchRobotsID = SearchRobotsID
            Dim cmd As New OleDbCommand("Select * From SearchRobots where SearchRobotsID = ?", SqlConnection)
            cmd.Parameters.Add(New OleDbParameter("SearchRobotsID", OleDbType.Guid, 8, "SearchRobotsID"))
            cmd.Parameters("SearchRobotsID").Value = SearchRobotsID
            Dim da As New OleDbDataAdapter(cmd)
            Dim ds As New DataSet()
            da.Fill(ds)
            Fetch = False
            If ds.Tables.Count > 0 Then
                Dim dvw As DataView = ds.Tables(0).DefaultView
                ' Only exactly one row counts as found. With zero rows Fetch returns False and the
                ' properties stay cleared, apart from the key.
                If dvw.Count = 1 Then
                    If Not IsDBNull(dvw(0).Item("SearchRobotsID")) Then
                        ' The Guid is rebuilt from its string form, so it works whether the column
                        ' comes back as a Guid or as text. GroupID below is handled the same way.
                        Me.SearchRobotsID = New Guid(Convert.ToString(dvw(0).Item("SearchRobotsID")))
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
                        GroupID = New Guid(Convert.ToString(dvw(0).Item("GroupID")))
                    End If
                    If Not IsDBNull(dvw(0).Item("AutoLoad")) Then
                        AutoLoad = Convert.ToBoolean(dvw(0).Item("AutoLoad"))
                    End If
                    If Not IsDBNull(dvw(0).Item("DualView")) Then
                        DualView = Convert.ToBoolean(dvw(0).Item("DualView"))
                    End If
                    If Not IsDBNull(dvw(0).Item("DualWidth")) Then
                        ' Read as Int64 to fit the Long property, though it is written through a
                        ' 32-bit Integer parameter.
                        DualWidth = Convert.ToInt64(dvw(0).Item("DualWidth"))
                    End If
                    If Not IsDBNull(dvw(0).Item("OpenLinksNewScreen")) Then
                        OpenLinksNewScreen = Convert.ToBoolean(dvw(0).Item("OpenLinksNewScreen"))
                    End If
                    If Not IsDBNull(dvw(0).Item("OpenRssFeeds")) Then
                        OpenRssFeeds = Convert.ToBoolean(dvw(0).Item("OpenRssFeeds"))
                    End If
                    If Not IsDBNull(dvw(0).Item("RemoveTabs")) Then
                        RemoveTabs = Convert.ToBoolean(dvw(0).Item("RemoveTabs"))
                    End If
                    If Not IsDBNull(dvw(0).Item("NeverClose")) Then
                        NeverClose = Convert.ToBoolean(dvw(0).Item("NeverClose"))
                    End If
                    If Not IsDBNull(dvw(0).Item("WidthTab")) Then
                        WidthTab = Convert.ToInt64(dvw(0).Item("WidthTab"))
                    End If
                    If Not IsDBNull(dvw(0).Item("ImageBlock")) Then
                        ImageBlock = Convert.ToString(dvw(0).Item("ImageBlock"))
                    End If
                    If Not IsDBNull(dvw(0).Item("DefaultValue")) Then
                        DefaultValue = Convert.ToBoolean(dvw(0).Item("DefaultValue"))
                    End If
                    If Not IsDBNull(dvw(0).Item("Hidden")) Then
                        Hidden = Convert.ToBoolean(dvw(0).Item("Hidden"))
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
    ''' Deletes the row with the current SearchRobotsID.
    ''' </summary>
    Public Function Delete() As Boolean
        Try
            OpenConnection()
            Dim myCommand As New OleDbCommand("Delete From SearchRobots Where SearchRobotsID = ?", SqlConnection)
            myCommand.Parameters.Add(New OleDbParameter("SearchRobotsID", OleDbType.Guid, 8, "SearchRobotsID"))
            myCommand.Parameters("SearchRobotsID").Value = SearchRobotsID
            ' The affected-row count is not checked, so True also comes back when no row had this
            ' key.
            myCommand.ExecuteNonQuery()
            Delete = True
        Catch SQLexc As OleDbException
            Delete = False
            ErrorMessage = SQLexc.Message
        End Try
        Closeconnection()
    End Function

    ''' <summary>
    ''' Resets every field and the key.
    ''' </summary>
    Public Sub Clear()
        ' The key and GroupID are set through their fields and the rest through their properties.
        ' Both routes reach the same backing fields.
        _SearchRobotsID = System.Guid.Empty
        Name = ""
        Url = ""
        Description = ""
        _GroupID = System.Guid.Empty
        AutoLoad = False
        DualView = False
        DualWidth = 0
        OpenLinksNewScreen = False
        OpenRssFeeds = False
        RemoveTabs = False
        NeverClose = False
        WidthTab = 0
        ImageBlock = ""
        DefaultValue = False
        Hidden = False
    End Sub

    ''' <summary>
    ''' Adds source rows whose SearchRobotsID is not yet in SearchRobots, under their own keys.
    ''' Rows whose key already exists are left as stored.
    ''' </summary>
    Public Function ImportDataView(ByVal Dvw As DataView)
        ' Makes AddNew keep the key set below instead of generating one. It is reset after the
        ' loop.
        _noNewguid = True
        For x As Integer = 0 To Dvw.Count - 1
            ' Every source row needs a non-NULL SearchRobotsID whose text parses as a Guid. CStr
            ' and New Guid run without a check and throw otherwise.
            SearchRobotsID = New Guid(CStr(Dvw.Item(x).Item("SearchRobotsID")))
            ' If the key exists, Fetch returns True and the row is skipped, leaving the stored
            ' data untouched. A miss leaves the properties cleared with the key kept, so the row
            ' is built from defaults plus the source columns. An OleDbException inside Fetch also
            ' gives False and leads to an insert attempt.
            If Fetch(SearchRobotsID) = False Then
                ' Each column is copied only when the source view has it and its value is not
                ' NULL. Otherwise the default that Clear set remains. Values are assigned from
                ' Object by implicit conversion.
                If FieldExist("Name", Dvw) AndAlso Not IsDBNull(Dvw(x).Item("Name")) Then
                    Name = Dvw.Item(x).Item("Name")
                End If
                If FieldExist("Url", Dvw) AndAlso Not IsDBNull(Dvw(x).Item("Url")) Then
                    Url = Dvw.Item(x).Item("Url")
                End If
                If FieldExist("Description", Dvw) AndAlso Not IsDBNull(Dvw(x).Item("Description")) Then
                    Description = Dvw.Item(x).Item("Description")
                End If
                If FieldExist("GroupID", Dvw) AndAlso Not IsDBNull(Dvw(x).Item("GroupID")) Then
                    GroupID = New Guid(CStr(Dvw.Item(x).Item("GroupID")))
                End If
                If FieldExist("AutoLoad", Dvw) AndAlso Not IsDBNull(Dvw(x).Item("AutoLoad")) Then
                    AutoLoad = Dvw.Item(x).Item("AutoLoad")
                End If
                If FieldExist("DualView", Dvw) AndAlso Not IsDBNull(Dvw(x).Item("DualView")) Then
                    DualView = Dvw.Item(x).Item("DualView")
                End If
                If FieldExist("DualWidth", Dvw) AndAlso Not IsDBNull(Dvw(x).Item("DualWidth")) Then
                    DualWidth = Dvw.Item(x).Item("DualWidth")
                End If
                If FieldExist("OpenLinksNewScreen", Dvw) AndAlso Not IsDBNull(Dvw(x).Item("OpenLinksNewScreen")) Then
                    OpenLinksNewScreen = Dvw.Item(x).Item("OpenLinksNewScreen")
                End If
                If FieldExist("OpenRssFeeds", Dvw) AndAlso Not IsDBNull(Dvw(x).Item("OpenRssFeeds")) Then
                    OpenRssFeeds = Dvw.Item(x).Item("OpenRssFeeds")
                End If
                If FieldExist("RemoveTabs", Dvw) AndAlso Not IsDBNull(Dvw(x).Item("RemoveTabs")) Then
                    RemoveTabs = Dvw.Item(x).Item("RemoveTabs")
                End If
                If FieldExist("NeverClose", Dvw) AndAlso Not IsDBNull(Dvw(x).Item("NeverClose")) Then
                    NeverClose = Dvw.Item(x).Item("NeverClose")
                End If
                If FieldExist("WidthTab", Dvw) AndAlso Not IsDBNull(Dvw(x).Item("WidthTab")) Then
                    WidthTab = Dvw.Item(x).Item("WidthTab")
                End If
                If FieldExist("ImageBlock", Dvw) AndAlso Not IsDBNull(Dvw(x).Item("ImageBlock")) Then
                    ImageBlock = Dvw.Item(x).Item("ImageBlock")
                End If
                If FieldExist("DefaultValue", Dvw) AndAlso Not IsDBNull(Dvw(x).Item("DefaultValue")) Then
                    DefaultValue = Dvw.Item(x).Item("DefaultValue")
                End If
                If FieldExist("Hidden", Dvw) AndAlso Not IsDBNull(Dvw(x).Item("Hidden")) Then
                    Hidden = Dvw.Item(x).Item("Hidden")
                End If
                ' The Boolean result is not checked. A failed insert shows only in ErrorMessage,
                ' and the loop goes on with the next row.
                AddNew()
            End If
        Next
        ' Reached only when the loop finishes. From here AddNew generates fresh keys again.
        _noNewguid = False
    End Function

    ''' <summary>
    ''' Matches column names without regard to case.
    ''' </summary>
    Public Function FieldExist(ByVal Name As String, ByVal dvw As DataView) As Boolean
        ' Compares with ToUpper, so "name" matches a column "Name". Each call walks all columns,
        ' and ImportDataView calls it up to fifteen times per row.
        For x As Integer = 0 To dvw.Table.Columns.Count - 1
            If Name.ToUpper = dvw.Table.Columns.Item(x).ColumnName.ToUpper Then
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' While True, AddNew inserts with the current SearchRobotsID instead of a fresh one.
    ''' </summary>
    Private _noNewguid As Boolean
    ''' <summary>
    ''' A caller can also set this before AddNew to insert under a chosen SearchRobotsID.
    ''' </summary>
    Public Property NoNewGuid() As Boolean
        Get
            Return _noNewguid
        End Get
        Set(ByVal Value As Boolean)
            _noNewguid = Value
        End Set
    End Property

    Public Property SearchRobotsID() As Guid
        Get
            Return _SearchRobotsID
        End Get
        Set(ByVal Value As Guid)
            _SearchRobotsID = Value
        End Set
    End Property

    Public Property Name() As String
        Get
            ' Nothing stored through the setter is replaced by "" on the next read, so callers,
            ' AddText and Clear always work with a string.
            If _Name Is Nothing Then _Name = ""
            Return _Name
        End Get
        Set(ByVal Value As String)
            _Name = Value
        End Set
    End Property

    Public Property Url() As String
        Get
            ' Same replacement of Nothing by "" as in Name.
            If _Url Is Nothing Then _Url = ""
            Return _Url
        End Get
        Set(ByVal Value As String)
            _Url = Value
        End Set
    End Property

    Public Property Description() As String
        Get
            ' Same replacement of Nothing by "" as in Name.
            If _Description Is Nothing Then _Description = ""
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

    ''' <summary>
    ''' The search runs by itself when the page opens, and its results fill the other columns.
    ''' </summary>
    Public Property AutoLoad() As Boolean
        Get
            Return _AutoLoad
        End Get
        Set(ByVal Value As Boolean)
            _AutoLoad = Value
        End Set
    End Property

    ''' <summary>
    ''' The start page is shown again in a second column.
    ''' </summary>
    Public Property DualView() As Boolean
        Get
            Return _DualView
        End Get
        Set(ByVal Value As Boolean)
            _DualView = Value
        End Set
    End Property

    ''' <summary>
    ''' Bound as a 32-bit Integer when saved, although the property is Long.
    ''' </summary>
    Public Property DualWidth() As Long
        Get
            Return _DualWidth
        End Get
        Set(ByVal Value As Long)
            _DualWidth = Value
        End Set
    End Property

    Public Property OpenLinksNewScreen() As Boolean
        Get
            Return _OpenLinksNewScreen
        End Get
        Set(ByVal Value As Boolean)
            _OpenLinksNewScreen = Value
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

    ''' <summary>
    ''' Opening the search page first closes every open tab.
    ''' </summary>
    Public Property RemoveTabs() As Boolean
        Get
            Return _RemoveTabs
        End Get
        Set(ByVal Value As Boolean)
            _RemoveTabs = Value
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

    ''' <summary>
    ''' The stored width of the first column; 0 leaves it to the layout.
    ''' </summary>
    Public Property WidthTab() As Long
        Get
            Return _WidthTab
        End Get
        Set(ByVal Value As Long)
            _WidthTab = Value
        End Set
    End Property

    Public Property ImageBlock() As String
        Get
            ' Same replacement of Nothing by "" as in Name.
            If _ImageBlock Is Nothing Then _ImageBlock = ""
            Return _ImageBlock
        End Get
        Set(ByVal Value As String)
            _ImageBlock = Value
        End Set
    End Property

    ''' <summary>
    ''' Marks the search robot GetDefaultID returns.
    ''' </summary>
    Public Property DefaultValue() As Boolean
        Get
            Return _DefaultValue
        End Get
        Set(ByVal Value As Boolean)
            _DefaultValue = Value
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

End Class
