''' <summary>
''' Maps one row of the RssFeedItem table onto public properties and moves it to and from the
''' database through OleDb. Fetch loads one row by key into the properties. CheckData, then AddNew
''' or Update, writes them back, and Delete and DeleteAll remove rows. GetListRssFeedItem fills the
''' cached GlDataView that DvwRssFeedItem, GetNewSequence, FetchFirst and LastIsFirst read, and
''' these methods can re-sort or refilter that cache. Every database method calls OpenConnection
''' first and Closeconnection last; the _forcenew flag decides whether each call owns a private
''' connection that it closes or reuses one from ClsGlobal that stays open. On failure the methods
''' return False and leave the provider's text in ErrorMessage.
''' </summary>
Public Class ClsRssFeedItem
Public XmlFileName As String

''' <summary>
''' Cached list of rows. GetListRssFeedItem overwrites it on every call, including filtered calls
''' from LastIsFirst, and GetNewSequence changes its Sort, so its contents and order depend on which
''' method ran last.
''' </summary>
Dim GlDataView As DataView
Dim _RssFeedItemID As Long
Dim _RssFeedRootID As Long
Dim _Read As Boolean
Dim _title As String = ""
Dim _link As String = ""
Dim _description As String = ""
Dim _author As String = ""
Dim _category As String = ""
Dim _enclosure As String = ""
Dim _guid As String = ""
Dim _pubDate As String = ""
Dim _source As String = ""
Dim _exists As Boolean
Dim _CvDate As Date
Dim _CVTime As Date
Dim _Speak As Boolean
Dim _Sequence As Long
Dim _RssFeedID As System.Guid
Dim _FontColor As String = ""
Dim _FontSizeText As Long
Dim _ItemBorder As Long
Dim _ItemBorderColor As String = ""
Dim _ItemBorderBackground As String = ""
Dim _TargetLink As String = ""
Dim _ItemImage As String = ""
Dim _ImageSource As String = ""
Dim _FillUniform As Boolean
Dim _ExpanderFeedUrl As String = ""
Dim _ExpanderTitle As String = ""
Dim _ExpanderExpanded As Boolean
Dim _ExpanderWebService As Boolean
Dim _ExpandeEncode As String = ""
Dim _ReadInvisible As Boolean
Dim _Keep As Boolean
Dim _ItemVisible As Boolean
Dim _comments As String = ""

''' <summary>
''' Replaced by OpenConnection before each operation, so the instance created here is only a
''' placeholder until the first call. Every command in the class runs on whatever connection this
''' field holds at that moment.
''' </summary>
Public SqlConnection As New OleDb.OleDbConnection
''' <summary>
''' Set by CheckData and by the OleDbException handlers. Nothing clears it on success, so it can
''' still hold the message from an earlier failed call.
''' </summary>
Public ErrorMessage As String
Public TheConnectionString As String
''' <summary>
''' An empty value makes OpenConnection fall back to ClsGlobal.GetConnectionString. In forced mode
''' that string is then copied into this field.
''' </summary>
Dim _ConnectionStringDatabase As String = ""
''' <summary>
''' When True, OpenConnection builds its own OleDbConnection and Closeconnection closes it after
''' each operation. When False, connections come from ClsGlobal and are never closed here.
''' OpenConnection also switches this on for good once the connection string contains "Server=tcp".
''' </summary>
Dim _forcenew As Boolean
Public Property ConnectionStringDatabase() As String
Get
    Return _ConnectionStringDatabase
End Get
Set(ByVal Value As String)
    _ConnectionStringDatabase = Value
End Set
End Property

''' <summary>
''' The fore argument presets forced mode, so every operation opens and closes a private connection
''' on ConnectionString.
''' </summary>
Public Sub New(ByVal ConnectionString As String, ByVal fore As Boolean)
MyBase.New()

_forcenew = fore
_ConnectionStringDatabase = ConnectionString

End Sub


''' <summary>
''' Leaves _forcenew False. Shared ClsGlobal connections are used unless the string contains
''' "Server=tcp".
''' </summary>
Public Sub New(ByVal ConnectionString As String)
MyBase.New()

_ConnectionStringDatabase = ConnectionString

End Sub

''' <summary>
''' With no connection string stored, OpenConnection takes ClsGlobal.GetConnectionString at each
''' call.
''' </summary>
Public Sub New()
MyBase.New()

End Sub

''' <summary>
''' Reports True only when the table holds at least one row. Any exception, including a failed open,
''' yields False. If the fill returns no table at all, the result stays at its default of False.
''' </summary>
Public Function HasItems() As Boolean
Try

    OpenConnection()
    Dim sSql As String
    Dim sqlCmd As New OleDb.OleDbCommand

    sqlCmd.Connection = SqlConnection
    sqlCmd.CommandType = CommandType.Text
    ' Top 1 limits the read to a single row, which is enough to tell empty from non-empty.
    sSql = "Select Top 1 RssFeedItemID from RssFeedItem"
    sqlCmd.CommandText = sSql
    Dim Cmd As OleDb.OleDbDataAdapter
    Cmd = New OleDb.OleDbDataAdapter(sqlCmd)
    Dim ds1 As New DataSet
    Cmd.Fill(ds1)
    If ds1.Tables.Count > 0 Then
        Dim dv As DataView
        dv = ds1.Tables(0).DefaultView
        If dv.Count > 0 Then
            HasItems = True
        Else
            HasItems = False
        End If
    End If

Catch
    HasItems = False
Finally
    ' Runs on both the success and the failure path, so a forced-mode connection is released even
    ' when the query throws.
    Me.Closeconnection()
End Try
End Function
Dim _SqlSpecial As String = ""

''' <summary>
''' When non-empty, this text replaces the whole default SELECT in GetListRssFeedItem. It therefore
''' also shapes DvwRssFeedItem, FetchFirst and GetNewSequence. Any Criteria is appended after "
''' Where ", so the text must not already contain its own WHERE clause.
''' </summary>
Public Property SqlSpecial() As String
  Get
    Return _SqlSpecial
  End Get
  Set(ByVal Value As String)
    _SqlSpecial = Value
  End Set
End Property

''' <summary>
''' Loads RssFeedItem rows into a DataView. There is no Catch here, so query errors reach the caller.
''' </summary>
Public Function GetListRssFeedItem(Optional ByVal Criteria As String = "") As DataView
Dim SqlClause As String
' Sits before the Try, so a failed open propagates without reaching the Finally's Closeconnection.
OpenConnection()
Try
Dim sqlCmd As New OleDb.OleDbCommand
GetListRssFeedItem = Nothing

    sqlCmd.Connection = SqlConnection
    sqlCmd.CommandType = CommandType.Text
    If SqlSpecial = "" Then
    SqlClause = "Select  RssFeedItem.* "
SqlClause = SqlClause & "From RssFeedItem "
Else
SqlClause = SqlSpecial
End If
  
  ' Criteria is pasted into the SQL text as it stands. For example, "RssFeedRootID = 5" produces
  ' "Select  RssFeedItem.* From RssFeedItem  Where RssFeedRootID = 5".
  If Not Criteria = "" Then
    SqlClause = SqlClause & " Where " & Criteria
  End If
' SQL passes unchanged only when this instance's connection string equals
' ClsGlobal.ConnectionDatabase. Any other string, including the empty default, routes the text
' through ClsGlobal.AdaptSql.
If Me.ConnectionStringDatabase = ClsGlobal.ConnectionDatabase Then
    sqlCmd.CommandText = SqlClause
Else
    sqlCmd.CommandText = ClsGlobal.AdaptSql(SqlClause)
End If

  Dim Cmd As OleDb.OleDbDataAdapter
    Cmd = New OleDb.OleDbDataAdapter(sqlCmd)
Dim ds1 As New DataSet
Cmd.Fill(ds1)
If ds1.Tables.Count > 0 Then
    GetListRssFeedItem = ds1.Tables(0).DefaultView
End If
' Every call refreshes the shared cache, filtered or not. The result is Nothing when the fill
' produced no table, and callers that read Count then throw.
GlDataView = GetListRssFeedItem
GetListRssFeedItem = GetListRssFeedItem
Finally
Closeconnection()
End Try
End Function

''' <summary>
''' Declared without a return type, so it returns Nothing. Outside forced mode it does nothing, and
''' the shared connection stays open for the next caller.
''' </summary>
Public Function Closeconnection()
    If _forcenew Then
        If SqlConnection.State = ConnectionState.Open Then
            SqlConnection.Close()
        End If
    End If
End Function

''' <summary>
''' Picks the connection for the next command. In forced mode it creates a connection only when the
''' current one is not open, so calls nested inside an open operation reuse it. Otherwise it takes
''' one from ClsGlobal.GetConnection, passing this instance's string when there is one.
''' </summary>
Private Sub OpenConnection()
Dim con As String
If ConnectionStringDatabase = "" Then
    con = ClsGlobal.GetConnectionString
Else
    con = ConnectionStringDatabase
End If

