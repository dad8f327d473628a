' Maps rows of the Website table to this object and back over OLE DB. Fetch fills the properties
' from the row with a given WebsiteID. AddNew and Update first check column lengths with CheckData
' and then write the properties as positional parameters. Delete and DeleteAll remove rows.
' GetListWebsite returns a joined list as a DataView, which DvwWebsite caches in GlDataView, and
' FetchFirst uses that list either to load the first row or to insert a new one when the table is
' empty. The database methods call OpenConnection first and Closeconnection at the end; both share
' SqlConnection and the _forcenew flag, which decides whether a connection is opened and closed
' per call or obtained from ClsGlobal and left open.
Imports System
Imports System.Data
Imports System.Data.SqlTypes
Imports Microsoft.Win32
Imports System.Data.OleDb
Imports CommonLib

Public Class ClsWebsite
	Public XmlFileName As String

	''' <summary>
	''' Cached result of the last GetListWebsite call. DvwWebsite reads it and reloads only when it
	''' is Nothing, and ResetList replaces it.
	''' </summary>
	Private GlDataView As DataView

	''' <summary>
	''' OpenConnection replaces this object on every call in non-forced mode, and in forced mode
	''' whenever it is not open. It is public, so callers see whichever connection the last call
	''' used.
	''' </summary>
	Public SqlConnection As New OleDb.OleDbConnection
	''' <summary>
	''' Set by CheckData and by the OleDbException handlers in Update, AddNew, Fetch, Delete and
	''' DeleteAll. None of them clears it on success, so read it only right after a False return.
	''' </summary>
	Public ErrorMessage As String

	Public TheConnectionString As String
    ''' <summary>
    ''' An empty value means OpenConnection resolves the string through
    ''' ClsGlobal.GetConnectionString(). In forced mode OpenConnection writes that resolved string
    ''' back here.
    ''' </summary>
    Private _ConnectionStringDatabase As String = ""
    Property ConnectionStringDatabase() As String
        Get
            Return _ConnectionStringDatabase
        End Get
        Set(ByVal value As String)
            _ConnectionStringDatabase = value
        End Set
    End Property
#Region "Constructors"
    ''' <summary>
    ''' When True, OpenConnection builds and opens its own connection, and Closeconnection closes it
    ''' again. When False, the connection comes from ClsGlobal.GetConnection and Closeconnection
    ''' leaves it alone. OpenConnection can also switch this on by itself.
    ''' </summary>
    Private _forcenew As Boolean

    ''' <summary>
    ''' Takes a connection string and the forced-connection flag. Passing fore = False does not
    ''' prevent OpenConnection from switching to forced mode later if the string names a tcp server.
    ''' </summary>
    Public Sub New(ByVal ConnectionString As String, ByVal fore As Boolean )
        _forcenew = fore
        _ConnectionStringDatabase = ConnectionString
	End Sub

	''' <summary>
	''' Sets only the connection string and leaves _forcenew False. OpenConnection still decides the
	''' mode from the string.
	''' </summary>
	Public Sub New(ByVal ConnectionString As String)
		_ConnectionStringDatabase = ConnectionString
	End Sub

	''' <summary>
	''' Leaves the connection string empty, so every call resolves it through ClsGlobal.
	''' </summary>
	Public Sub New()
	End Sub