' Case-insensitive test: both sides are upper-cased, so "server=TCP" also matches. The flag is
' never reset afterwards.
If InStr(1, con.ToUpper, "Server=tcp".ToUpper) <> 0 Then
  _forcenew = True
End If
If _forcenew Then
    If SqlConnection.State <> ConnectionState.Open Then
        SqlConnection = New OleDb.OleDbConnection
        If ConnectionStringDatabase = "" Then
            ' Stores the global string on the instance, so later calls and the SQL check in
            ' GetListRssFeedItem see a non-empty ConnectionStringDatabase.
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
''' Returns False without touching the database when CheckData fails. Otherwise it overwrites every
''' column of the row whose key is RssFeedItemID. Only OleDbException is caught; errors from the
''' open or from parameter building propagate to the caller.
''' </summary>
Public Function Update() As Boolean
Dim SqlUpdate As String
Dim sqlCmd As OleDb.OleDbCommand

If Not CheckData() Then
  Update = False
  Exit Function
End If
  DefaultRestore()
  
  Try
Dim enc As New CommonLib.CryptoCore

OpenConnection()
    SqlUpdate = "Update RssFeedItem Set"
' Both branches list the columns in the same order. OleDb binds command parameters by position
' rather than by name, so the Parameters.Add sequence below must follow this column order exactly,
' with RssFeedItemID added last to match the WHERE clause.
If ClsGlobal.IsSqlServer = False Then
    SqlUpdate = SqlUpdate & "[RssFeedRootID] = @RssFeedRootID,"
    SqlUpdate = SqlUpdate & "[Read] = @Read,"
    SqlUpdate = SqlUpdate & "[title] = @title,"
    SqlUpdate = SqlUpdate & "[link] = @link,"
    SqlUpdate = SqlUpdate & "[description] = @description,"
    SqlUpdate = SqlUpdate & "[author] = @author,"
    SqlUpdate = SqlUpdate & "[category] = @category,"
    SqlUpdate = SqlUpdate & "[enclosure] = @enclosure,"
    SqlUpdate = SqlUpdate & "[guid] = @guid,"
    SqlUpdate = SqlUpdate & "[pubDate] = @pubDate,"
    SqlUpdate = SqlUpdate & "[source] = @source,"
    SqlUpdate = SqlUpdate & "[exists] = @exists,"
    SqlUpdate = SqlUpdate & "[CvDate] = @CvDate,"
    SqlUpdate = SqlUpdate & "[CVTime] = @CVTime,"
    SqlUpdate = SqlUpdate & "[Speak] = @Speak,"
    SqlUpdate = SqlUpdate & "[Sequence] = @Sequence,"
    SqlUpdate = SqlUpdate & "[RssFeedID] = @RssFeedID,"
    SqlUpdate = SqlUpdate & "[FontColor] = @FontColor,"
    SqlUpdate = SqlUpdate & "[FontSizeText] = @FontSizeText,"
    SqlUpdate = SqlUpdate & "[ItemBorder] = @ItemBorder,"
    SqlUpdate = SqlUpdate & "[ItemBorderColor] = @ItemBorderColor,"
    SqlUpdate = SqlUpdate & "[ItemBorderBackground] = @ItemBorderBackground,"
    SqlUpdate = SqlUpdate & "[TargetLink] = @TargetLink,"
    SqlUpdate = SqlUpdate & "[ItemImage] = @ItemImage,"
    SqlUpdate = SqlUpdate & "[ImageSource] = @ImageSource,"
    SqlUpdate = SqlUpdate & "[FillUniform] = @FillUniform,"
    SqlUpdate = SqlUpdate & "[ExpanderFeedUrl] = @ExpanderFeedUrl,"
    SqlUpdate = SqlUpdate & "[ExpanderTitle] = @ExpanderTitle,"
    SqlUpdate = SqlUpdate & "[ExpanderExpanded] = @ExpanderExpanded,"
    SqlUpdate = SqlUpdate & "[ExpanderWebService] = @ExpanderWebService,"
    SqlUpdate = SqlUpdate & "[ExpandeEncode] = @ExpandeEncode,"
    SqlUpdate = SqlUpdate & "[ReadInvisible] = @ReadInvisible,"
    SqlUpdate = SqlUpdate & "[Keep] = @Keep,"
    SqlUpdate = SqlUpdate & "[ItemVisible] = @ItemVisible,"
    SqlUpdate = SqlUpdate & "[comments] = @comments"
Else
    SqlUpdate = SqlUpdate & "[RssFeedRootID] = ?,"
    SqlUpdate = SqlUpdate & "[Read] = ?,"
    SqlUpdate = SqlUpdate & "[title] = ?,"
    SqlUpdate = SqlUpdate & "[link] = ?,"
    SqlUpdate = SqlUpdate & "[description] = ?,"
    SqlUpdate = SqlUpdate & "[author] = ?,"
    SqlUpdate = SqlUpdate & "[category] = ?,"
    SqlUpdate = SqlUpdate & "[enclosure] = ?,"
    SqlUpdate = SqlUpdate & "[guid] = ?,"
    SqlUpdate = SqlUpdate & "[pubDate] = ?,"
    SqlUpdate = SqlUpdate & "[source] = ?,"
    SqlUpdate = SqlUpdate & "[exists] = ?,"
    SqlUpdate = SqlUpdate & "[CvDate] = ?,"
    SqlUpdate = SqlUpdate & "[CVTime] = ?,"
    SqlUpdate = SqlUpdate & "[Speak] = ?,"
    SqlUpdate = SqlUpdate & "[Sequence] = ?,"
    SqlUpdate = SqlUpdate & "[RssFeedID] = ?,"
    SqlUpdate = SqlUpdate & "[FontColor] = ?,"
    SqlUpdate = SqlUpdate & "[FontSizeText] = ?,"
    SqlUpdate = SqlUpdate & "[ItemBorder] = ?,"
    SqlUpdate = SqlUpdate & "[ItemBorderColor] = ?,"
    SqlUpdate = SqlUpdate & "[ItemBorderBackground] = ?,"
    SqlUpdate = SqlUpdate & "[TargetLink] = ?,"
    SqlUpdate = SqlUpdate & "[ItemImage] = ?,"
    SqlUpdate = SqlUpdate & "[ImageSource] = ?,"
    SqlUpdate = SqlUpdate & "[FillUniform] = ?,"
    SqlUpdate = SqlUpdate & "[ExpanderFeedUrl] = ?,"
    SqlUpdate = SqlUpdate & "[ExpanderTitle] = ?,"
    SqlUpdate = SqlUpdate & "[ExpanderExpanded] = ?,"
    SqlUpdate = SqlUpdate & "[ExpanderWebService] = ?,"
    SqlUpdate = SqlUpdate & "[ExpandeEncode] = ?,"
    SqlUpdate = SqlUpdate & "[ReadInvisible] = ?,"
    SqlUpdate = SqlUpdate & "[Keep] = ?,"
    SqlUpdate = SqlUpdate & "[ItemVisible] = ?,"
    SqlUpdate = SqlUpdate & "[comments] = ?"
End If
If ClsGlobal.IsSqlServer = False Then
    SqlUpdate = SqlUpdate & " Where [RssFeedItemID] = @RssFeedItemID"
Else
    SqlUpdate = SqlUpdate & " Where [RssFeedItemID] = ?"
End If

Dim sqlUpdateString As String = SqlUpdate
sqlCmd = New OleDb.OleDbCommand(sqlUpdateString, SqlConnection)
' Each string parameter below gets the column width that CheckData enforces, for example 250 for
' title, 50 for FontColor and 100 for ExpanderTitle.
sqlCmd.Parameters.Add(New OleDb.OleDbParameter("RssFeedRootID", OleDb.OleDbType.Integer))
sqlCmd.Parameters("RssFeedRootID").Value = Me.RssFeedRootID
sqlCmd.Parameters.Add(New OleDb.OleDbParameter("Read", OleDb.OleDbType.Boolean))
sqlCmd.Parameters("Read").Value = Me.Read
sqlCmd.Parameters.Add(New OleDb.OleDbParameter("title", OleDb.OleDbType.VarWChar))
sqlCmd.Parameters("title").Size = 250
' An empty string is written as DBNull, and Fetch leaves a DBNull column at the "" set by Clear.
' An empty string and NULL therefore round-trip to the same property value.
If Me.title <> "" Then
    sqlCmd.Parameters("title").Value = Me.title
Else
    sqlCmd.Parameters("title").Value = System.DBNull.Value
End If
sqlCmd.Parameters.Add(New OleDb.OleDbParameter("link", OleDb.OleDbType.VarWChar))
sqlCmd.Parameters("link").Size = 250
If Me.link <> "" Then
    sqlCmd.Parameters("link").Value = Me.link
Else
    sqlCmd.Parameters("link").Value = System.DBNull.Value
End If
sqlCmd.Parameters.Add(New OleDb.OleDbParameter("description", OleDb.OleDbType.VarWChar))
' Size 0 leaves the length unbounded. CheckData has no limit for description or comments.
sqlCmd.Parameters("description").Size = 0
If Me.description <> "" Then
    sqlCmd.Parameters("description").Value = Me.description
Else
    sqlCmd.Parameters("description").Value = System.DBNull.Value
End If
sqlCmd.Parameters.Add(New OleDb.OleDbParameter("author", OleDb.OleDbType.VarWChar))
sqlCmd.Parameters("author").Size = 250
If Me.author <> "" Then
    sqlCmd.Parameters("author").Value = Me.author
Else
    sqlCmd.Parameters("author").Value = System.DBNull.Value
End If
sqlCmd.Parameters.Add(New OleDb.OleDbParameter("category", OleDb.OleDbType.VarWChar))
sqlCmd.Parameters("category").Size = 250
If Me.category <> "" Then
    sqlCmd.Parameters("category").Value = Me.category
Else
    sqlCmd.Parameters("category").Value = System.DBNull.Value
End If
sqlCmd.Parameters.Add(New OleDb.OleDbParameter("enclosure", OleDb.OleDbType.VarWChar))
sqlCmd.Parameters("enclosure").Size = 250
If Me.enclosure <> "" Then
    sqlCmd.Parameters("enclosure").Value = Me.enclosure
Else
    sqlCmd.Parameters("enclosure").Value = System.DBNull.Value
End If
sqlCmd.Parameters.Add(New OleDb.OleDbParameter("guid", OleDb.OleDbType.VarWChar))
sqlCmd.Parameters("guid").Size = 250
If Me.guid <> "" Then
    sqlCmd.Parameters("guid").Value = Me.guid
Else
    sqlCmd.Parameters("guid").Value = System.DBNull.Value
End If
sqlCmd.Parameters.Add(New OleDb.OleDbParameter("pubDate", OleDb.OleDbType.VarWChar))
sqlCmd.Parameters("pubDate").Size = 250
If Me.pubDate <> "" Then
    sqlCmd.Parameters("pubDate").Value = Me.pubDate
Else
    sqlCmd.Parameters("pubDate").Value = System.DBNull.Value
End If
sqlCmd.Parameters.Add(New OleDb.OleDbParameter("source", OleDb.OleDbType.VarWChar))
sqlCmd.Parameters("source").Size = 250
If Me.source <> "" Then
    sqlCmd.Parameters("source").Value = Me.source
Else
    sqlCmd.Parameters("source").Value = System.DBNull.Value
End If
sqlCmd.Parameters.Add(New OleDb.OleDbParameter("exists", OleDb.OleDbType.Boolean))
sqlCmd.Parameters("exists").Value = Me.exists
sqlCmd.Parameters.Add(New OleDb.OleDbParameter("CvDate", OleDb.OleDbType.Date, 8, "CvDate"))
' #12:00:00 AM# equals the default Date (midnight, 1 January of year 1), which Clear assigns.
' Update passes Nothing for that value, whereas AddNew passes the date itself.
If Me.CvDate = #12:00:00 AM# Then
    sqlCmd.Parameters("CvDate").Value = Nothing
Else
    sqlCmd.Parameters("CvDate").Value = Me.CvDate
End If
sqlCmd.Parameters.Add(New OleDb.OleDbParameter("CVTime", OleDb.OleDbType.Date, 8, "CVTime"))
If Me.CVTime = #12:00:00 AM# Then
    sqlCmd.Parameters("CVTime").Value = Nothing
Else
    sqlCmd.Parameters("CVTime").Value = Me.CVTime
End If
sqlCmd.Parameters.Add(New OleDb.OleDbParameter("Speak", OleDb.OleDbType.Boolean))
sqlCmd.Parameters("Speak").Value = Me.Speak
sqlCmd.Parameters.Add(New OleDb.OleDbParameter("Sequence", OleDb.OleDbType.Integer))
sqlCmd.Parameters("Sequence").Value = Me.Sequence
' RssFeedID is bound as a Guid parameter. Clear sets it to Nothing, which for a Guid is the
' all-zero value.
sqlCmd.Parameters.Add(New OleDb.OleDbParameter("RssFeedID", OleDb.OleDbType.Guid, 8, "RssFeedID"))
sqlCmd.Parameters("RssFeedID").Value = Me.RssFeedID
sqlCmd.Parameters.Add(New OleDb.OleDbParameter("FontColor", OleDb.OleDbType.VarWChar))
sqlCmd.Parameters("FontColor").Size = 50
If Me.FontColor <> "" Then
    sqlCmd.Parameters("FontColor").Value = Me.FontColor
Else
    sqlCmd.Parameters("FontColor").Value = System.DBNull.Value
End If
sqlCmd.Parameters.Add(New OleDb.OleDbParameter("FontSizeText", OleDb.OleDbType.Integer))
sqlCmd.Parameters("FontSizeText").Value = Me.FontSizeText
sqlCmd.Parameters.Add(New OleDb.OleDbParameter("ItemBorder", OleDb.OleDbType.Integer))
sqlCmd.Parameters("ItemBorder").Value = Me.ItemBorder
sqlCmd.Parameters.Add(New OleDb.OleDbParameter("ItemBorderColor", OleDb.OleDbType.VarWChar))
sqlCmd.Parameters("ItemBorderColor").Size = 50
If Me.ItemBorderColor <> "" Then
    sqlCmd.Parameters("ItemBorderColor").Value = Me.ItemBorderColor
Else
    sqlCmd.Parameters("ItemBorderColor").Value = System.DBNull.Value
End If
sqlCmd.Parameters.Add(New OleDb.OleDbParameter("ItemBorderBackground", OleDb.OleDbType.VarWChar))
sqlCmd.Parameters("ItemBorderBackground").Size = 50
If Me.ItemBorderBackground <> "" Then
    sqlCmd.Parameters("ItemBorderBackground").Value = Me.ItemBorderBackground
Else
    sqlCmd.Parameters("ItemBorderBackground").Value = System.DBNull.Value
End If
sqlCmd.Parameters.Add(New OleDb.OleDbParameter("TargetLink", OleDb.OleDbType.VarWChar))
sqlCmd.Parameters("TargetLink").Size = 50
If Me.TargetLink <> "" Then
    sqlCmd.Parameters("TargetLink").Value = Me.TargetLink
Else
    sqlCmd.Parameters("TargetLink").Value = System.DBNull.Value
End If
sqlCmd.Parameters.Add(New OleDb.OleDbParameter("ItemImage", OleDb.OleDbType.VarWChar))
sqlCmd.Parameters("ItemImage").Size = 250
If Me.ItemImage <> "" Then
    sqlCmd.Parameters("ItemImage").Value = Me.ItemImage
Else
    sqlCmd.Parameters("ItemImage").Value = System.DBNull.Value
End If
sqlCmd.Parameters.Add(New OleDb.OleDbParameter("ImageSource", OleDb.OleDbType.VarWChar))
sqlCmd.Parameters("ImageSource").Size = 250
If Me.ImageSource <> "" Then
    sqlCmd.Parameters("ImageSource").Value = Me.ImageSource
Else
    sqlCmd.Parameters("ImageSource").Value = System.DBNull.Value
End If
sqlCmd.Parameters.Add(New OleDb.OleDbParameter("FillUniform", OleDb.OleDbType.Boolean))
sqlCmd.Parameters("FillUniform").Value = Me.FillUniform
sqlCmd.Parameters.Add(New OleDb.OleDbParameter("ExpanderFeedUrl", OleDb.OleDbType.VarWChar))
sqlCmd.Parameters("ExpanderFeedUrl").Size = 250
If Me.ExpanderFeedUrl <> "" Then
    sqlCmd.Parameters("ExpanderFeedUrl").Value = Me.ExpanderFeedUrl
Else
    sqlCmd.Parameters("ExpanderFeedUrl").Value = System.DBNull.Value
End If
sqlCmd.Parameters.Add(New OleDb.OleDbParameter("ExpanderTitle", OleDb.OleDbType.VarWChar))
sqlCmd.Parameters("ExpanderTitle").Size = 100
If Me.ExpanderTitle <> "" Then
    sqlCmd.Parameters("ExpanderTitle").Value = Me.ExpanderTitle
Else
    sqlCmd.Parameters("ExpanderTitle").Value = System.DBNull.Value
End If
sqlCmd.Parameters.Add(New OleDb.OleDbParameter("ExpanderExpanded", OleDb.OleDbType.Boolean))
sqlCmd.Parameters("ExpanderExpanded").Value = Me.ExpanderExpanded
sqlCmd.Parameters.Add(New OleDb.OleDbParameter("ExpanderWebService", OleDb.OleDbType.Boolean))
sqlCmd.Parameters("ExpanderWebService").Value = Me.ExpanderWebService
sqlCmd.Parameters.Add(New OleDb.OleDbParameter("ExpandeEncode", OleDb.OleDbType.VarWChar))
sqlCmd.Parameters("ExpandeEncode").Size = 50
If Me.ExpandeEncode <> "" Then
    sqlCmd.Parameters("ExpandeEncode").Value = Me.ExpandeEncode
Else
    sqlCmd.Parameters("ExpandeEncode").Value = System.DBNull.Value