#End Region

    ''' <summary>
    ''' Returns True when the Website table has at least one row. It reads only the first WebsiteID
    ''' rather than counting rows.
    ''' </summary>
    Public Function HasItems() As Boolean
        Try
            OpenConnection()
            Dim SqlCommand As New OleDb.OleDbCommand
            SqlCommand.Connection = SqlConnection
            SqlCommand.CommandType = CommandType.Text
            SqlCommand.CommandText = "Select Top 1 WebsiteID from Website" 
	
			Dim myAdapter As New OleDb.OleDbDataAdapter(SqlCommand)
			Dim myData As New DataSet
			Dim myView As DataView
			myAdapter.Fill(myData)
			' If the fill produced no table, execution leaves the Try without a Return and the
			' function yields its default, False.
			If myData.Tables.Count > 0 Then
				myView = myData.Tables(0).DefaultView
                If myView.Count > 0 Then
                    Return True
                Else
                    Return False
                End If
            End If
        Catch
            Return False
        Finally
            Closeconnection()
        End Try
	End Function
    ''' <summary>
    ''' When not empty, this text replaces the whole default SELECT in GetListWebsite. Criteria is
    ''' still appended after it.
    ''' </summary>
    Private _SqlSpecial As String = ""
	Property SqlSpecial() As String
		Get
			Return _SqlSpecial
		End Get
		Set(ByVal value As String)
            _SqlSpecial = value
        End Set
    End Property

    ''' <summary>
    ''' Builds the list query and runs it, then both caches the resulting view in GlDataView and
    ''' returns it. Criteria is raw SQL appended after " Where ". For example, Criteria
    ''' "Website.Title = 'A'" produces "... left join Translations on ... Where Website.Title =
    ''' 'A'".
    ''' </summary>
    Public Function GetListWebsite(Optional ByVal Criteria As String = "") As DataView
        OpenConnection()
        Dim SqlCommand As New OleDb.OleDbCommand
        Dim myView As DataView = Nothing
        SqlCommand.Connection = SqlConnection
        SqlCommand.CommandType = CommandType.Text
        Dim SqlText As String
		' Both joins are left joins, so websites with no matching group or translation still
		' appear; the joined names are exposed as GroupsGroupName and TranslationsName. The
		' parentheses around the first join are the nesting that Access/Jet SQL requires when
		' chaining joins.
		If (SqlSpecial = "") Then
			SqlText = "Select  Website.* "
			SqlText += ", Groups.GroupName as GroupsGroupName "
			SqlText += ", Translations.Name as TranslationsName "
			SqlText += " From ( Website "
			SqlText += " left join  Groups on Website.GroupID = Groups.GroupId "
			SqlText += ") "
			SqlText += " left join  Translations on Website.TranslationsID = Translations.TranslationsID "
		Else
            SqlText = SqlSpecial
		End If
		If (Criteria <> "") Then
			SqlText += " Where " + Criteria
		End If
		' This comparison runs after OpenConnection. In forced mode OpenConnection may already
		' have filled an empty ConnectionStringDatabase, which changes whether the text is passed
		' to ClsGlobal.AdaptSql.
		If ConnectionStringDatabase = ClsGlobal.ConnectionDatabase Then
            SqlCommand.CommandText = SqlText
        Else
            SqlCommand.CommandText = ClsGlobal.AdaptSql(SqlText)
        End If
		
		Dim myAdapter As New OleDb.OleDbDataAdapter(SqlCommand)
		Dim myData As New DataSet
		' Unlike the other methods, a failed fill is not turned into False. The connection is
		' closed and the exception is rethrown to the caller.
		Try
			myAdapter.Fill(myData)
		Catch
			Closeconnection()
			Throw
		End Try
		' With no result table, myView stays Nothing. GlDataView then becomes Nothing too, so the
		' next DvwWebsite read queries again.
		If myData.Tables.Count > 0 Then
			myView = myData.Tables(0).DefaultView
		End If
		GlDataView = myView
        Dim ReturnValue As DataView = myView
        Closeconnection()
        Return ReturnValue
    End Function
    ''' <summary>
    ''' Closes only in forced mode, and only when the connection is open. In non-forced mode it does
    ''' nothing, and the connection from ClsGlobal.GetConnection stays as it is. The function
    ''' returns no value.
    ''' </summary>
    Public Function Closeconnection()
        If _forcenew AndAlso sqlconnection.State = ConnectionState.Open Then
            sqlconnection.Close()
        End If

    End Function
    ''' <summary>
    ''' Picks the connection for the next command. It first resolves the string, using
    ''' ConnectionStringDatabase or else the ClsGlobal default. It then chooses forced or shared
    ''' mode and sets SqlConnection.
    ''' </summary>
    Private Sub OpenConnection()
        Dim ConnectionStringLoc As String
        If ConnectionStringDatabase = "" Then
            ConnectionStringLoc = ClsGlobal.GetConnectionString()
        Else
            ConnectionStringLoc = ConnectionStringDatabase
        End If

        ' Both sides are upper-cased, so the match ignores case. For example, "server=Tcp:..."
        ' anywhere in the string forces a private connection. Once set, _forcenew stays True for
        ' the life of this object.
        If InStr(1, ConnectionStringLoc.ToUpper, "Server=tcp".ToUpper) <> 0 Then
            _forcenew = True
        End If

        If _forcenew = True Then
            ' An already open forced connection is reused as is. A new one is created only when
            ' the current one is closed.
            If SqlConnection.State <> ConnectionState.Open Then
                SqlConnection = New OleDb.OleDbConnection
                ' Stores the resolved default so later calls, and the ConnectionDatabase
                ' comparison in GetListWebsite, see a non-empty string.
                If ConnectionStringDatabase = "" Then
                    ConnectionStringDatabase = ClsGlobal.GetConnectionString()
                End If
                SqlConnection.ConnectionString = ConnectionStringDatabase
                SqlConnection.Open()
            End If
        Else
            ' Shared mode: the connection object comes from ClsGlobal.GetConnection, either for
            ' this object's string or, when that string is empty, for the default.
            If (ConnectionStringDatabase <> "") Then
                SqlConnection = ClsGlobal.GetConnection(ConnectionStringDatabase)
            Else
                SqlConnection = ClsGlobal.GetConnection()
            End If
        End If
    End Sub
    '''<summary>
    '''Update Record in the database
    '''</summary>	
    Public Function Update() As Boolean
        ' Writes every property to the row whose WebsiteID matches, in this order: CheckData
        ' rejects over-long strings before any database work, then the DefaultRestore hook runs,
        ' then the statement is built and run. It returns False with ErrorMessage set if the check
        ' or the command fails.
        Dim ReturnValue As Boolean
        If CheckData() = False Then
            Return False
        End If
        DefaultRestore()

        Try
            Dim myCryptoCore As New CryptoCore
            OpenConnection()
            Dim SqlText As String
            SqlText = "Update Website Set"
            ' The two branches differ only in placeholder style, named @ markers or ?. OLE DB
            ' binds parameters by position, so the order of the Parameters.Add calls below must
            ' match the order of the SET list, with WebsiteID last for the WHERE clause.
            If ClsGlobal.IsSqlServer = False Then
                SqlText += "[Title] = @Title,"
                SqlText += "[GroupID] = @GroupID,"
                SqlText += "[HtmlPage] = @HtmlPage,"
                SqlText += "[ConfigurationXML] = @ConfigurationXML,"
                SqlText += "[UrlWebsite] = @UrlWebsite,"
                SqlText += "[StartPage] = @StartPage,"
                SqlText += "[WidthMenu] = @WidthMenu,"
                SqlText += "[ClickRegistration] = @ClickRegistration,"
                SqlText += "[Database] = @Database,"
                SqlText += "[FitToPage] = @FitToPage,"
                SqlText += "[TranslationsID] = @TranslationsID,"
                SqlText += "[TopBackGround] = @TopBackGround,"
                SqlText += "[TopForeGround] = @TopForeGround,"
                SqlText += "[FrameBackground] = @FrameBackground,"
                SqlText += "[PathSilverLight] = @PathSilverLight,"
                SqlText += "[BorderRssFeedColor] = @BorderRssFeedColor,"
                SqlText += "[StartPicturue] = @StartPicturue,"
                SqlText += "[StartPicturueUrl] = @StartPicturueUrl"
            Else
                SqlText += "[Title] = ?,"
                SqlText += "[GroupID] = ?,"
                SqlText += "[HtmlPage] = ?,"
                SqlText += "[ConfigurationXML] = ?,"
                SqlText += "[UrlWebsite] = ?,"
                SqlText += "[StartPage] = ?,"
                SqlText += "[WidthMenu] = ?,"
                SqlText += "[ClickRegistration] = ?,"
                SqlText += "[Database] = ?,"
                SqlText += "[FitToPage] = ?,"
                SqlText += "[TranslationsID] = ?,"
                SqlText += "[TopBackGround] = ?,"
                SqlText += "[TopForeGround] = ?,"
                SqlText += "[FrameBackground] = ?,"
                SqlText += "[PathSilverLight] = ?,"
                SqlText += "[BorderRssFeedColor] = ?,"
                SqlText += "[StartPicturue] = ?,"
                SqlText += "[StartPicturueUrl] = ?"
            End If

            If ClsGlobal.IsSqlServer = False Then
                SqlText += " Where [WebsiteID] = @WebsiteID"
            Else
                SqlText += " Where [WebsiteID] = ?"
            End If

            ' Each string parameter's Size matches the limit that CheckData enforces for the same
            ' property.
            Dim SqlCommand As New OleDbCommand(SqlText, SqlConnection)
            SqlCommand.Parameters.Add(New OleDbParameter("Title", OleDbType.VarWChar))
            SqlCommand.Parameters("Title").Size = 100
            ' An empty string is stored as NULL. Fetch leaves a NULL column at the "" set by
            ' Clear, so "" round-trips to "".
            If (Title <> "") Then
                SqlCommand.Parameters("Title").Value = Title            
            Else
                SqlCommand.Parameters("Title").Value = DBNull.Value
            End If
            ' Guid and Boolean properties are written as they are, with no empty-to-NULL mapping
            ' like the strings have.
            SqlCommand.Parameters.Add(New OleDbParameter("GroupID", OleDbType.Guid, 8, "GroupID"))
            SqlCommand.Parameters("GroupID").Value = GroupID
            SqlCommand.Parameters.Add(New OleDbParameter("HtmlPage", OleDbType.VarWChar))
            SqlCommand.Parameters("HtmlPage").Size = 100
            If (HtmlPage <> "") Then
                SqlCommand.Parameters("HtmlPage").Value = HtmlPage            
            Else
                SqlCommand.Parameters("HtmlPage").Value = DBNull.Value
            End If
            SqlCommand.Parameters.Add(New OleDbParameter("ConfigurationXML", OleDbType.VarWChar))
            SqlCommand.Parameters("ConfigurationXML").Size = 50
            If (ConfigurationXML <> "") Then
                SqlCommand.Parameters("ConfigurationXML").Value = ConfigurationXML            
            Else
                SqlCommand.Parameters("ConfigurationXML").Value = DBNull.Value
            End If
            SqlCommand.Parameters.Add(New OleDbParameter("UrlWebsite", OleDbType.VarWChar))
            SqlCommand.Parameters("UrlWebsite").Size = 250
            If (UrlWebsite <> "") Then
                SqlCommand.Parameters("UrlWebsite").Value = UrlWebsite            
            Else
                SqlCommand.Parameters("UrlWebsite").Value = DBNull.Value

            End If
            SqlCommand.Parameters.Add(New OleDbParameter("StartPage", OleDbType.VarWChar))
            SqlCommand.Parameters("StartPage").Size = 250
            If (StartPage <> "") Then
                SqlCommand.Parameters("StartPage").Value = StartPage            
            Else
                SqlCommand.Parameters("StartPage").Value = DBNull.Value
            End If
            SqlCommand.Parameters.Add(New OleDbParameter("WidthMenu", OleDbType.VarWChar))
            SqlCommand.Parameters("WidthMenu").Size = 50
            If (WidthMenu <> "") Then
                SqlCommand.Parameters("WidthMenu").Value = WidthMenu            
            Else
                SqlCommand.Parameters("WidthMenu").Value = DBNull.Value
            End If
            SqlCommand.Parameters.Add(New OleDbParameter("ClickRegistration", OleDbType.Boolean))
            SqlCommand.Parameters("ClickRegistration").Value = ClickRegistration
            SqlCommand.Parameters.Add(New OleDbParameter("Database", OleDbType.VarWChar))
            SqlCommand.Parameters("Database").Size = 250
            If (Database <> "") Then
                SqlCommand.Parameters("Database").Value = Database            
            Else
                SqlCommand.Parameters("Database").Value = DBNull.Value
            End If
            SqlCommand.Parameters.Add(New OleDbParameter("FitToPage", OleDbType.Boolean))
            SqlCommand.Parameters("FitToPage").Value = FitToPage
            SqlCommand.Parameters.Add(New OleDbParameter("TranslationsID", OleDbType.Guid, 8, "TranslationsID"))
            SqlCommand.Parameters("TranslationsID").Value = TranslationsID
            SqlCommand.Parameters.Add(New OleDbParameter("TopBackGround", OleDbType.VarWChar))
            SqlCommand.Parameters("TopBackGround").Size = 50
            If (TopBackGround <> "") Then
                SqlCommand.Parameters("TopBackGround").Value = TopBackGround            
            Else
                SqlCommand.Parameters("TopBackGround").Value = DBNull.Value
            End If
            SqlCommand.Parameters.Add(New OleDbParameter("TopForeGround", OleDbType.VarWChar))
            SqlCommand.Parameters("TopForeGround").Size = 50
            If (TopForeGround <> "") Then
                SqlCommand.Parameters("TopForeGround").Value = TopForeGround            
            Else
                SqlCommand.Parameters("TopForeGround").Value = DBNull.Value
            End If
            SqlCommand.Parameters.Add(New OleDbParameter("FrameBackground", OleDbType.VarWChar))
            SqlCommand.Parameters("FrameBackground").Size = 50
            If (FrameBackground <> "") Then
                SqlCommand.Parameters("FrameBackground").Value = FrameBackground            
            Else
                SqlCommand.Parameters("FrameBackground").Value = DBNull.Value
            End If
            SqlCommand.Parameters.Add(New OleDbParameter("PathSilverLight", OleDbType.VarWChar))
            SqlCommand.Parameters("PathSilverLight").Size = 50
            If (PathSilverLight <> "") Then
                SqlCommand.Parameters("PathSilverLight").Value = PathSilverLight            
            Else
                SqlCommand.Parameters("PathSilverLight").Value = DBNull.Value
            End If
            SqlCommand.Parameters.Add(New OleDbParameter("BorderRssFeedColor", OleDbType.VarWChar))
            SqlCommand.Parameters("BorderRssFeedColor").Size = 50
            If (BorderRssFeedColor <> "") Then
                SqlCommand.Parameters("BorderRssFeedColor").Value = BorderRssFeedColor            
            Else
                SqlCommand.Parameters("BorderRssFeedColor").Value = DBNull.Value
            End If
            SqlCommand.Parameters.Add(New OleDbParameter("StartPicturue", OleDbType.VarWChar))
            SqlCommand.Parameters("StartPicturue").Size = 250
            If (StartPicturue <> "") Then
                SqlCommand.Parameters("StartPicturue").Value = StartPicturue            
            Else
                SqlCommand.Parameters("StartPicturue").Value = DBNull.Value
            End If
            SqlCommand.Parameters.Add(New OleDbParameter("StartPicturueUrl", OleDbType.VarWChar))
            SqlCommand.Parameters("StartPicturueUrl").Size = 250
            If (StartPicturueUrl <> "") Then
                SqlCommand.Parameters("StartPicturueUrl").Value = StartPicturueUrl            
            Else
                SqlCommand.Parameters("StartPicturueUrl").Value = DBNull.Value
            End If
            ' Added last because it fills the final ? in the WHERE clause.
            SqlCommand.Parameters.Add(New OleDbParameter("WebsiteID", OleDbType.Guid, 8, "WebsiteID"))
            SqlCommand.Parameters("WebsiteID").Value = WebsiteID

            ' The affected-row count is ignored. An update for a WebsiteID with no matching row
            ' still returns True.
            SqlCommand.ExecuteNonQuery()

            ReturnValue = True
        Catch SqlException As OleDbException
            ReturnValue = False
            ErrorMessage = SqlException.Message
        End Try
        Closeconnection()
        Return ReturnValue
    End Function

    '''<summary>
    '''Insert Record in the database
    '''</summary>
    Public Function AddNew() As Boolean
        ' Inserts the current properties as a new Website row. Like Update, it runs CheckData and
        ' DefaultRestore first and returns False with ErrorMessage set on failure. WebsiteID is
        ' either generated here or taken as is, depending on NoNewGuid.
        Dim ReturnValue As Boolean
        If CheckData() = False Then
            Return False
        End If

        DefaultRestore()
        Dim myCryptoCore As New CryptoCore
        OpenConnection()

        Dim SqlText As String
        ' The column order here fixes the parameter order below. WebsiteID is first in both,
        ' because the ? markers bind by position.
        SqlText = "Insert Into Website (" _
            & "  [WebsiteID]" _
            & ",  [Title]" _
            & ",  [GroupID]" _
            & ",  [HtmlPage]" _
            & ",  [ConfigurationXML]" _
            & ",  [UrlWebsite]" _
            & ",  [StartPage]" _
            & ",  [WidthMenu]" _
            & ",  [ClickRegistration]" _
            & ",  [Database]" _
            & ",  [FitToPage]" _
            & ",  [TranslationsID]" _
            & ",  [TopBackGround]" _
            & ",  [TopForeGround]" _
            & ",  [FrameBackground]" _
            & ",  [PathSilverLight]" _
            & ",  [BorderRssFeedColor]" _
            & ",  [StartPicturue]" _
            & ",  [StartPicturueUrl])"
        If ClsGlobal.IsSqlServer = False Then
            SqlText += "Values (" _
            & " @WebsiteID" _
            & " , " _
            & " @Title" _
            & " , " _
            & " @GroupID" _
            & " , " _
            & " @HtmlPage" _
            & " , " _
            & " @ConfigurationXML" _
            & " , " _
            & " @UrlWebsite" _
            & " , " _
            & " @StartPage" _
            & " , " _
            & " @WidthMenu" _
            & " , " _
            & " @ClickRegistration" _
            & " , " _
            & " @Database" _
            & " , " _
            & " @FitToPage" _
            & " , " _
            & " @TranslationsID" _
            & " , " _
            & " @TopBackGround" _
            & " , " _
            & " @TopForeGround" _
            & " , " _
            & " @FrameBackground" _
            & " , " _
            & " @PathSilverLight" _
            & " , " _
            & " @BorderRssFeedColor" _
            & " , " _
            & " @StartPicturue" _
            & " , " _
            & " @StartPicturueUrl" _
            & " )"
        Else
            SqlText += "Values (" & _
            " ?" & _
            ", " & _
            " ?" & _
            ", " & _
            " ?" & _
            ", " & _
            " ?" & _
            ", " & _
            " ?" & _
            ", " & _
            " ?" & _
            ", " & _
            " ?" & _
            ", " & _
            " ?" & _
            ", " & _
            " ?" & _
            ", " & _
            " ?" & _
            ", " & _
            " ?" & _
            ", " & _
            " ?" & _
            ", " & _
            " ?" & _
            ", " & _
            " ?" & _
            ", " & _
            " ?" & _
            ", " & _
            " ?" & _
            ", " & _
            " ?" & _
            ", " & _
            " ?" & _
            ", " & _
            " ?" & _
            ")"
        End If
        Dim SqlCommand As New OleDbCommand(SqlText, SqlConnection)
        SqlCommand.Parameters.Add(New OleDbParameter("WebsiteID", OleDbType.Guid, 8, "WebsiteID"))
        ' With NoNewGuid set, the caller's WebsiteID is inserted unchanged. Otherwise a fresh Guid
        ' is generated.
        If (NoNewGuid) Then
            SqlCommand.Parameters("WebsiteID").Value = WebsiteID
        Else
            Dim myWebsiteID As Guid = Guid.NewGuid()
            SqlCommand.Parameters("WebsiteID").Value = myWebsiteID
            ' The new id is copied to the property before the insert runs. It therefore stays
            ' there even when ExecuteNonQuery fails, and after success the object identifies the
            ' inserted row.
            WebsiteID = myWebsiteID
        End If
        SqlCommand.Parameters.Add(New OleDbParameter("Title", OleDbType.VarWChar))
        SqlCommand.Parameters("Title").Size = 100
        If (Title <> "") Then
            SqlCommand.Parameters("Title").Value = Title        
        Else
            SqlCommand.Parameters("Title").Value = DBNull.Value
        End If
        SqlCommand.Parameters.Add(New OleDbParameter("GroupID", OleDbType.Guid, 8, "GroupID"))
        SqlCommand.Parameters("GroupID").Value = GroupID
        SqlCommand.Parameters.Add(New OleDbParameter("HtmlPage", OleDbType.VarWChar))
        SqlCommand.Parameters("HtmlPage").Size = 100
        If (HtmlPage <> "") Then
            SqlCommand.Parameters("HtmlPage").Value = HtmlPage        
        Else
            SqlCommand.Parameters("HtmlPage").Value = DBNull.Value
        End If
        SqlCommand.Parameters.Add(New OleDbParameter("ConfigurationXML", OleDbType.VarWChar))
        SqlCommand.Parameters("ConfigurationXML").Size = 50
        If (ConfigurationXML <> "") Then
            SqlCommand.Parameters("ConfigurationXML").Value = ConfigurationXML        
        Else
            SqlCommand.Parameters("ConfigurationXML").Value = DBNull.Value
        End If
        SqlCommand.Parameters.Add(New OleDbParameter("UrlWebsite", OleDbType.VarWChar))
        SqlCommand.Parameters("UrlWebsite").Size = 250
        If (UrlWebsite <> "") Then
            SqlCommand.Parameters("UrlWebsite").Value = UrlWebsite        
        Else
            SqlCommand.Parameters("UrlWebsite").Value = DBNull.Value
        End If
        SqlCommand.Parameters.Add(New OleDbParameter("StartPage", OleDbType.VarWChar))
        SqlCommand.Parameters("StartPage").Size = 250
        If (StartPage <> "") Then
            SqlCommand.Parameters("StartPage").Value = StartPage        
        Else
            SqlCommand.Parameters("StartPage").Value = DBNull.Value
        End If
        SqlCommand.Parameters.Add(New OleDbParameter("WidthMenu", OleDbType.VarWChar))
        SqlCommand.Parameters("WidthMenu").Size = 50
        If (WidthMenu <> "") Then
            SqlCommand.Parameters("WidthMenu").Value = WidthMenu        
        Else
            SqlCommand.Parameters("WidthMenu").Value = DBNull.Value
        End If
        SqlCommand.Parameters.Add(New OleDbParameter("ClickRegistration", OleDbType.Boolean))
        SqlCommand.Parameters("ClickRegistration").Value = ClickRegistration
        SqlCommand.Parameters.Add(New OleDbParameter("Database", OleDbType.VarWChar))
        SqlCommand.Parameters("Database").Size = 250
        If (Database <> "") Then
            SqlCommand.Parameters("Database").Value = Database        
        Else
            SqlCommand.Parameters("Database").Value = DBNull.Value
        End If
        SqlCommand.Parameters.Add(New OleDbParameter("FitToPage", OleDbType.Boolean))
        SqlCommand.Parameters("FitToPage").Value = FitToPage
        SqlCommand.Parameters.Add(New OleDbParameter("TranslationsID", OleDbType.Guid, 8, "TranslationsID"))
        SqlCommand.Parameters("TranslationsID").Value = TranslationsID
        SqlCommand.Parameters.Add(New OleDbParameter("TopBackGround", OleDbType.VarWChar))
        SqlCommand.Parameters("TopBackGround").Size = 50
        If (TopBackGround <> "") Then
            SqlCommand.Parameters("TopBackGround").Value = TopBackGround        
        Else
            SqlCommand.Parameters("TopBackGround").Value = DBNull.Value
        End If
        SqlCommand.Parameters.Add(New OleDbParameter("TopForeGround", OleDbType.VarWChar))
        SqlCommand.Parameters("TopForeGround").Size = 50
        If (TopForeGround <> "") Then
            SqlCommand.Parameters("TopForeGround").Value = TopForeGround        
        Else
            SqlCommand.Parameters("TopForeGround").Value = DBNull.Value
        End If
        SqlCommand.Parameters.Add(New OleDbParameter("FrameBackground", OleDbType.VarWChar))
        SqlCommand.Parameters("FrameBackground").Size = 50
        If (FrameBackground <> "") Then
            SqlCommand.Parameters("FrameBackground").Value = FrameBackground        
        Else
            SqlCommand.Parameters("FrameBackground").Value = DBNull.Value
        End If
        SqlCommand.Parameters.Add(New OleDbParameter("PathSilverLight", OleDbType.VarWChar))
        SqlCommand.Parameters("PathSilverLight").Size = 50
        If (PathSilverLight <> "") Then
            SqlCommand.Parameters("PathSilverLight").Value = PathSilverLight        
        Else
            SqlCommand.Parameters("PathSilverLight").Value = DBNull.Value
        End If
        SqlCommand.Parameters.Add(New OleDbParameter("BorderRssFeedColor", OleDbType.VarWChar))
        SqlCommand.Parameters("BorderRssFeedColor").Size = 50
        If (BorderRssFeedColor <> "") Then
            SqlCommand.Parameters("BorderRssFeedColor").Value = BorderRssFeedColor        
        Else
            SqlCommand.Parameters("BorderRssFeedColor").Value = DBNull.Value
        End If
        SqlCommand.Parameters.Add(New OleDbParameter("StartPicturue", OleDbType.VarWChar))
        SqlCommand.Parameters("StartPicturue").Size = 250
        If (StartPicturue <> "") Then
            SqlCommand.Parameters("StartPicturue").Value = StartPicturue        
        Else
            SqlCommand.Parameters("StartPicturue").Value = DBNull.Value
        End If
        SqlCommand.Parameters.Add(New OleDbParameter("StartPicturueUrl", OleDbType.VarWChar))
        SqlCommand.Parameters("StartPicturueUrl").Size = 250
        If (StartPicturueUrl <> "") Then
            SqlCommand.Parameters("StartPicturueUrl").Value = StartPicturueUrl        
        Else
            SqlCommand.Parameters("StartPicturueUrl").Value = DBNull.Value
        End If
        ' Only the execution is guarded. An exception from OpenConnection or from building the
        ' parameters propagates to the caller.
        Try
            SqlCommand.ExecuteNonQuery()
            ReturnValue = True
        Catch Ex As OleDbException
            Dim ErrMessage As String = Ex.Message
            ReturnValue = False
            ErrorMessage = Ex.Message
        End Try
        Closeconnection()
        Return ReturnValue
    End Function
    ''' <summary>
    ''' Fetch certain record in the dabase
    ''' </summary>
    Public Function Fetch(ByVal WebsiteID As Guid) As Boolean
        ' Loads the row with the given WebsiteID into the properties. It returns True only when
        ' exactly one row comes back, and False when no row is found, a query error occurs or no
        ' result table is produced.
        Try
            ' Clear runs first, so any column that is NULL in the row leaves its property at the
            ' cleared default instead of a value from an earlier record.
            Clear()
            OpenConnection()
            Dim SqlCommand As New OleDbCommand
            SqlCommand.Connection = SqlConnection
            SqlCommand.CommandType = CommandType.Text

            ' If no row is found, the property keeps the requested id, even though all other
            ' properties are cleared.
            Me._WebsiteID = WebsiteID

            Dim SqlText As String
            If ClsGlobal.IsSqlServer = False Then
                SqlText = "Select * From Website where " & _
                          vbTab & vbTab & "WebsiteID = @WebsiteID"
            Else
                SqlText = "Select * From Website where " & _
                          vbTab & vbTab & "WebsiteID = ?"
            End If

            SqlCommand = New OleDbCommand(SqlText, SqlConnection)


            SqlCommand.Parameters.Add(New OleDbParameter("WebsiteID", OleDbType.Guid, 8, "WebsiteID"))
            SqlCommand.Parameters("WebsiteID").Value = WebsiteID

            Dim myAdapter As New OleDbDataAdapter(SqlCommand)
            Dim myData As New DataSet
            Dim myView As DataView
            myAdapter.Fill(myData)
            ' With no result table, control reaches End Try without a Return. After the Finally
            ' runs, the function yields its default, False.
            If (myData.Tables.Count > 0) Then
                myView = myData.Tables(0).DefaultView

                ' Zero rows, or more than one, gives False and leaves the properties as Clear set
                ' them.
                If myView.Count = 1 Then
                    Dim myCryptoCore As New CryptoCore
                    If (Not IsDBNull(myView(0)("WebsiteID"))) Then
                        ' The column value is turned into its string form by GuidConverter and
                        ' parsed back with New Guid, so the property always receives a Guid value.
                        Dim myGuidConverter As New System.ComponentModel.GuidConverter
                        Dim myStringGuid As String = myGuidConverter.ConvertToString(myView(0)("WebsiteID"))
                        WebsiteID = New Guid(myStringGuid)

                    End If
                    If (Not IsDBNull(myView(0)("Title"))) Then
                        Title = Convert.ToString(myView(0)("Title"))
                    End If
                    If (Not IsDBNull(myView(0)("GroupID"))) Then
                        Dim myGuidConverter As New System.ComponentModel.GuidConverter
                        Dim myStringGuid As String = myGuidConverter.ConvertToString(myView(0)("GroupID"))
                        GroupID = New Guid(myStringGuid)
                    End If
                    If (Not IsDBNull(myView(0)("HtmlPage"))) Then
                        HtmlPage = Convert.ToString(myView(0)("HtmlPage"))
                    End If
                    If (Not IsDBNull(myView(0)("ConfigurationXML"))) Then
                        ConfigurationXML = Convert.ToString(myView(0)("ConfigurationXML"))
                    End If
                    If (Not IsDBNull(myView(0)("UrlWebsite"))) Then
                        UrlWebsite = Convert.ToString(myView(0)("UrlWebsite"))
                    End If
                    If (Not IsDBNull(myView(0)("StartPage"))) Then
                        StartPage = Convert.ToString(myView(0)("StartPage"))
                    End If
                    If (Not IsDBNull(myView(0)("WidthMenu"))) Then
                        WidthMenu = Convert.ToString(myView(0)("WidthMenu"))
                    End If
                    If (Not IsDBNull(myView(0)("ClickRegistration"))) Then
                        ' Convert.ToBoolean accepts the provider's boolean or numeric value for
                        ' the flag column.
                        ClickRegistration = Convert.ToBoolean(myView(0)("ClickRegistration"))
                    End If
                    If (Not IsDBNull(myView(0)("Database"))) Then
                        Database = Convert.ToString(myView(0)("Database"))
                    End If
                    If (Not IsDBNull(myView(0)("FitToPage"))) Then
                        FitToPage = Convert.ToBoolean(myView(0)("FitToPage"))
                    End If
                    If (Not IsDBNull(myView(0)("TranslationsID"))) Then
                        Dim myGuidConverter As New System.ComponentModel.GuidConverter
                        Dim myStringGuid As String = myGuidConverter.ConvertToString(myView(0)("TranslationsID"))
                        TranslationsID = New Guid(myStringGuid)
                    End If
                    If (Not IsDBNull(myView(0)("TopBackGround"))) Then
                        TopBackGround = Convert.ToString(myView(0)("TopBackGround"))
                    End If
                    If (Not IsDBNull(myView(0)("TopForeGround"))) Then
                        TopForeGround = Convert.ToString(myView(0)("TopForeGround"))
                    End If
                    If (Not IsDBNull(myView(0)("FrameBackground"))) Then
                        FrameBackground = Convert.ToString(myView(0)("FrameBackground"))
                    End If
                    If (Not IsDBNull(myView(0)("PathSilverLight"))) Then
                        PathSilverLight = Convert.ToString(myView(0)("PathSilverLight"))
                    End If
                    If (Not IsDBNull(myView(0)("BorderRssFeedColor"))) Then
                        BorderRssFeedColor = Convert.ToString(myView(0)("BorderRssFeedColor"))
                    End If
                    If (Not IsDBNull(myView(0)("StartPicturue"))) Then
                        StartPicturue = Convert.ToString(myView(0)("StartPicturue"))
                    End If
                    If (Not IsDBNull(myView(0)("StartPicturueUrl"))) Then
                        StartPicturueUrl = Convert.ToString(myView(0)("StartPicturueUrl"))
                    End If
                    myCryptoCore = New CryptoCore
                    Return True
                Else
                    Return False
                End If
            End If
        Catch SqlException As OleDbException
            Dim Message As String = SqlException.Message
            ErrorMessage = SqlException.Message
            Return False
        Finally
            ' Runs after any of the Return statements above.
            Closeconnection()
        End Try
    End Function
    ''' <summary>
    ''' Hook called by Update and AddNew after CheckData and before the statement is built. It has
    ''' no body here.
    ''' </summary>
    Public Sub DefaultRestore()
    End Sub
    ''' <summary>
    ''' Checks each string property against its column limit and stops at the first violation. It
    ''' sets ErrorMessage and returns False; for example, a 101-character Title yields "Title can
    ''' have maximum 100 characters". The limits match the parameter sizes in Update and AddNew.
    ''' </summary>
    Public Function CheckData() As Boolean
        ' The string getters return "" in place of Nothing, so .Length does not throw on an unset
        ' property.
        If Title.Length > 100 Then
            ErrorMessage = "Title can have maximum 100 characters" 
            Return False
        End If
        If HtmlPage.Length > 100 Then
            ErrorMessage = "HtmlPage can have maximum 100 characters" 
            Return False
        End If
        If ConfigurationXML.Length > 50 Then
            ErrorMessage = "ConfigurationXML can have maximum 50 characters" 
            Return False
        End If
        If UrlWebsite.Length > 250 Then
            ErrorMessage = "UrlWebsite can have maximum 250 characters" 
            Return False
        End If
        If StartPage.Length > 250 Then
            ErrorMessage = "StartPage can have maximum 250 characters" 
            Return False
        End If
        If WidthMenu.Length > 50 Then
            ErrorMessage = "WidthMenu can have maximum 50 characters" 
            Return False
        End If
        If Database.Length > 250 Then
            ErrorMessage = "Database can have maximum 250 characters" 
            Return False
        End If
        If TopBackGround.Length > 50 Then
            ErrorMessage = "TopBackGround can have maximum 50 characters" 
            Return False
        End If
        If TopForeGround.Length > 50 Then
            ErrorMessage = "TopForeGround can have maximum 50 characters" 
            Return False
        End If
        If FrameBackground.Length > 50 Then
            ErrorMessage = "FrameBackground can have maximum 50 characters" 
            Return False
        End If
        If PathSilverLight.Length > 50 Then
            ErrorMessage = "PathSilverLight can have maximum 50 characters" 
            Return False
        End If
        If BorderRssFeedColor.Length > 50 Then
            ErrorMessage = "BorderRssFeedColor can have maximum 50 characters" 
            Return False
        End If
        If StartPicturue.Length > 250 Then
            ErrorMessage = "StartPicturue can have maximum 250 characters" 
            Return False
        End If
        If StartPicturueUrl.Length > 250 Then
            ErrorMessage = "StartPicturueUrl can have maximum 250 characters" 
            Return False
        End If
        Return True
    End Function