End If
sqlCmd.Parameters.Add(New OleDb.OleDbParameter("ReadInvisible", OleDb.OleDbType.Boolean))
sqlCmd.Parameters("ReadInvisible").Value = Me.ReadInvisible
sqlCmd.Parameters.Add(New OleDb.OleDbParameter("Keep", OleDb.OleDbType.Boolean))
sqlCmd.Parameters("Keep").Value = Me.Keep
sqlCmd.Parameters.Add(New OleDb.OleDbParameter("ItemVisible", OleDb.OleDbType.Boolean))
sqlCmd.Parameters("ItemVisible").Value = Me.ItemVisible
sqlCmd.Parameters.Add(New OleDb.OleDbParameter("comments", OleDb.OleDbType.VarWChar))
sqlCmd.Parameters("comments").Size = 0
If Me.comments <> "" Then
    sqlCmd.Parameters("comments").Value = Me.comments
Else
    sqlCmd.Parameters("comments").Value = System.DBNull.Value
End If
' Appended last because it fills the final placeholder, the one in the WHERE clause.
sqlCmd.Parameters.Add(New OleDb.OleDbParameter("RssFeedItemID", OleDb.OleDbType.Integer))
sqlCmd.Parameters("RssFeedItemID").Value = Me.RssFeedItemID


    
    ' Affecting zero rows is not an error here: an unknown RssFeedItemID still leads to True.
    sqlCmd.ExecuteNonQuery()
    
    Update = True
  Catch SqlException As OleDb.OleDbException
    Update = False
    ErrorMessage = SqlException.Message
  End Try
  ' Outside the Try, so it runs after both success and OleDbException. Any other exception skips
  ' it.
  Closeconnection()
End Function

''' <summary>
''' Validates the properties, assigns the next Sequence, inserts the row, and then stores the new
''' identity in RssFeedItemID. The CheckData failure path returns False before any database work.
''' </summary>
Public Function AddNew() As Boolean
Dim SqlInsert As String
Dim sqlCmd As OleDb.OleDbCommand

If Not CheckData() Then
  AddNew = False
  Exit Function
End If

  DefaultRestore()
  
Dim enc As New CommonLib.CryptoCore

OpenConnection()
' GetNewSequence overwrites any Sequence the caller set. It also reloads and re-sorts GlDataView,
' and in forced mode it closes the connection before returning.
Sequence = GetNewSequence()
       

' Reopens the connection because, in forced mode, GetNewSequence has just closed it.
OpenConnection()
    ' The column list and the parameters added below share one order. The placeholders are
    ' positional, so inserting or moving a column means changing all three lists in step.
    SqlInsert = "Insert Into RssFeedItem (  [RssFeedRootID],  [Read],  [title],  [link],  [description],  [author],  [category],  [enclosure],  [guid],  [pubDate],  [source],  [exists],  [CvDate],  [CVTime],  [Speak],  [Sequence],  [RssFeedID],  [FontColor],  [FontSizeText],  [ItemBorder],  [ItemBorderColor],  [ItemBorderBackground],  [TargetLink],  [ItemImage],  [ImageSource],  [FillUniform],  [ExpanderFeedUrl],  [ExpanderTitle],  [ExpanderExpanded],  [ExpanderWebService],  [ExpandeEncode],  [ReadInvisible],  [Keep],  [ItemVisible],  [comments])"
If ClsGlobal.IsSqlServer = False Then
    SqlInsert = SqlInsert & "Values ( @RssFeedRootID ,  @Read ,  @title ,  @link ,  @description ,  @author ,  @category ,  @enclosure ,  @guid ,  @pubDate ,  @source ,  @exists ,  @CvDate ,  @CVTime ,  @Speak ,  @Sequence ,  @RssFeedID ,  @FontColor ,  @FontSizeText ,  @ItemBorder ,  @ItemBorderColor ,  @ItemBorderBackground ,  @TargetLink ,  @ItemImage ,  @ImageSource ,  @FillUniform ,  @ExpanderFeedUrl ,  @ExpanderTitle ,  @ExpanderExpanded ,  @ExpanderWebService ,  @ExpandeEncode ,  @ReadInvisible ,  @Keep ,  @ItemVisible ,  @comments )"
Else
    SqlInsert = SqlInsert & "Values ( ?,  ?,  ?,  ?,  ?,  ?,  ?,  ?,  ?,  ?,  ?,  ?,  ?,  ?,  ?,  ?,  ?,  ?,  ?,  ?,  ?,  ?,  ?,  ?,  ?,  ?,  ?,  ?,  ?,  ?,  ?,  ?,  ?,  ?,  ?)"
End If

Dim sqlInsertString As String = SqlInsert
sqlCmd = New OleDb.OleDbCommand(sqlInsertString, SqlConnection)
sqlCmd.Parameters.Add(New OleDb.OleDbParameter("RssFeedRootID", OleDb.OleDbType.Integer))
sqlCmd.Parameters("RssFeedRootID").Value = Me.RssFeedRootID
sqlCmd.Parameters.Add(New OleDb.OleDbParameter("Read", OleDb.OleDbType.Boolean))
sqlCmd.Parameters("Read").Value = Me.Read
sqlCmd.Parameters.Add(New OleDb.OleDbParameter("title", OleDb.OleDbType.VarWChar))
sqlCmd.Parameters("title").Size = 250
If Me.title <> "" Then
    sqlCmd.Parameters("title").Value = Me.title
Else
    sqlCmd.Parameters("title").Value = System.DBNull.Value
End If
sqlCmd.Parameters.Add(New OleDb.OleDbParameter("link", OleDb.OleDbType.VarWChar))
sqlCmd.Parameters("link").Size = 250
If Me.link <> "" Then
    sqlCmd.Parameters("link").Value = Me.link
Else
    sqlCmd.Parameters("link").Value = System.DBNull.Value
End If
sqlCmd.Parameters.Add(New OleDb.OleDbParameter("description", OleDb.OleDbType.VarWChar))
sqlCmd.Parameters("description").Size = 0
If Me.description <> "" Then
    sqlCmd.Parameters("description").Value = Me.description
Else
    sqlCmd.Parameters("description").Value = System.DBNull.Value
End If
sqlCmd.Parameters.Add(New OleDb.OleDbParameter("author", OleDb.OleDbType.VarWChar))
sqlCmd.Parameters("author").Size = 250
If Me.author <> "" Then
    sqlCmd.Parameters("author").Value = Me.author
Else
    sqlCmd.Parameters("author").Value = System.DBNull.Value
End If
sqlCmd.Parameters.Add(New OleDb.OleDbParameter("category", OleDb.OleDbType.VarWChar))
sqlCmd.Parameters("category").Size = 250
If Me.category <> "" Then
    sqlCmd.Parameters("category").Value = Me.category
Else
    sqlCmd.Parameters("category").Value = System.DBNull.Value
End If
sqlCmd.Parameters.Add(New OleDb.OleDbParameter("enclosure", OleDb.OleDbType.VarWChar))
sqlCmd.Parameters("enclosure").Size = 250
If Me.enclosure <> "" Then
    sqlCmd.Parameters("enclosure").Value = Me.enclosure
Else
    sqlCmd.Parameters("enclosure").Value = System.DBNull.Value
End If
sqlCmd.Parameters.Add(New OleDb.OleDbParameter("guid", OleDb.OleDbType.VarWChar))
sqlCmd.Parameters("guid").Size = 250
If Me.guid <> "" Then
    sqlCmd.Parameters("guid").Value = Me.guid
Else
    sqlCmd.Parameters("guid").Value = System.DBNull.Value
End If
sqlCmd.Parameters.Add(New OleDb.OleDbParameter("pubDate", OleDb.OleDbType.VarWChar))
sqlCmd.Parameters("pubDate").Size = 250
If Me.pubDate <> "" Then
    sqlCmd.Parameters("pubDate").Value = Me.pubDate
Else
    sqlCmd.Parameters("pubDate").Value = System.DBNull.Value
End If
sqlCmd.Parameters.Add(New OleDb.OleDbParameter("source", OleDb.OleDbType.VarWChar))
sqlCmd.Parameters("source").Size = 250
If Me.source <> "" Then
    sqlCmd.Parameters("source").Value = Me.source
Else
    sqlCmd.Parameters("source").Value = System.DBNull.Value
End If
sqlCmd.Parameters.Add(New OleDb.OleDbParameter("exists", OleDb.OleDbType.Boolean))
sqlCmd.Parameters("exists").Value = Me.exists
sqlCmd.Parameters.Add(New OleDb.OleDbParameter("CvDate", OleDb.OleDbType.Date, 8, "CvDate"))
If Me.CvDate = #12:00:00 AM# Then
    ' Unlike Update, the insert stores the default Date itself rather than Nothing, so a new row's
    ' CvDate and CVTime never start out as NULL through this path.
    sqlCmd.Parameters("CvDate").Value = #12:00:00 AM#
Else
    sqlCmd.Parameters("CvDate").Value = Me.CvDate
End If
sqlCmd.Parameters.Add(New OleDb.OleDbParameter("CVTime", OleDb.OleDbType.Date, 8, "CVTime"))
If Me.CVTime = #12:00:00 AM# Then
    sqlCmd.Parameters("CVTime").Value = #12:00:00 AM#
Else
    sqlCmd.Parameters("CVTime").Value = Me.CVTime
End If
sqlCmd.Parameters.Add(New OleDb.OleDbParameter("Speak", OleDb.OleDbType.Boolean))
sqlCmd.Parameters("Speak").Value = Me.Speak
sqlCmd.Parameters.Add(New OleDb.OleDbParameter("Sequence", OleDb.OleDbType.Integer))
sqlCmd.Parameters("Sequence").Value = Me.Sequence
sqlCmd.Parameters.Add(New OleDb.OleDbParameter("RssFeedID", OleDb.OleDbType.Guid, 8, "RssFeedID"))
sqlCmd.Parameters("RssFeedID").Value = Me.RssFeedID
sqlCmd.Parameters.Add(New OleDb.OleDbParameter("FontColor", OleDb.OleDbType.VarWChar))
sqlCmd.Parameters("FontColor").Size = 50
If Me.FontColor <> "" Then
    sqlCmd.Parameters("FontColor").Value = Me.FontColor
Else
    sqlCmd.Parameters("FontColor").Value = System.DBNull.Value
End If
sqlCmd.Parameters.Add(New OleDb.OleDbParameter("FontSizeText", OleDb.OleDbType.Integer))
sqlCmd.Parameters("FontSizeText").Value = Me.FontSizeText
sqlCmd.Parameters.Add(New OleDb.OleDbParameter("ItemBorder", OleDb.OleDbType.Integer))
sqlCmd.Parameters("ItemBorder").Value = Me.ItemBorder
sqlCmd.Parameters.Add(New OleDb.OleDbParameter("ItemBorderColor", OleDb.OleDbType.VarWChar))
sqlCmd.Parameters("ItemBorderColor").Size = 50
If Me.ItemBorderColor <> "" Then
    sqlCmd.Parameters("ItemBorderColor").Value = Me.ItemBorderColor
Else
    sqlCmd.Parameters("ItemBorderColor").Value = System.DBNull.Value
End If
sqlCmd.Parameters.Add(New OleDb.OleDbParameter("ItemBorderBackground", OleDb.OleDbType.VarWChar))
sqlCmd.Parameters("ItemBorderBackground").Size = 50
If Me.ItemBorderBackground <> "" Then
    sqlCmd.Parameters("ItemBorderBackground").Value = Me.ItemBorderBackground
Else
    sqlCmd.Parameters("ItemBorderBackground").Value = System.DBNull.Value
End If
sqlCmd.Parameters.Add(New OleDb.OleDbParameter("TargetLink", OleDb.OleDbType.VarWChar))
sqlCmd.Parameters("TargetLink").Size = 50
If Me.TargetLink <> "" Then
    sqlCmd.Parameters("TargetLink").Value = Me.TargetLink
Else
    sqlCmd.Parameters("TargetLink").Value = System.DBNull.Value
End If
sqlCmd.Parameters.Add(New OleDb.OleDbParameter("ItemImage", OleDb.OleDbType.VarWChar))
sqlCmd.Parameters("ItemImage").Size = 250
If Me.ItemImage <> "" Then
    sqlCmd.Parameters("ItemImage").Value = Me.ItemImage
Else
    sqlCmd.Parameters("ItemImage").Value = System.DBNull.Value
End If
sqlCmd.Parameters.Add(New OleDb.OleDbParameter("ImageSource", OleDb.OleDbType.VarWChar))
sqlCmd.Parameters("ImageSource").Size = 250
If Me.ImageSource <> "" Then
    sqlCmd.Parameters("ImageSource").Value = Me.ImageSource
Else
    sqlCmd.Parameters("ImageSource").Value = System.DBNull.Value
End If
sqlCmd.Parameters.Add(New OleDb.OleDbParameter("FillUniform", OleDb.OleDbType.Boolean))
sqlCmd.Parameters("FillUniform").Value = Me.FillUniform
sqlCmd.Parameters.Add(New OleDb.OleDbParameter("ExpanderFeedUrl", OleDb.OleDbType.VarWChar))
sqlCmd.Parameters("ExpanderFeedUrl").Size = 250
If Me.ExpanderFeedUrl <> "" Then
    sqlCmd.Parameters("ExpanderFeedUrl").Value = Me.ExpanderFeedUrl
Else
    sqlCmd.Parameters("ExpanderFeedUrl").Value = System.DBNull.Value
End If
sqlCmd.Parameters.Add(New OleDb.OleDbParameter("ExpanderTitle", OleDb.OleDbType.VarWChar))
sqlCmd.Parameters("ExpanderTitle").Size = 100
If Me.ExpanderTitle <> "" Then
    sqlCmd.Parameters("ExpanderTitle").Value = Me.ExpanderTitle
Else
    sqlCmd.Parameters("ExpanderTitle").Value = System.DBNull.Value
End If
sqlCmd.Parameters.Add(New OleDb.OleDbParameter("ExpanderExpanded", OleDb.OleDbType.Boolean))
sqlCmd.Parameters("ExpanderExpanded").Value = Me.ExpanderExpanded
sqlCmd.Parameters.Add(New OleDb.OleDbParameter("ExpanderWebService", OleDb.OleDbType.Boolean))
sqlCmd.Parameters("ExpanderWebService").Value = Me.ExpanderWebService
sqlCmd.Parameters.Add(New OleDb.OleDbParameter("ExpandeEncode", OleDb.OleDbType.VarWChar))
sqlCmd.Parameters("ExpandeEncode").Size = 50
If Me.ExpandeEncode <> "" Then
    sqlCmd.Parameters("ExpandeEncode").Value = Me.ExpandeEncode
Else
    sqlCmd.Parameters("ExpandeEncode").Value = System.DBNull.Value
End If
sqlCmd.Parameters.Add(New OleDb.OleDbParameter("ReadInvisible", OleDb.OleDbType.Boolean))
sqlCmd.Parameters("ReadInvisible").Value = Me.ReadInvisible
sqlCmd.Parameters.Add(New OleDb.OleDbParameter("Keep", OleDb.OleDbType.Boolean))
sqlCmd.Parameters("Keep").Value = Me.Keep
sqlCmd.Parameters.Add(New OleDb.OleDbParameter("ItemVisible", OleDb.OleDbType.Boolean))
sqlCmd.Parameters("ItemVisible").Value = Me.ItemVisible
sqlCmd.Parameters.Add(New OleDb.OleDbParameter("comments", OleDb.OleDbType.VarWChar))
sqlCmd.Parameters("comments").Size = 0
If Me.comments <> "" Then
    sqlCmd.Parameters("comments").Value = Me.comments
Else
    sqlCmd.Parameters("comments").Value = System.DBNull.Value
End If


Dim s As String

  Try

    
    ' Only the execute and the identity lookup are guarded. An OleDbException here skips GetNewId,
    ' so RssFeedItemID keeps its old value.
    sqlCmd.ExecuteNonQuery()
    
    AddNew = True
    ' The new ID is the identity this connection's insert created. If the lookup fails, GetNewId
    ' returns 0 and AddNew still reports True.
    RssFeedItemID = GetNewId()
  Catch SqlException As OleDb.OleDbException
    s = SqlException.Message
    AddNew = False
    ErrorMessage = SqlException.Message
  End Try
  ' In forced mode GetNewId has already closed the connection, so this call finds it closed and
  ' does nothing.
  Closeconnection()
End Function