#Region "Custom properties"
    ''' <summary>
    ''' Key of the row. Fetch, Update and Delete use it to pick the row, and AddNew either uses it
    ''' or overwrites it with a new Guid.
    ''' </summary>
    Private _WebsiteID As Guid
    Public Property WebsiteID() As Guid
        Get
            Return _WebsiteID
        End Get
        Set(ByVal Value As Guid)
            _WebsiteID = value
        End Set
    End Property
    Private _Title As String = ""
    Public Property Title() As String
        Get
            ' Comparing a string to Nothing with = is True for both Nothing and "". Either way the
            ' field is normalised to "", and every string property below follows the same pattern.
            If (_Title = Nothing) Then
                _Title = ""
            End If
            Return _Title
        End Get
        Set(ByVal Value As String)
            _Title = value
        End Set
    End Property
    ''' <summary>
    ''' Written to the GroupID column and used by the list query's join to Groups.
    ''' </summary>
    Private _GroupID As Guid
    Public Property GroupID() As Guid
        Get
            Return _GroupID
        End Get
        Set(ByVal Value As Guid)
            _GroupID = value
        End Set
    End Property
    Private _HtmlPage As String = ""
    Public Property HtmlPage() As String
        Get
            If (_HtmlPage = Nothing) Then
                _HtmlPage = ""
            End If
            Return _HtmlPage
        End Get
        Set(ByVal Value As String)
            _HtmlPage = value
        End Set
    End Property
    Private _ConfigurationXML As String = ""
    Public Property ConfigurationXML() As String
        Get
            If (_ConfigurationXML = Nothing) Then
                _ConfigurationXML = ""
            End If
            Return _ConfigurationXML
        End Get
        Set(ByVal Value As String)
            _ConfigurationXML = value
        End Set
    End Property
    Private _UrlWebsite As String = ""
    Public Property UrlWebsite() As String
        Get
            If (_UrlWebsite = Nothing) Then
                _UrlWebsite = ""
            End If
            Return _UrlWebsite
        End Get
        Set(ByVal Value As String)
            _UrlWebsite = value
        End Set
    End Property
    Private _StartPage As String = ""
    Public Property StartPage() As String
        Get
            If (_StartPage = Nothing) Then
                _StartPage = ""
            End If
            Return _StartPage
        End Get
        Set(ByVal Value As String)
            _StartPage = value
        End Set
    End Property
    Private _WidthMenu As String = ""
    Public Property WidthMenu() As String
        Get
            If (_WidthMenu = Nothing) Then
                _WidthMenu = ""
            End If
            Return _WidthMenu
        End Get
        Set(ByVal Value As String)
            _WidthMenu = value
        End Set
    End Property
    ''' <summary>
    ''' Booleans are stored as they are; Clear and new objects start them at False.
    ''' </summary>
    Private _ClickRegistration As Boolean
    Public Property ClickRegistration() As Boolean
        Get
            Return _ClickRegistration
        End Get
        Set(ByVal Value As Boolean)
            _ClickRegistration = value
        End Set
    End Property

    Private _Database As String = ""
    Public Property Database() As String
        Get
            If (_Database = Nothing) Then
                _Database = ""
            End If
            Return _Database
        End Get
        Set(ByVal Value As String)
            _Database = value
        End Set
    End Property
    Private _FitToPage As Boolean
    Public Property FitToPage() As Boolean
        Get
            Return _FitToPage
        End Get
        Set(ByVal Value As Boolean)
            _FitToPage = value
        End Set
    End Property
    Private _TranslationsID As Guid
    ''' <summary>
    ''' Written to the TranslationsID column and used by the list query's join to Translations.
    ''' </summary>
    Public Property TranslationsID() As Guid
        Get
            Return _TranslationsID
        End Get
        Set(ByVal Value As Guid)
            _TranslationsID = value
        End Set
    End Property
    Private _TopBackGround As String = ""
    Public Property TopBackGround() As String
        Get
            If (_TopBackGround = Nothing) Then
                _TopBackGround = ""
            End If
            Return _TopBackGround
        End Get
        Set(ByVal Value As String)
            _TopBackGround = value
        End Set
    End Property
    Private _TopForeGround As String = ""
    Public Property TopForeGround() As String
        Get
            If (_TopForeGround = Nothing) Then
                _TopForeGround = ""
            End If
            Return _TopForeGround
        End Get
        Set(ByVal Value As String)
            _TopForeGround = value
        End Set
    End Property
    Private _FrameBackground As String = ""
    Public Property FrameBackground() As String
        Get
            If (_FrameBackground = Nothing) Then
                _FrameBackground = ""
            End If
            Return _FrameBackground
        End Get
        Set(ByVal Value As String)
            _FrameBackground = value
        End Set
    End Property
    Private _PathSilverLight As String = ""
    Public Property PathSilverLight() As String
        Get
            If (_PathSilverLight = Nothing) Then
                _PathSilverLight = ""
            End If
            Return _PathSilverLight
        End Get
        Set(ByVal Value As String)
            _PathSilverLight = value
        End Set
    End Property
    Private _BorderRssFeedColor As String = ""
    Public Property BorderRssFeedColor() As String
        Get
            If (_BorderRssFeedColor = Nothing) Then
                _BorderRssFeedColor = ""
            End If
            Return _BorderRssFeedColor
        End Get
        Set(ByVal Value As String)
            _BorderRssFeedColor = value
        End Set
    End Property
    Private _StartPicturue As String = ""
    Public Property StartPicturue() As String
        Get
            If (_StartPicturue = Nothing) Then
                _StartPicturue = ""
            End If
            Return _StartPicturue
        End Get
        Set(ByVal Value As String)
            _StartPicturue = value
        End Set
    End Property
    Private _StartPicturueUrl As String = ""
    Public Property StartPicturueUrl() As String
        Get
            If (_StartPicturueUrl = Nothing) Then
                _StartPicturueUrl = ""
            End If
            Return _StartPicturueUrl
        End Get
        Set(ByVal Value As String)
            _StartPicturueUrl = value
        End Set
    End Property
#Region "Extra functions"

    ''' <summary>
    ''' Always returns True. Update and AddNew here do not call it.
    ''' </summary>
    Public Function BeforeUpdate() As Boolean
        Dim myBoolean As Boolean = True
        Return myBoolean
    End Function

    ''' <summary>
    ''' Removes every row of the Website table. Reports True when the command runs without an
    ''' OleDbException, whatever the row count.
    ''' </summary>
    Public Function DeleteAll() As Boolean
        Dim ReturnValue As Boolean
        Try
            OpenConnection()
            Dim commandText As String
            commandText = "Delete From Website "
            Dim SqlCommand As New OleDbCommand(commandText, SqlConnection)

            SqlCommand.ExecuteNonQuery()
            ReturnValue = True
        Catch SqlException As OleDbException
            ReturnValue = False
            ErrorMessage = SqlException.Message
        End Try
        Closeconnection()
        Return ReturnValue
    End Function

    ''' <summary>
    ''' Removes the row matching the current WebsiteID. It returns True even when no row matched,
    ''' because the affected-row count is not checked.
    ''' </summary>
    Public Function Delete() As Boolean
        Dim ReturnValue As Boolean
        Try
            OpenConnection()
            Dim commandText As String
            commandText = "Delete From Website Where "
            If ClsGlobal.IsSqlServer = False Then
                commandText += " WebsiteID = @WebsiteID"
            Else
                commandText += " WebsiteID = ?"
            End If
            Dim SqlCommand As New OleDbCommand(commandText, SqlConnection)
            ' The single ? marker takes this parameter by position.
            SqlCommand.Parameters.Add(New OleDbParameter("WebsiteID", OleDbType.Guid, 8, "WebsiteID"))
            SqlCommand.Parameters("WebsiteID").Value = WebsiteID

            SqlCommand.ExecuteNonQuery()
            ReturnValue = True
        Catch SqlException As OleDbException
            ReturnValue = False
            ErrorMessage = SqlException.Message
        End Try
        Closeconnection()
        Return ReturnValue
    End Function
    Private Function GetNewId() As Int64
        Try
            OpenConnection()
            Dim SqlCommand As New OleDbCommand
            SqlCommand.Connection = SqlConnection
            SqlCommand.CommandType = CommandType.Text

            Dim SqlText As String
            SqlText = "Select Max(WebsiteID) as MaxID From Website"
            SqlCommand = New OleDbCommand(SqlText, SqlConnection)

            Dim myAdapter As New OleDbDataAdapter(SqlCommand)
            Dim myData As New DataSet
            Dim myView As DataView
            myAdapter.Fill(myData)
            If (myData.Tables.Count > 0) Then
                myView = myData.Tables(0).DefaultView

                If myView.Count = 1 Then
                    Return Convert.ToInt32(myView(0)("MaxID")) 
                Else
                    Return 0
                End If
            End If
        Catch
        End Try
       Closeconnection()
    End Function

    ''' <summary>
    ''' Loads the first row of the cached list into the properties. When the list is empty, it
    ''' applies default values and inserts a new row instead, so after a True return the object
    ''' always holds a stored record.
    ''' </summary>
    Public Function FetchFirst() As Boolean
        ' Reading DvwWebsite may run GetListWebsite when nothing is cached yet, so this uses the
        ' cached list, not necessarily the table's current contents.
        If DvwWebsite.Count = 0 Then
            GetDefaulValues()
            ' AddNew generates a new WebsiteID unless NoNewGuid is set, and leaves it in the
            ' property.
            Return AddNew()
        Else
            ' The row's WebsiteID is turned into a string and parsed into a Guid before it is
            ' passed to Fetch.
            Return Fetch(New Guid(DvwWebsite(0)("WebsiteID").ToString()))
		End If
    End Function
    ''' <summary>
    ''' Hook for setting default property values. Clear and FetchFirst call it; it has no body here.
    ''' </summary>
    Public Sub GetDefaulValues()
    End Sub
    ''' <summary>
    ''' Resets every mapped property to an empty string, Guid.Empty or False. It then runs
    ''' GetDefaulValues last so the hook can override those resets.
    ''' </summary>
    Public Sub Clear()
        WebsiteID = Guid.Empty
        Title = ""
        GroupID = Guid.Empty
        HtmlPage = ""
        ConfigurationXML = ""
        UrlWebsite = ""
        StartPage = ""
        WidthMenu = ""
        ' The integer 0 converts implicitly to the Boolean False.
        ClickRegistration = 0
        Database = ""
        FitToPage = 0
        TranslationsID = Guid.Empty
        TopBackGround = ""
        TopForeGround = ""
        FrameBackground = ""
        PathSilverLight = ""
        BorderRssFeedColor = ""
        StartPicturue = ""
        StartPicturueUrl = ""

        GetDefaulValues()
    End Sub

    Public Sub SaveAll()
    End Sub
#End Region

#End Region

#Region "List functions"
    '''<summary>
    '''Returns all Websites in a dataview
    '''</summary>
    Public Sub ResetList()
        ' Forces a fresh query and replaces the cache, unlike DvwWebsite, which queries only when
        ' the cache is Nothing.
        GlDataView = GetListWebsite()
    End Sub
    ''' <summary>
    ''' Loads the list on first read and then keeps returning the cached view until ResetList or
    ''' GetListWebsite replaces it.
    ''' </summary>
    Public Property DvwWebsite() As DataView
        Get
            If (GlDataView Is Nothing) Then
                GlDataView = GetListWebsite()
            End If
            Return GlDataView
        End Get
        Set(ByVal Value As DataView)
            ' Assignment is not stored; it only shows a message box, and the cached view stays
            ' unchanged.
            MsgBox("Unexpected")
        End Set
    End Property

    Private _noNewguid As Boolean
    ''' <summary>
    ''' When True, AddNew inserts the WebsiteID already set on the object instead of generating a
    ''' new Guid.
    ''' </summary>
    Public Property NoNewGuid As Boolean
        Get
            Return _noNewguid
        End Get
        Set(value As Boolean)
            _noNewguid = value
        End Set
    End Property
#End Region
End Class