''' <summary>
''' Loads the row with the given key into the properties and returns True only when exactly one row
''' matches. Clear runs first, so a miss leaves the instance at defaults, with RssFeedItemID still
''' set to the requested key. When the fill yields no table, the result stays False.
''' </summary>
Public Function Fetch(ByVal RssFeedItemID As Long) As Boolean
Dim sqlCmd As OleDb.OleDbCommand
Dim ds1 As DataSet
Try
  Me.Clear()
  OpenConnection()
  
  sqlCmd = New OleDb.OleDbCommand
  sqlCmd.Connection = SqlConnection
  sqlCmd.CommandType = CommandType.Text
  
  ' Records the requested key before the query. It stays in place even when no row is found.
  _RssFeedItemID = RssFeedItemID
Dim SqlFetch As String

If ClsGlobal.IsSqlServer = False Then
    SqlFetch = "Select * From RssFeedItem where " & vbTab & vbTab & _
        "RssFeedItemID = @RssFeedItemID"
Else
    SqlFetch = "Select * From RssFeedItem where " & vbTab & vbTab & _
        "RssFeedItemID = ?"
End If
sqlCmd = New OleDb.OleDbCommand(SqlFetch, SqlConnection)
' The parameter is typed Double, while Update binds the same key as Integer. Either way it is the
' only placeholder, so position and name agree.
sqlCmd.Parameters.Add(New OleDb.OleDbParameter("@RssFeedItemID", OleDb.OleDbType.Double, 0, "RssFeedItemID"))
sqlCmd.Parameters("@RssFeedItemID").Value = RssFeedItemID
Dim Cmd As OleDb.OleDbDataAdapter
Cmd = New OleDb.OleDbDataAdapter(sqlCmd)
ds1 = New DataSet
Cmd.Fill(ds1)
If ds1.Tables.Count > 0 Then
    Dim dv As DataView
    dv = ds1.Tables(0).DefaultView
    If dv.Count = 1 Then
    If Not IsDBNull(dv.Item(0)("RssFeedItemID")) Then
        ' Integer columns go through CInt, so values must fit the Int32 range. An
        ' OverflowException is not an OleDbException and reaches the caller.
        RssFeedItemID = CInt(dv.Item(0)("RssFeedItemID"))
    End If
    If Not IsDBNull(dv.Item(0)("RssFeedRootID")) Then
        RssFeedRootID = CInt(dv.Item(0)("RssFeedRootID"))
    End If
    If Not IsDBNull(dv.Item(0)("Read")) Then
        Read = CBool(dv.Item(0)("Read"))
    End If
    If Not IsDBNull(dv.Item(0)("title")) Then
        title = CStr(dv.Item(0)("title"))
    End If
    If Not IsDBNull(dv.Item(0)("link")) Then
        Me.link = CStr(dv.Item(0)("link"))
    End If
    If Not IsDBNull(dv.Item(0)("description")) Then
        description = CStr(dv.Item(0)("description"))
    End If
    If Not IsDBNull(dv.Item(0)("author")) Then
        author = CStr(dv.Item(0)("author"))
    End If
    If Not IsDBNull(dv.Item(0)("category")) Then
        category = CStr(dv.Item(0)("category"))
    End If
    If Not IsDBNull(dv.Item(0)("enclosure")) Then
        enclosure = CStr(dv.Item(0)("enclosure"))
    End If
    If Not IsDBNull(dv.Item(0)("guid")) Then
        guid = CStr(dv.Item(0)("guid"))
    End If
    If Not IsDBNull(dv.Item(0)("pubDate")) Then
        pubDate = CStr(dv.Item(0)("pubDate"))
    End If
    If Not IsDBNull(dv.Item(0)("source")) Then
        source = CStr(dv.Item(0)("source"))
    End If
    If Not IsDBNull(dv.Item(0)("exists")) Then
        exists = CBool(dv.Item(0)("exists"))
    End If
    If Not IsDBNull(dv.Item(0)("CvDate")) Then
        CvDate = CDate(dv.Item(0)("CvDate"))
    End If
    If Not IsDBNull(dv.Item(0)("CVTime")) Then
        CVTime = CDate(dv.Item(0)("CVTime"))
    End If
    If Not IsDBNull(dv.Item(0)("Speak")) Then
        Speak = CBool(dv.Item(0)("Speak"))
    End If
    If Not IsDBNull(dv.Item(0)("Sequence")) Then
        Sequence = CInt(dv.Item(0)("Sequence"))
    End If
    If Not IsDBNull(dv.Item(0)("RssFeedID")) Then
        Dim conv As New System.ComponentModel.GuidConverter
        ' The column value is turned into text by GuidConverter and then parsed back into a Guid.
        ' This works when the provider returns a Guid or a GUID string.
        Me.RssFeedID = New System.Guid(conv.ConvertToString(dv.Item(0)("RssFeedID")))
    End If
    If Not IsDBNull(dv.Item(0)("FontColor")) Then
        FontColor = CStr(dv.Item(0)("FontColor"))
    End If
    If Not IsDBNull(dv.Item(0)("FontSizeText")) Then
        FontSizeText = CInt(dv.Item(0)("FontSizeText"))
    End If
    If Not IsDBNull(dv.Item(0)("ItemBorder")) Then
        ItemBorder = CInt(dv.Item(0)("ItemBorder"))
    End If
    If Not IsDBNull(dv.Item(0)("ItemBorderColor")) Then
        ItemBorderColor = CStr(dv.Item(0)("ItemBorderColor"))
    End If
    If Not IsDBNull(dv.Item(0)("ItemBorderBackground")) Then
        ItemBorderBackground = CStr(dv.Item(0)("ItemBorderBackground"))
    End If
    If Not IsDBNull(dv.Item(0)("TargetLink")) Then
        TargetLink = CStr(dv.Item(0)("TargetLink"))
    End If
    If Not IsDBNull(dv.Item(0)("ItemImage")) Then
        ItemImage = CStr(dv.Item(0)("ItemImage"))
    End If
    If Not IsDBNull(dv.Item(0)("ImageSource")) Then
        ImageSource = CStr(dv.Item(0)("ImageSource"))
    End If
    If Not IsDBNull(dv.Item(0)("FillUniform")) Then
        FillUniform = CBool(dv.Item(0)("FillUniform"))
    End If
    If Not IsDBNull(dv.Item(0)("ExpanderFeedUrl")) Then
        ExpanderFeedUrl = CStr(dv.Item(0)("ExpanderFeedUrl"))
    End If
    If Not IsDBNull(dv.Item(0)("ExpanderTitle")) Then
        ExpanderTitle = CStr(dv.Item(0)("ExpanderTitle"))
    End If
    If Not IsDBNull(dv.Item(0)("ExpanderExpanded")) Then
        ExpanderExpanded = CBool(dv.Item(0)("ExpanderExpanded"))
    End If
    If Not IsDBNull(dv.Item(0)("ExpanderWebService")) Then
        ExpanderWebService = CBool(dv.Item(0)("ExpanderWebService"))
    End If
    If Not IsDBNull(dv.Item(0)("ExpandeEncode")) Then
        ExpandeEncode = CStr(dv.Item(0)("ExpandeEncode"))
    End If
    If Not IsDBNull(dv.Item(0)("ReadInvisible")) Then
        ReadInvisible = CBool(dv.Item(0)("ReadInvisible"))
    End If
    If Not IsDBNull(dv.Item(0)("Keep")) Then
        Keep = CBool(dv.Item(0)("Keep"))
    End If
    If Not IsDBNull(dv.Item(0)("ItemVisible")) Then
        ItemVisible = CBool(dv.Item(0)("ItemVisible"))
    End If
    If Not IsDBNull(dv.Item(0)("comments")) Then
        comments = CStr(dv.Item(0)("comments"))
    End If
    Dim enc As New CommonLib.CryptoCore
        Fetch = True
    Else
        ' Zero rows and duplicate keys both end here, leaving the properties as Clear set them.
        Fetch = False
    End If
End If
Catch SqlException As OleDb.OleDbException
  ' Only provider errors are caught. Conversion failures in the assignments above propagate, and
  ' Closeconnection is then skipped.
  ErrorMessage = SqlException.Message
  Fetch = False
End Try
Closeconnection()
End Function

Public Sub DefaultRestore()
End Sub

''' <summary>
''' Checks string lengths against the widths bound in Update and AddNew and stops at the first field
''' that is too long. For example, a 251-character title sets ErrorMessage to the title message and
''' returns False. The property getters turn Nothing into "", so the Length calls cannot fail on
''' unset strings.
''' </summary>
Public Function CheckData() As Boolean
    If title.Length > 250 Then
      ErrorMessage = "title can have maximum 250 characters"
      CheckData = False
      Exit Function
    End If
    If Me.link.Length > 250 Then
      ErrorMessage = "link can have maximum 250 characters"
      CheckData = False
      Exit Function
    End If
    If Me.author.Length > 250 Then
      ErrorMessage = "author can have maximum 250 characters"
      CheckData = False
      Exit Function
    End If
    If Me.category.Length > 250 Then
      ErrorMessage = "category can have maximum 250 characters"
      CheckData = False
      Exit Function
    End If
    If Me.enclosure.Length > 250 Then
      ErrorMessage = "enclosure can have maximum 250 characters"
      CheckData = False
      Exit Function
    End If
    If Me.guid.Length > 250 Then
      ErrorMessage = "guid can have maximum 250 characters"
      CheckData = False
      Exit Function
    End If
    If Me.pubDate.Length > 250 Then
      ErrorMessage = "pubDate can have maximum 250 characters"
      CheckData = False
      Exit Function
    End If
    If Me.source.Length > 250 Then
      ErrorMessage = "source can have maximum 250 characters"
      CheckData = False
      Exit Function
    End If
    If Me.FontColor.Length > 50 Then
      ErrorMessage = "FontColor can have maximum 50 characters"
      CheckData = False
      Exit Function
    End If
    If Me.ItemBorderColor.Length > 50 Then
      ErrorMessage = "ItemBorderColor can have maximum 50 characters"
      CheckData = False
      Exit Function
    End If
    If Me.ItemBorderBackground.Length > 50 Then
      ErrorMessage = "ItemBorderBackground can have maximum 50 characters"
      CheckData = False
      Exit Function
    End If
    If Me.TargetLink.Length > 50 Then
      ErrorMessage = "TargetLink can have maximum 50 characters"
      CheckData = False
      Exit Function
    End If
    If Me.ItemImage.Length > 250 Then
      ErrorMessage = "ItemImage can have maximum 250 characters"
      CheckData = False
      Exit Function
    End If
    If Me.ImageSource.Length > 250 Then
      ErrorMessage = "ImageSource can have maximum 250 characters"
      CheckData = False
      Exit Function
    End If
    If Me.ExpanderFeedUrl.Length > 250 Then
      ErrorMessage = "ExpanderFeedUrl can have maximum 250 characters"
      CheckData = False
      Exit Function
    End If
    If Me.ExpanderTitle.Length > 100 Then
      ErrorMessage = "ExpanderTitle can have maximum 100 characters"
      CheckData = False
      Exit Function
    End If
    If Me.ExpandeEncode.Length > 50 Then
      ErrorMessage = "ExpandeEncode can have maximum 50 characters"
      CheckData = False
      Exit Function
    End If
    CheckData = True
End Function


Public Property RssFeedItemID() As Long
  Get
    RssFeedItemID = _RssFeedItemID
  End Get
  Set(ByVal Value As Long)
    _RssFeedItemID = Value
  End Set
End Property
Public Property RssFeedRootID() As Long
  Get
    RssFeedRootID = _RssFeedRootID
  End Get
  Set(ByVal Value As Long)
    _RssFeedRootID = Value
  End Set
End Property
Public Property Read() As Boolean
  Get
    Read = _Read
  End Get
  Set(ByVal Value As Boolean)
    _Read = Value
  End Set
End Property
Public Property title() As String
  Get
    ' In VB a string compares equal to Nothing when it is either Nothing or "", so the getter
    ' always returns a non-null string.
    If _title = Nothing Then
        _title = ""
    End If
    title = _title
  End Get
  Set(ByVal Value As String)
    _title = Value
  End Set
End Property
Public Property link() As String
  Get
    If _link = Nothing Then
        _link = ""
    End If
    link = _link
  End Get
  Set(ByVal Value As String)
    _link = Value
  End Set
End Property
Public Property description() As String
  Get
    If _description = Nothing Then
        _description = ""
    End If
    description = _description
  End Get
  Set(ByVal Value As String)
    _description = Value
  End Set
End Property
Public Property author() As String
  Get
    If _author = Nothing Then
        _author = ""
    End If
    author = _author
  End Get
  Set(ByVal Value As String)
    _author = Value
  End Set
End Property
Public Property category() As String
  Get
    If _category = Nothing Then
        _category = ""
    End If
    category = _category
  End Get
  Set(ByVal Value As String)
    _category = Value
  End Set
End Property
Public Property enclosure() As String
  Get
    If _enclosure = Nothing Then
        _enclosure = ""
    End If
    enclosure = _enclosure
  End Get
  Set(ByVal Value As String)
    _enclosure = Value
  End Set
End Property
Public Property guid() As String
  Get
    If _guid = Nothing Then
        _guid = ""
    End If
    guid = _guid
  End Get
  Set(ByVal Value As String)
    _guid = Value
  End Set
End Property
Public Property pubDate() As String
  Get
    If _pubDate = Nothing Then
        _pubDate = ""
    End If
    pubDate = _pubDate
  End Get
  Set(ByVal Value As String)
    _pubDate = Value
  End Set
End Property
Public Property source() As String
  Get
    If _source = Nothing Then
        _source = ""
    End If
    source = _source
  End Get
  Set(ByVal Value As String)
    _source = Value
  End Set
End Property
Public Property exists() As Boolean
  Get
    exists = _exists
  End Get
  Set(ByVal Value As Boolean)
    _exists = Value
  End Set
End Property
Public Property CvDate() As Date
  Get
    CvDate = _CvDate
  End Get
  Set(ByVal Value As Date)
    _CvDate = Value
  End Set
End Property
Public Property CVTime() As Date
  Get
    CVTime = _CVTime
  End Get
  Set(ByVal Value As Date)
    _CVTime = Value
  End Set
End Property
Public Property Speak() As Boolean
  Get
    Speak = _Speak
  End Get
  Set(ByVal Value As Boolean)
    _Speak = Value
  End Set
End Property
Public Property Sequence() As Long
  Get
    Sequence = _Sequence
  End Get
  Set(ByVal Value As Long)
    _Sequence = Value
  End Set
End Property
Public Property RssFeedID() As System.Guid
  Get
    RssFeedID = _RssFeedID
  End Get
  Set(ByVal Value As System.Guid)
    _RssFeedID = Value
  End Set
End Property
Public Property FontColor() As String
  Get
    If _FontColor = Nothing Then
        _FontColor = ""
    End If
    FontColor = _FontColor
  End Get
  Set(ByVal Value As String)
    _FontColor = Value
  End Set
End Property
Public Property FontSizeText() As Long
  Get
    FontSizeText = _FontSizeText
  End Get
  Set(ByVal Value As Long)
    _FontSizeText = Value
  End Set
End Property
Public Property ItemBorder() As Long
  Get
    ItemBorder = _ItemBorder
  End Get
  Set(ByVal Value As Long)
    _ItemBorder = Value
  End Set
End Property
Public Property ItemBorderColor() As String
  Get
    If _ItemBorderColor = Nothing Then
        _ItemBorderColor = ""
    End If
    ItemBorderColor = _ItemBorderColor
  End Get
  Set(ByVal Value As String)
    _ItemBorderColor = Value
  End Set
End Property
Public Property ItemBorderBackground() As String
  Get
    If _ItemBorderBackground = Nothing Then
        _ItemBorderBackground = ""
    End If
    ItemBorderBackground = _ItemBorderBackground
  End Get
  Set(ByVal Value As String)
    _ItemBorderBackground = Value
  End Set
End Property
Public Property TargetLink() As String
  Get
    If _TargetLink = Nothing Then
        _TargetLink = ""
    End If
    TargetLink = _TargetLink
  End Get
  Set(ByVal Value As String)
    _TargetLink = Value
  End Set
End Property
Public Property ItemImage() As String
  Get
    If _ItemImage = Nothing Then
        _ItemImage = ""
    End If
    ItemImage = _ItemImage
  End Get
  Set(ByVal Value As String)
    _ItemImage = Value
  End Set
End Property
Public Property ImageSource() As String
  Get
    If _ImageSource = Nothing Then
        _ImageSource = ""
    End If
    ImageSource = _ImageSource
  End Get
  Set(ByVal Value As String)
    _ImageSource = Value
  End Set
End Property
Public Property FillUniform() As Boolean
  Get
    FillUniform = _FillUniform
  End Get
  Set(ByVal Value As Boolean)
    _FillUniform = Value
  End Set
End Property
Public Property ExpanderFeedUrl() As String
  Get
    If _ExpanderFeedUrl = Nothing Then
        _ExpanderFeedUrl = ""
    End If
    ExpanderFeedUrl = _ExpanderFeedUrl
  End Get
  Set(ByVal Value As String)
    _ExpanderFeedUrl = Value
  End Set
End Property
Public Property ExpanderTitle() As String
  Get
    If _ExpanderTitle = Nothing Then
        _ExpanderTitle = ""
    End If
    ExpanderTitle = _ExpanderTitle
  End Get
  Set(ByVal Value As String)
    _ExpanderTitle = Value
  End Set
End Property
Public Property ExpanderExpanded() As Boolean
  Get
    ExpanderExpanded = _ExpanderExpanded
  End Get
  Set(ByVal Value As Boolean)
    _ExpanderExpanded = Value
  End Set
End Property
Public Property ExpanderWebService() As Boolean
  Get
    ExpanderWebService = _ExpanderWebService
  End Get
  Set(ByVal Value As Boolean)
    _ExpanderWebService = Value
  End Set
End Property
Public Property ExpandeEncode() As String
  Get
    If _ExpandeEncode = Nothing Then
        _ExpandeEncode = ""
    End If
    ExpandeEncode = _ExpandeEncode
  End Get
  Set(ByVal Value As String)
    _ExpandeEncode = Value
  End Set
End Property
Public Property ReadInvisible() As Boolean
  Get
    ReadInvisible = _ReadInvisible
  End Get
  Set(ByVal Value As Boolean)
    _ReadInvisible = Value
  End Set
End Property
Public Property Keep() As Boolean
  Get
    Keep = _Keep
  End Get
  Set(ByVal Value As Boolean)
    _Keep = Value
  End Set
End Property
Public Property ItemVisible() As Boolean
  Get
    ItemVisible = _ItemVisible
  End Get
  Set(ByVal Value As Boolean)
    _ItemVisible = Value
  End Set
End Property
Public Property comments() As String
  Get
    If _comments = Nothing Then
        _comments = ""
    End If
    comments = _comments
  End Get
  Set(ByVal Value As String)
    _comments = Value
  End Set
End Property
Public Function BeforeUpdate() As Boolean
  BeforeUpdate = True
End Function

''' <summary>
''' Removes every row of RssFeedItem, without any filter, and returns True when the statement runs.
''' </summary>
Public Function DeleteAll() As Boolean
Dim SqlDelete As String
Dim sqlCmd As OleDb.OleDbCommand

  Try
    
    
    OpenConnection()
    
    SqlDelete = "Delete From RssFeedItem " 

    
    Dim sqlDeleteString As String = SqlDelete
    sqlCmd = New OleDb.OleDbCommand(sqlDeleteString, SqlConnection)
    
    sqlCmd.ExecuteNonQuery()
    
    DeleteAll = True
  Catch SqlException As OleDb.OleDbException
    DeleteAll = False
    ErrorMessage = SqlException.Message
  End Try
  Closeconnection()

End Function

''' <summary>
''' Deletes only the row whose key equals the current RssFeedItemID. A key with no matching row
''' still returns True.
''' </summary>
Public Function Delete() As Boolean
Dim SqlDelete As String
Dim sqlCmd As OleDb.OleDbCommand

  Try
    
    
    OpenConnection()
    
    SqlDelete = "Delete From RssFeedItem Where "
If ClsGlobal.IsSqlServer = False Then
    SqlDelete = SqlDelete & " RssFeedItemID = @RssFeedItemID"
Else
    SqlDelete = SqlDelete & " RssFeedItemID = ?"
End If

    
    Dim sqlDeleteString As String = SqlDelete
    sqlCmd = New OleDb.OleDbCommand(sqlDeleteString, SqlConnection)
    ' Bound as Double, the same way Fetch binds the key.
    sqlCmd.Parameters.Add(New OleDb.OleDbParameter("RssFeedItemID", OleDb.OleDbType.Double, 0, "RssFeedItemID"))
sqlCmd.Parameters("RssFeedItemID").Value = Me.RssFeedItemID
    
    sqlCmd.ExecuteNonQuery()
    
    Delete = True
  Catch SqlException As OleDb.OleDbException
    Delete = False
    ErrorMessage = SqlException.Message
  End Try
  Closeconnection()
End Function

''' <summary>
''' Reads the identity the last insert on this connection created. Without one the value is
''' DBNull, CInt then throws, and the bare Catch leaves the result at 0.
''' </summary>
Private Function GetNewId() As Long
	Try
		OpenConnection()
		Dim sqlCmd As New OleDb.OleDbCommand
        sqlCmd.Connection = SqlConnection
		sqlCmd.CommandType = CommandType.Text
        Dim SqlClause As String
        ' @@IDENTITY belongs to the connection, so this must run on the connection that performed
        ' the insert. OpenConnection keeps it because it is still open.
        SqlClause = "Select @@IDENTITY as MaxID"
        sqlCmd = New OleDb.OleDbCommand(SqlClause, SqlConnection)
        Dim Cmd As OleDb.OleDbDataAdapter
        Cmd = New OleDb.OleDbDataAdapter(sqlCmd)
        Dim ds1 As New DataSet
        Cmd.Fill(ds1)
        If ds1.Tables.Count > 0 Then
            Dim dv As DataView
            dv = ds1.Tables(0).DefaultView
            If dv.Count = 1 Then
                GetNewId = CInt(dv(0)("MaxID"))
            Else
                GetNewId = 0
            End If
        End If

	Catch
	End Try

	' Outside the Try, so it runs even when the lookup throws. In forced mode it closes the
	' connection that AddNew used.
	Closeconnection()
End Function
''' <summary>
''' Returns the first row in the cached view's current order. When the view is empty, it seeds
''' defaults and inserts a new row instead. The cache is not refreshed here, so it reflects the last
''' GetListRssFeedItem call and any Sort that GetNewSequence applied.
''' </summary>
Public Function FetchFirst() As Boolean
If Me.DvwRssFeedItem.Count = 0 Then
    GetDefaulValues()
    FetchFirst = AddNew()
Else
    ' Passes the key through CInt, which limits it to the Int32 range.
    FetchFirst = Fetch(CInt(Me.DvwRssFeedItem(0)("RssFeedItemID")))
End If
End Function

''' <summary>
''' These values apply after every Clear. They also serve as the starting values for the row
''' FetchFirst inserts when the table is empty.
''' </summary>
Public Sub GetDefaulValues()
 Sequence = CInt(0)
 FontSizeText = CInt(0)
 ItemBorder = CInt(0)
 ItemVisible = True
 End Sub

''' <summary>
''' Resets every property, then applies GetDefaulValues. As a result, ItemVisible ends up True, not
''' the False assigned here. Fetch depends on this reset so that columns holding NULL come back
''' empty.
''' </summary>
Public Sub Clear()

    RssFeedItemID = 0
    RssFeedRootID = 0
    Read = False
    title = ""
    link = ""
    description = ""
    author = ""
    category = ""
    enclosure = ""
    guid = ""
    pubDate = ""
    source = ""
    exists = False
    CvDate = Nothing
    CVTime = Nothing
    Speak = False
    Sequence = 0
    RssFeedID = Nothing
    FontColor = ""
    FontSizeText = 0
    ItemBorder = 0
    ItemBorderColor = ""
    ItemBorderBackground = ""
    TargetLink = ""
    ItemImage = ""
    ImageSource = ""
    FillUniform = False
    ExpanderFeedUrl = ""
    ExpanderTitle = ""
    ExpanderExpanded = False
    ExpanderWebService = False
    ExpandeEncode = ""
    ReadInvisible = False
    Keep = False
    ItemVisible = False
    comments = ""
    GetDefaulValues()
End Sub
Public Sub SaveAll()
End Sub

''' <summary>
''' Reloads the cache using the current SqlSpecial and no criteria.
''' </summary>
Public Sub ResetList()
    GlDataView = GetListRssFeedItem()
End Sub
''' <summary>
''' Loads the list on first read and returns the cached view after that. Assignments are never
''' stored: the setter only shows a message box.
''' </summary>
Public Property DvwRssFeedItem() As DataView
    Get
        If GlDataView Is Nothing Then
            GlDataView = GetListRssFeedItem()
        End If
        Return GlDataView
    End Get
    Set(ByVal Value As DataView)
        MsgBox("Unexpected")
    End Set
End Property
''' <summary>
''' Returns one more than the highest Sequence in the unfiltered list. Sequences 1, 3 and 7 give 8,
''' and an empty list gives 1. Because no criteria are passed, the numbering runs across the whole
''' table, not per RssFeedRootID, unless SqlSpecial narrows it.
''' </summary>
Private Function GetNewSequence() As Long
    Try
    ' Refreshes GlDataView so that rows inserted since the last load take part in the maximum.
    ResetList()
    OpenConnection()
    ' If the reload produced no table, GlDataView is Nothing and this line throws. The Catch then
    ' shows the message, and the function returns 0.
    If Me.GlDataView.Count = 0 Then
        GetNewSequence = 1
        Exit Try
    End If
    
    ' This Sort stays on the shared cache. After AddNew, DvwRssFeedItem and FetchFirst see the
    ' rows ordered by Sequence.
    Me.GlDataView.Sort = "Sequence"
    ' With an ascending sort, the last row carries the largest value. CLng throws on a NULL there,
    ' which lands in the Catch and returns 0.
    GetNewSequence = CLng(Me.GlDataView(Me.GlDataView.Count - 1)("Sequence"))
    GetNewSequence += 1
    
    Catch ex As Exception
        ' Any failure is reported in a message box rather than through ErrorMessage. The result
        ' then stays 0, which AddNew stores as the new row's Sequence.
        MsgBox(ex.Message)
    End Try
    Me.Closeconnection()
End Function
Dim _noNewguid As Boolean

Public Property NoNewGuid() As Boolean
    Get
        Return _noNewguid
    End Get
    Set(ByVal Value As Boolean)
        _noNewguid = Value
    End Set
End Property
''' <summary>
''' Moves the highest-Sequence item of one root to position 1 and shifts the rest down. For root 5
''' holding sequences 1, 2 and 3, the bulk update gives 2, 3 and 4, and the item that had 3 is then
''' saved with 1, so the order becomes 1, 2, 3 again with the former last item first.
''' </summary>
Public Sub LastIsFirst(ByVal RootId As Long)
    ' This call also replaces GlDataView, so afterwards DvwRssFeedItem holds only this root's
    ' rows.
    Dim dv As DataView = GetListRssFeedItem(" RssfeedRootID = " & RootId.ToString)
    dv.Sort = "Sequence  DESC"
    If dv.Count > 0 Then
        ' The key is captured before the bulk update. The update does not change keys, so it still
        ' identifies the same item.
        Dim RssFeedItemId As Long = CLng(dv(0)("RssFeedItemID"))
        ' Runs through ClsGlobal.QueryNoView on this instance's connection string, outside this
        ' class's own connection handling. It shifts every item of the root, including the one
        ' about to become first.
        ClsGlobal.QueryNoView(" Update RssFeedItem set sequence = sequence + 1 where RssfeedRootID =" & RootId.ToString, Me.ConnectionStringDatabase)

        ' The return value is not checked. Fetch clears the properties first, so if the row is not
        ' found, Update writes a cleared record under that key.
        Me.Fetch(RssFeedItemId)
        ' Set after Fetch so that the loaded values are kept and only Sequence changes before the
        ' full-row Update.
        Me.Sequence = 1
        Me.Update()
    End If

End Sub
End Class
