' Keeps one row of the RssFeedRoot table in memory as a set of properties and moves it to and from
' the database over OleDb. Fetch loads a row by id. AddNew inserts the current values with a
' Sequence one above the highest stored one and reads back the generated id. Update writes every
' column by id, and Delete or DeleteAll remove rows. Each database method brackets its work with
' OpenConnection and Closeconnection, which share the public SqlConnection field and the _forcenew
' flag that decides whether a connection belongs to this instance alone. GetListRssFeedRoot fills
' the cached GlDataView that DvwRssFeedRoot, FetchFirst and GetNewSequence read, and
' ImportDataView copies rows from another view into new records.
Option Strict Off
Option Explicit On

Imports System.Data.OleDb
Imports System.ComponentModel
Imports CommonLib
Public Class ClsRssFeedRoot
    Public XmlFileName As String
    ''' <summary>
    ''' Cache of the last list loaded by GetListRssFeedRoot. DvwRssFeedRoot fills it on first read
    ''' and ResetList reloads it. GetNewSequence sorts it by Sequence in place, so readers after an
    ''' AddNew see the rows in that order rather than in the order the database returned.
    ''' </summary>
    Private GlDataView As DataView
    ''' <summary>
    ''' Identity of the row this instance stands for. It is 0 after Clear. Fetch sets it from its
    ''' argument before the query runs, and AddNew replaces it with the value GetNewId reads back
    ''' after a successful insert.
    ''' </summary>
    Dim _RssFeedRootID As Long
    ''' <summary>
    ''' Text fields start as "" and their getters turn Nothing back into "". CheckData can therefore
    ''' read .Length without a null check, and the save methods can test for "" to decide when to
    ''' send a database NULL instead.
    ''' </summary>
    Dim _title As String = ""
    Dim _link As String = ""
    Dim _description As String = ""
    Dim _language As String = ""
    Dim _managingEditor As String = ""
    Dim _webMaster As String = ""
    Dim _pubDate As String = ""
    Dim _lastBuildDate As String = ""
    Dim _category As String = ""
    Dim _generator As String = ""
    Dim _docs As String = ""
    Dim _cloud As String = ""
    Dim _ttl As String = ""
    Dim _image_url As String = ""
    Dim _image_link As String = ""
    Dim _image_description As String = ""
    Dim _image_title As String = ""
    Dim _rating As String = ""
    Dim _textInput As String = ""
    Dim _skipHours As String = ""
    Dim _skipDays As String = ""
    ''' <summary>
    ''' Guid.Empty after Clear. Unlike the text fields, it is always sent to the database as a value
    ''' and never replaced by DBNull, so an empty Guid is stored as-is.
    ''' </summary>
    Dim _RssFeedID As Guid
    ''' <summary>
    ''' Relative position among stored roots. AddNew overwrites any value the caller set with
    ''' GetNewSequence, while Update writes whatever value the property currently holds.
    ''' </summary>
    Dim _Sequence As Long
    Dim _Encoding As String = ""
    Dim _MergeFeed As String = ""
    Dim _MergeSequence As Long
    ''' <summary>
    ''' Created up front so OpenConnection can read its State before any connection has been opened.
    ''' Each open replaces it, either with a fresh connection or with the one returned by
    ''' ClsGlobal.GetConnection.
    ''' </summary>
    Public SqlConnection As New OleDbConnection
    ''' <summary>
    ''' Written by CheckData and by the OleDbException handlers. No method in this class resets it,
    ''' so after a later success it can still hold the text of an earlier failure.
    ''' </summary>
    Public ErrorMessage As String
    Public TheConnectionString As String

    Dim _ConnectionStringDatabase As String = ""
    ''' <summary>
    ''' When True, this instance owns its connection. OpenConnection builds and opens a fresh one
    ''' whenever the current one is not open, and Closeconnection closes it after each call. The
    ''' two-argument constructor sets it, and OpenConnection turns it on for the rest of the
    ''' instance's life once the connection string contains Server=tcp.
    ''' </summary>
    Dim _forcenew As Boolean
    Property ConnectionStringDatabase() As String
        Get
            ConnectionStringDatabase = _ConnectionStringDatabase
        End Get
        Set(ByVal Value As String)
            _ConnectionStringDatabase = Value
        End Set
    End Property

    ''' <summary>
    ''' Passing True for fore makes every call open and close its own connection; passing False
    ''' still lets OpenConnection switch to owned connections when the string names a tcp server.
    ''' </summary>
    Public Sub New(ByVal ConnectionString As String, ByVal fore As Boolean)
        MyBase.New()
        _forcenew = fore
        _ConnectionStringDatabase = ConnectionString
    End Sub
    ''' <summary>
    ''' Leaves _forcenew False, so connections come from ClsGlobal.GetConnection unless the given
    ''' string contains Server=tcp in any letter case.
    ''' </summary>
    Public Sub New(ByVal ConnectionString As String)
        MyBase.New()
        _ConnectionStringDatabase = ConnectionString
    End Sub
    ''' <summary>
    ''' With no connection string, OpenConnection falls back to ClsGlobal.GetConnectionString each
    ''' time it runs, and stores that string once it switches to owned connections.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub


    ''' <summary>
    ''' Asks for at most one id, so the check costs a single row however large the table is. Any
    ''' exception, including a failed open, yields False. If the fill returns no table, the result
    ''' keeps the Boolean default of False. The Finally block runs Closeconnection on every path,
    ''' including the error path.
    ''' </summary>
    Public Function HasItems() As Boolean
        Dim R As DataView
        Dim Ds As DataSet
        Dim Da As OleDbDataAdapter
        Try
            OpenConnection()
            Dim Cmd As New OleDbCommand
            Cmd.Connection = SqlConnection
            Cmd.CommandType = CommandType.Text
            Cmd.CommandText = "Select Top 1 RssFeedRootID from RssFeedRoot"
            Da = New OleDbDataAdapter(Cmd)
            Ds = New DataSet()
            Da.Fill(Ds)
            If Ds.Tables.Count > 0 Then
                R = Ds.Tables(0).DefaultView
                If R.Count > 0 Then
                    HasItems = True
                Else
                    HasItems = False
                End If

            End If
        Catch
            HasItems = False
        Finally
            Closeconnection()
        End Try

    End Function
    Dim _SqlSpecial As String = ""
    ''' <summary>
    ''' When not empty, replaces the whole base SELECT in GetListRssFeedRoot. It is read on every
    ''' call, including the ResetList call inside GetNewSequence, so leaving it set changes which
    ''' rows decide the next Sequence.
    ''' </summary>
    Property SqlSpecial() As String
        Get
            SqlSpecial = _SqlSpecial
        End Get
        Set(ByVal Value As String)
            _SqlSpecial = Value
        End Set
    End Property
    Dim _noNewguid As Boolean
    ''' <summary>
    ''' Loads every matching row into a new DataSet, caches the first table's view in GlDataView and
    ''' returns the same view. Callers therefore share one DataView object: sorting or filtering it
    ''' through DvwRssFeedRoot affects FetchFirst and GetNewSequence as well.
    ''' </summary>
    Function GetListRssFeedRoot(Optional ByVal Criteria As String = "") As DataView
        OpenConnection()
        Dim Dvw As DataView = Nothing
        Dim Cmd As New OleDbCommand
        Dim Sql As String
        Dim Ds As DataSet
        Dim Da As OleDbDataAdapter
        Cmd.Connection = SqlConnection
        Cmd.CommandType = CommandType.Text
        If SqlSpecial = "" Then
            Sql = "Select  RssFeedRoot.* " & _
                 "From RssFeedRoot "
        Else
            Sql = SqlSpecial
        End If

        ' Criteria is raw SQL text appended after " Where " with no parameters. It must be a
        ' complete condition, and any SqlSpecial in use must end where a Where clause can follow.
        ' For example, "Sequence > 3" produces the base select followed by Where Sequence > 3.
        If Criteria <> "" Then
            Sql &= " Where " & Criteria
        End If

        ' Only a connection string that differs from ClsGlobal.ConnectionDatabase() has its SQL
        ' passed through ClsGlobal.AdaptSql. The default database receives the text unchanged.
        If ConnectionStringDatabase = ClsGlobal.ConnectionDatabase() Then
            Cmd.CommandText = Sql
        Else
            Cmd.CommandText = ClsGlobal.AdaptSql(Sql)
        End If
        Da = New OleDbDataAdapter(Cmd)
        Ds = New DataSet()
        ' A failed fill closes an owned connection and rethrows. Unlike Update, AddNew and Fetch,
        ' this method reports errors by exception rather than through ErrorMessage.
        Try
            Da.Fill(Ds)
        Catch
            Closeconnection()
            Throw
        End Try
        ' If the fill returns no table, Dvw stays Nothing, and that Nothing is both cached and
        ' returned. DvwRssFeedRoot then runs the query again on its next read.
        If Ds.Tables.Count > 0 Then
            Dvw = Ds.Tables(0).DefaultView
        End If
        GlDataView = Dvw
        GetListRssFeedRoot = Dvw
        Closeconnection()
    End Function


    ''' <summary>
    ''' Closes the connection only when this instance owns it. A connection handed out by
    ''' ClsGlobal.GetConnection stays open after each call.
    ''' </summary>
    Function Closeconnection()
        If _forcenew Then
            If SqlConnection.State = ConnectionState.Open Then
                SqlConnection.Close()
            End If
        End If
    End Function


    ''' <summary>
    ''' Chooses between an owned connection and a shared one. Each database method in this class
    ''' calls it first, and AddNew calls it again after GetNewSequence has closed an owned
    ''' connection.
    ''' </summary>
    Private Sub OpenConnection()
        Dim Cnstr As String
        Dim Up As String
        If ConnectionStringDatabase = "" Then
            Cnstr = ClsGlobal.GetConnectionString()
        Else
            Cnstr = ConnectionStringDatabase
        End If
        ' The test is case-insensitive because both sides are upper-cased. For example, a string
        ' containing "server=Tcp:" becomes "SERVER=TCP:", matches, and sets _forcenew for every
        ' later call on this instance.
        Up = Cnstr.ToUpper
        If InStr(1, Up, "Server=tcp".ToUpper) <> 0 Then
            _forcenew = True
        End If
        If _forcenew Then
            ' An owned connection that is still open is kept rather than replaced. This is what
            ' lets GetNewId run on the same connection as the insert that came just before it in
            ' AddNew.
            If SqlConnection.State <> ConnectionState.Open Then
                SqlConnection = New OleDbConnection
                If ConnectionStringDatabase = "" Then
                    ' Storing the looked-up string means later opens reuse it instead of asking
                    ' ClsGlobal again, and GetListRssFeedRoot compares this stored value against
                    ' ClsGlobal.ConnectionDatabase().
                    ConnectionStringDatabase = ClsGlobal.GetConnectionString()
                End If
                SqlConnection.ConnectionString = ConnectionStringDatabase
                SqlConnection.Open()
            End If
        Else
            ' In the shared branch, the connection comes from ClsGlobal, with the instance's own
            ' string when one was given and the default one otherwise.
            If ConnectionStringDatabase <> "" Then
                SqlConnection = ClsGlobal.GetConnection(ConnectionStringDatabase)
            Else
                SqlConnection = ClsGlobal.GetConnection()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Writes every column of the current values to the row whose key equals RssFeedRootID. It
    ''' returns False with ErrorMessage set either when validation fails or when the provider raises
    ''' an OleDbException.
    ''' </summary>
    Public Function Update() As Boolean
        ' Validation runs before any connection is opened, so an over-long field returns False
        ' without touching the database.
        If Not CheckData() Then
            Return False
        End If
        DefaultRestore()
        Try
            Dim X As New CryptoCore
            Dim Sql As String
            Dim Cmd As OleDbCommand
            OpenConnection()
            Sql = "Update RssFeedRoot Set"
            ' Both branches build the same column list in the same order; they differ only in
            ' placeholder style, named @ markers in one and ? in the other.
            If ClsGlobal.IsSqlServer = False Then
                Sql &= "[title] = @title,"
                Sql &= "[link] = @link,"
                Sql &= "[description] = @description,"
                Sql &= "[language] = @language,"
                Sql &= "[managingEditor] = @managingEditor,"
                Sql &= "[webMaster] = @webMaster,"
                Sql &= "[pubDate] = @pubDate,"
                Sql &= "[lastBuildDate] = @lastBuildDate,"
                Sql &= "[category] = @category,"
                Sql &= "[generator] = @generator,"
                Sql &= "[docs] = @docs,"
                Sql &= "[cloud] = @cloud,"
                Sql &= "[ttl] = @ttl,"
                Sql &= "[image_url] = @image_url,"
                Sql &= "[image_link] = @image_link,"
                Sql &= "[image_description] = @image_description,"
                Sql &= "[image_title] = @image_title,"
                Sql &= "[rating] = @rating,"
                Sql &= "[textInput] = @textInput,"
                Sql &= "[skipHours] = @skipHours,"
                Sql &= "[skipDays] = @skipDays,"
                Sql &= "[RssFeedID] = @RssFeedID,"
                Sql &= "[Sequence] = @Sequence,"
                Sql &= "[Encoding] = @Encoding,"
                Sql &= "[MergeFeed] = @MergeFeed,"
                Sql &= "[MergeSequence] = @MergeSequence"
            Else
                Sql &= "[title] = ?,"
                Sql &= "[link] = ?,"
                Sql &= "[description] = ?,"
                Sql &= "[language] = ?,"
                Sql &= "[managingEditor] = ?,"
                Sql &= "[webMaster] = ?,"
                Sql &= "[pubDate] = ?,"
                Sql &= "[lastBuildDate] = ?,"
                Sql &= "[category] = ?,"
                Sql &= "[generator] = ?,"
                Sql &= "[docs] = ?,"
                Sql &= "[cloud] = ?,"
                Sql &= "[ttl] = ?,"
                Sql &= "[image_url] = ?,"
                Sql &= "[image_link] = ?,"
                Sql &= "[image_description] = ?,"
                Sql &= "[image_title] = ?,"
                Sql &= "[rating] = ?,"
                Sql &= "[textInput] = ?,"
                Sql &= "[skipHours] = ?,"
                Sql &= "[skipDays] = ?,"
                Sql &= "[RssFeedID] = ?,"
                Sql &= "[Sequence] = ?,"
                Sql &= "[Encoding] = ?,"
                Sql &= "[MergeFeed] = ?,"
                Sql &= "[MergeSequence] = ?"
            End If
            ' The key comes last in the statement, so its parameter must also be added last, after
            ' MergeSequence.
            If ClsGlobal.IsSqlServer = False Then
                Sql &= " Where [RssFeedRootID] = @RssFeedRootID"
            Else
                Sql &= " Where [RssFeedRootID] = ?"
            End If
            ' OleDb binds parameters by position, not by name. The Add calls below must therefore
            ' follow the SET list exactly; moving one Add shifts every later value into the wrong
            ' column.
            Cmd = New OleDbCommand(Sql, SqlConnection)
            ' The size of 250 matches the limit CheckData enforces for this column, and the same
            ' holds for each text parameter below except Encoding.
            Cmd.Parameters.Add(New OleDbParameter("title", OleDbType.VarWChar))
            Cmd.Parameters("title").Size = 250
            ' An empty string is stored as NULL. Fetch leaves NULL columns at the "" that Clear
            ' set, so "" and NULL round-trip as the same value, and this pattern repeats for every
            ' text column.
            If Me.title <> "" Then
                Cmd.Parameters("title").Value = Me.title
            Else
                Cmd.Parameters("title").Value = DBNull.Value
            End If
            Cmd.Parameters.Add(New OleDbParameter("link", OleDbType.VarWChar))
            Cmd.Parameters("link").Size = 250
            If Me.link <> "" Then
                Cmd.Parameters("link").Value = Me.link
            Else
                Cmd.Parameters("link").Value = DBNull.Value
            End If
            Cmd.Parameters.Add(New OleDbParameter("description", OleDbType.VarWChar))
            Cmd.Parameters("description").Size = 250
            If Me.description <> "" Then
                Cmd.Parameters("description").Value = Me.description
            Else
                Cmd.Parameters("description").Value = DBNull.Value
            End If
            Cmd.Parameters.Add(New OleDbParameter("language", OleDbType.VarWChar))
            Cmd.Parameters("language").Size = 250
            If Me.language <> "" Then
                Cmd.Parameters("language").Value = Me.language
            Else
                Cmd.Parameters("language").Value = DBNull.Value
            End If
            Cmd.Parameters.Add(New OleDbParameter("managingEditor", OleDbType.VarWChar))
            Cmd.Parameters("managingEditor").Size = 250
            If Me.managingEditor <> "" Then
                Cmd.Parameters("managingEditor").Value = Me.managingEditor
            Else
                Cmd.Parameters("managingEditor").Value = DBNull.Value
            End If
            Cmd.Parameters.Add(New OleDbParameter("webMaster", OleDbType.VarWChar))
            Cmd.Parameters("webMaster").Size = 250
            If Me.webMaster <> "" Then
                Cmd.Parameters("webMaster").Value = Me.webMaster
            Else
                Cmd.Parameters("webMaster").Value = DBNull.Value
            End If
            Cmd.Parameters.Add(New OleDbParameter("pubDate", OleDbType.VarWChar))
            Cmd.Parameters("pubDate").Size = 250
            If Me.pubDate <> "" Then
                Cmd.Parameters("pubDate").Value = Me.pubDate
            Else
                Cmd.Parameters("pubDate").Value = DBNull.Value
            End If
            Cmd.Parameters.Add(New OleDbParameter("lastBuildDate", OleDbType.VarWChar))
            Cmd.Parameters("lastBuildDate").Size = 250
            If Me.lastBuildDate <> "" Then
                Cmd.Parameters("lastBuildDate").Value = Me.lastBuildDate
            Else
                Cmd.Parameters("lastBuildDate").Value = DBNull.Value
            End If
            Cmd.Parameters.Add(New OleDbParameter("category", OleDbType.VarWChar))
            Cmd.Parameters("category").Size = 250
            If Me.category <> "" Then
                Cmd.Parameters("category").Value = Me.category
            Else
                Cmd.Parameters("category").Value = DBNull.Value
            End If
            Cmd.Parameters.Add(New OleDbParameter("generator", OleDbType.VarWChar))
            Cmd.Parameters("generator").Size = 250
            If Me.generator <> "" Then
                Cmd.Parameters("generator").Value = Me.generator
            Else
                Cmd.Parameters("generator").Value = DBNull.Value
            End If
            Cmd.Parameters.Add(New OleDbParameter("docs", OleDbType.VarWChar))
            Cmd.Parameters("docs").Size = 250
            If Me.docs <> "" Then
                Cmd.Parameters("docs").Value = Me.docs
            Else
                Cmd.Parameters("docs").Value = DBNull.Value
            End If
            Cmd.Parameters.Add(New OleDbParameter("cloud", OleDbType.VarWChar))
            Cmd.Parameters("cloud").Size = 250
            If Me.cloud <> "" Then
                Cmd.Parameters("cloud").Value = Me.cloud
            Else
                Cmd.Parameters("cloud").Value = DBNull.Value
            End If
            Cmd.Parameters.Add(New OleDbParameter("ttl", OleDbType.VarWChar))
            Cmd.Parameters("ttl").Size = 250
            If Me.ttl <> "" Then
                Cmd.Parameters("ttl").Value = Me.ttl
            Else
                Cmd.Parameters("ttl").Value = DBNull.Value
            End If
            Cmd.Parameters.Add(New OleDbParameter("image_url", OleDbType.VarWChar))
            Cmd.Parameters("image_url").Size = 250
            If Me.image_url <> "" Then
                Cmd.Parameters("image_url").Value = Me.image_url
            Else
                Cmd.Parameters("image_url").Value = DBNull.Value
            End If
            Cmd.Parameters.Add(New OleDbParameter("image_link", OleDbType.VarWChar))
            Cmd.Parameters("image_link").Size = 250
            If Me.image_link <> "" Then
                Cmd.Parameters("image_link").Value = Me.image_link
            Else
                Cmd.Parameters("image_link").Value = DBNull.Value
            End If
            Cmd.Parameters.Add(New OleDbParameter("image_description", OleDbType.VarWChar))
            Cmd.Parameters("image_description").Size = 250
            If Me.image_description <> "" Then
                Cmd.Parameters("image_description").Value = Me.image_description
            Else
                Cmd.Parameters("image_description").Value = DBNull.Value
            End If
            Cmd.Parameters.Add(New OleDbParameter("image_title", OleDbType.VarWChar))
            Cmd.Parameters("image_title").Size = 250
            If Me.image_title <> "" Then
                Cmd.Parameters("image_title").Value = Me.image_title
            Else
                Cmd.Parameters("image_title").Value = DBNull.Value
            End If
            Cmd.Parameters.Add(New OleDbParameter("rating", OleDbType.VarWChar))
            Cmd.Parameters("rating").Size = 250
            If Me.rating <> "" Then
                Cmd.Parameters("rating").Value = Me.rating
            Else
                Cmd.Parameters("rating").Value = DBNull.Value
            End If
            Cmd.Parameters.Add(New OleDbParameter("textInput", OleDbType.VarWChar))
            Cmd.Parameters("textInput").Size = 250
            If Me.textInput <> "" Then
                Cmd.Parameters("textInput").Value = Me.textInput
            Else
                Cmd.Parameters("textInput").Value = DBNull.Value
            End If
            Cmd.Parameters.Add(New OleDbParameter("skipHours", OleDbType.VarWChar))
            Cmd.Parameters("skipHours").Size = 250
            If Me.skipHours <> "" Then
                Cmd.Parameters("skipHours").Value = Me.skipHours
            Else
                Cmd.Parameters("skipHours").Value = DBNull.Value
            End If
            Cmd.Parameters.Add(New OleDbParameter("skipDays", OleDbType.VarWChar))
            Cmd.Parameters("skipDays").Size = 250
            If Me.skipDays <> "" Then
                Cmd.Parameters("skipDays").Value = Me.skipDays
            Else
                Cmd.Parameters("skipDays").Value = DBNull.Value
            End If
            ' The Guid is sent as-is, so Guid.Empty is written as a real value and not as NULL.
            Cmd.Parameters.Add(New OleDbParameter("RssFeedID", OleDbType.Guid, 8, "RssFeedID"))
            Cmd.Parameters("RssFeedID").Value = Me.RssFeedID
            ' OleDbType.Integer is 32-bit, so Sequence must fit an Int32 even though the property
            ' is a Long. MergeSequence and RssFeedRootID below are bound the same way.
            Cmd.Parameters.Add(New OleDbParameter("Sequence", OleDbType.Integer))
            Cmd.Parameters("Sequence").Value = Me.Sequence
            Cmd.Parameters.Add(New OleDbParameter("Encoding", OleDbType.VarWChar))
            ' Encoding is the one text column limited to 50 characters, matching its check in
            ' CheckData.
            Cmd.Parameters("Encoding").Size = 50
            If Me.Encoding <> "" Then
                Cmd.Parameters("Encoding").Value = Me.Encoding
            Else
                Cmd.Parameters("Encoding").Value = DBNull.Value
            End If
            Cmd.Parameters.Add(New OleDbParameter("MergeFeed", OleDbType.VarWChar))
            Cmd.Parameters("MergeFeed").Size = 250
            If Me.MergeFeed <> "" Then
                Cmd.Parameters("MergeFeed").Value = Me.MergeFeed
            Else
                Cmd.Parameters("MergeFeed").Value = DBNull.Value
            End If
            Cmd.Parameters.Add(New OleDbParameter("MergeSequence", OleDbType.Integer))
            Cmd.Parameters("MergeSequence").Value = Me.MergeSequence
            Cmd.Parameters.Add(New OleDbParameter("RssFeedRootID", OleDbType.Integer))
            Cmd.Parameters("RssFeedRootID").Value = Me.RssFeedRootID
            ' Success means the statement ran. An id that matches no row still returns True,
            ' because the affected-row count is not read.
            Cmd.ExecuteNonQuery()
            Update = True
        Catch ex As OleDbException
            Update = False
            ErrorMessage = ex.Message
        End Try
        Closeconnection()
    End Function


    ''' <summary>
    ''' Inserts the current values as a new row and then sets RssFeedRootID to the generated
    ''' identity. Validation failure returns False before any database work, as in Update.
    ''' </summary>
    Public Function AddNew() As Boolean
        If Not CheckData() Then
            Return False
        End If

        DefaultRestore()
        Dim X As New CryptoCore
        OpenConnection()
        ' Any Sequence set by the caller is replaced here. For example, stored sequences 3, 1 and
        ' 7 give a new Sequence of 8, and an empty table gives 1.
        Sequence = GetNewSequence()
        ' GetNewSequence ends with Closeconnection, so an owned connection is closed at this point
        ' and must be reopened before the insert.
        OpenConnection()
        Dim Sql As String
        ' The column list has no RssFeedRootID, leaving the key to the database; the identity it
        ' produces is read back after the insert.
        Sql = "Insert Into RssFeedRoot (  [title],  [link],  [description],  [language],  [managingEditor],  " & _
                    "[webMaster],  [pubDate],  [lastBuildDate],  [category],  [generator],  [docs],  " & _
                    "[cloud],  [ttl],  [image_url],  [image_link],  [image_description],  [image_title],  " & _
                    "[rating],  [textInput],  [skipHours],  [skipDays],  [RssFeedID],  [Sequence],  " & _
                    "[Encoding],  [MergeFeed],  [MergeSequence])"
        If ClsGlobal.IsSqlServer = False Then
            Sql &= "Values ( @title ,  @link ,  @description ,  @language ,  @managingEditor ,  " & _
                    "@webMaster ,  @pubDate ,  @lastBuildDate ,  @category ,  @generator ,  @docs ,  " & _
                    "@cloud ,  @ttl ,  @image_url ,  @image_link ,  @image_description ,  @image_title ,  " & _
                    "@rating ,  @textInput ,  @skipHours ,  @skipDays ,  @RssFeedID ,  @Sequence ,  " & _
                    "@Encoding ,  @MergeFeed ,  @MergeSequence )"
        Else
            Sql &= "Values ( ?,  ?,  ?,  ?,  ?,  " & _
                    "?,  ?,  ?,  ?,  ?,  ?,  " & _
                    "?,  ?,  ?,  ?,  ?,  ?,  " & _
                    "?,  ?,  ?,  ?,  ?,  ?,  " & _
                    "?,  ?,  ?)"
        End If
        Dim Cmd As OleDbCommand

        ' Parameters are added in the same positional order as the column list, which is the
        ' Update order without the trailing key.
        Cmd = New OleDbCommand(Sql, SqlConnection)
        Cmd.Parameters.Add(New OleDbParameter("title", OleDbType.VarWChar))
        Cmd.Parameters("title").Size = 250
        If Me.title <> "" Then
            Cmd.Parameters("title").Value = Me.title
        Else
            Cmd.Parameters("title").Value = DBNull.Value
        End If
        Cmd.Parameters.Add(New OleDbParameter("link", OleDbType.VarWChar))
        Cmd.Parameters("link").Size = 250
        If Me.link <> "" Then
            Cmd.Parameters("link").Value = Me.link
        Else
            Cmd.Parameters("link").Value = DBNull.Value
        End If
        Cmd.Parameters.Add(New OleDbParameter("description", OleDbType.VarWChar))
        Cmd.Parameters("description").Size = 250
        If Me.description <> "" Then
            Cmd.Parameters("description").Value = Me.description
        Else
            Cmd.Parameters("description").Value = DBNull.Value
        End If
        Cmd.Parameters.Add(New OleDbParameter("language", OleDbType.VarWChar))
        Cmd.Parameters("language").Size = 250
        If Me.language <> "" Then
            Cmd.Parameters("language").Value = Me.language
        Else
            Cmd.Parameters("language").Value = DBNull.Value
        End If
        Cmd.Parameters.Add(New OleDbParameter("managingEditor", OleDbType.VarWChar))
        Cmd.Parameters("managingEditor").Size = 250
        If Me.managingEditor <> "" Then
            Cmd.Parameters("managingEditor").Value = Me.managingEditor
        Else
            Cmd.Parameters("managingEditor").Value = DBNull.Value
        End If
        Cmd.Parameters.Add(New OleDbParameter("webMaster", OleDbType.VarWChar))
        Cmd.Parameters("webMaster").Size = 250
        If Me.webMaster <> "" Then
            Cmd.Parameters("webMaster").Value = Me.webMaster
        Else
            Cmd.Parameters("webMaster").Value = DBNull.Value
        End If
        Cmd.Parameters.Add(New OleDbParameter("pubDate", OleDbType.VarWChar))
        Cmd.Parameters("pubDate").Size = 250
        If Me.pubDate <> "" Then
            Cmd.Parameters("pubDate").Value = Me.pubDate
        Else
            Cmd.Parameters("pubDate").Value = DBNull.Value
        End If
        Cmd.Parameters.Add(New OleDbParameter("lastBuildDate", OleDbType.VarWChar))
        Cmd.Parameters("lastBuildDate").Size = 250
        If Me.lastBuildDate <> "" Then
            Cmd.Parameters("lastBuildDate").Value = Me.lastBuildDate
        Else
            Cmd.Parameters("lastBuildDate").Value = DBNull.Value
        End If
        Cmd.Parameters.Add(New OleDbParameter("category", OleDbType.VarWChar))
        Cmd.Parameters("category").Size = 250
        If Me.category <> "" Then
            Cmd.Parameters("category").Value = Me.category
        Else
            Cmd.Parameters("category").Value = DBNull.Value
        End If
        Cmd.Parameters.Add(New OleDbParameter("generator", OleDbType.VarWChar))
        Cmd.Parameters("generator").Size = 250
        If Me.generator <> "" Then
            Cmd.Parameters("generator").Value = Me.generator
        Else
            Cmd.Parameters("generator").Value = DBNull.Value
        End If
        Cmd.Parameters.Add(New OleDbParameter("docs", OleDbType.VarWChar))
        Cmd.Parameters("docs").Size = 250
        If Me.docs <> "" Then
            Cmd.Parameters("docs").Value = Me.docs
        Else
            Cmd.Parameters("docs").Value = DBNull.Value
        End If
        Cmd.Parameters.Add(New OleDbParameter("cloud", OleDbType.VarWChar))
        Cmd.Parameters("cloud").Size = 250
        If Me.cloud <> "" Then
            Cmd.Parameters("cloud").Value = Me.cloud
        Else
            Cmd.Parameters("cloud").Value = DBNull.Value
        End If
        Cmd.Parameters.Add(New OleDbParameter("ttl", OleDbType.VarWChar))
        Cmd.Parameters("ttl").Size = 250
        If Me.ttl <> "" Then
            Cmd.Parameters("ttl").Value = Me.ttl
        Else
            Cmd.Parameters("ttl").Value = DBNull.Value
        End If
        Cmd.Parameters.Add(New OleDbParameter("image_url", OleDbType.VarWChar))
        Cmd.Parameters("image_url").Size = 250
        If Me.image_url <> "" Then
            Cmd.Parameters("image_url").Value = Me.image_url
        Else
            Cmd.Parameters("image_url").Value = DBNull.Value
        End If
        Cmd.Parameters.Add(New OleDbParameter("image_link", OleDbType.VarWChar))
        Cmd.Parameters("image_link").Size = 250
        If Me.image_link <> "" Then
            Cmd.Parameters("image_link").Value = Me.image_link
        Else
            Cmd.Parameters("image_link").Value = DBNull.Value
        End If
        Cmd.Parameters.Add(New OleDbParameter("image_description", OleDbType.VarWChar))
        Cmd.Parameters("image_description").Size = 250
        If Me.image_description <> "" Then
            Cmd.Parameters("image_description").Value = Me.image_description
        Else
            Cmd.Parameters("image_description").Value = DBNull.Value
        End If
        Cmd.Parameters.Add(New OleDbParameter("image_title", OleDbType.VarWChar))
        Cmd.Parameters("image_title").Size = 250
        If Me.image_title <> "" Then
            Cmd.Parameters("image_title").Value = Me.image_title
        Else
            Cmd.Parameters("image_title").Value = DBNull.Value
        End If
        Cmd.Parameters.Add(New OleDbParameter("rating", OleDbType.VarWChar))
        Cmd.Parameters("rating").Size = 250
        If Me.rating <> "" Then
            Cmd.Parameters("rating").Value = Me.rating
        Else
            Cmd.Parameters("rating").Value = DBNull.Value
        End If
        Cmd.Parameters.Add(New OleDbParameter("textInput", OleDbType.VarWChar))
        Cmd.Parameters("textInput").Size = 250
        If Me.textInput <> "" Then
            Cmd.Parameters("textInput").Value = Me.textInput
        Else
            Cmd.Parameters("textInput").Value = DBNull.Value
        End If
        Cmd.Parameters.Add(New OleDbParameter("skipHours", OleDbType.VarWChar))
        Cmd.Parameters("skipHours").Size = 250
        If Me.skipHours <> "" Then
            Cmd.Parameters("skipHours").Value = Me.skipHours
        Else
            Cmd.Parameters("skipHours").Value = DBNull.Value
        End If
        Cmd.Parameters.Add(New OleDbParameter("skipDays", OleDbType.VarWChar))
        Cmd.Parameters("skipDays").Size = 250
        If Me.skipDays <> "" Then
            Cmd.Parameters("skipDays").Value = Me.skipDays
        Else
            Cmd.Parameters("skipDays").Value = DBNull.Value
        End If
        Cmd.Parameters.Add(New OleDbParameter("RssFeedID", OleDbType.Guid, 8, "RssFeedID"))
        Cmd.Parameters("RssFeedID").Value = Me.RssFeedID
        Cmd.Parameters.Add(New OleDbParameter("Sequence", OleDbType.Integer))
        Cmd.Parameters("Sequence").Value = Me.Sequence
        Cmd.Parameters.Add(New OleDbParameter("Encoding", OleDbType.VarWChar))
        Cmd.Parameters("Encoding").Size = 50
        If Me.Encoding <> "" Then
            Cmd.Parameters("Encoding").Value = Me.Encoding
        Else
            Cmd.Parameters("Encoding").Value = DBNull.Value
        End If
        Cmd.Parameters.Add(New OleDbParameter("MergeFeed", OleDbType.VarWChar))
        Cmd.Parameters("MergeFeed").Size = 250
        If Me.MergeFeed <> "" Then
            Cmd.Parameters("MergeFeed").Value = Me.MergeFeed
        Else
            Cmd.Parameters("MergeFeed").Value = DBNull.Value
        End If
        Cmd.Parameters.Add(New OleDbParameter("MergeSequence", OleDbType.Integer))
        Cmd.Parameters("MergeSequence").Value = Me.MergeSequence
        ' The open and the parameter setup above sit outside this Try, so an exception from them
        ' propagates instead of setting ErrorMessage.
        Try
            Cmd.ExecuteNonQuery()
            ' AddNew is set True before the id is read, so a failed identity lookup still returns
            ' True, with RssFeedRootID left at 0.
            AddNew = True
            ' No Closeconnection runs between the insert and this call. An owned connection
            ' therefore stays open, and @@IDENTITY is read in the same session as the INSERT.
            RssFeedRootID = GetNewId()
        Catch ex As OleDbException
            Dim S As String
            S = ex.Message
            AddNew = False
            ErrorMessage = ex.Message
        End Try

        Closeconnection()
    End Function

    'returns true if data was successfully retrieved, false otherwise
    Public Function Fetch(ByVal RssFeedRootID As Long) As Boolean
        ' Clear runs before anything else. A miss or an OleDbException therefore leaves every
        ' field at its default, except the id assigned just below.
        Try
            Clear()
            OpenConnection()
            Dim Cmd As New OleDbCommand
            Cmd.Connection = SqlConnection
            Cmd.CommandType = CommandType.Text
            ' The id is stored before the query. After a miss, RssFeedRootID still holds the
            ' requested value while every other field is empty.
            Me._RssFeedRootID = RssFeedRootID
            Dim Sql As String
            If ClsGlobal.IsSqlServer = False Then
                Sql = "Select * From RssFeedRoot where " & vbTab & vbTab & _
                        "RssFeedRootID = @RssFeedRootID"
            Else
                Sql = "Select * From RssFeedRoot where " & vbTab & vbTab & _
                        "RssFeedRootID = ?"
            End If
            Cmd = New OleDbCommand(Sql, SqlConnection)
            ' The key is bound as OleDbType.Double; being the only parameter, its position is
            ' unambiguous in either placeholder style.
            Cmd.Parameters.Add(New OleDbParameter("@RssFeedRootID", OleDbType.Double, 0, "RssFeedRootID"))
            Cmd.Parameters("@RssFeedRootID").Value = RssFeedRootID
            Dim Da As New OleDbDataAdapter(Cmd)
            Dim Ds As New DataSet()
            Da.Fill(Ds)
            If Ds.Tables.Count > 0 Then
                Dim R As DataView = Ds.Tables(0).DefaultView
                ' Exactly one row counts as found. Any other count returns False with the cleared
                ' fields. If the fill returns no table, the result keeps its default of False.
                If R.Count = 1 Then
                    ' Each column is copied only when it is not NULL, so a NULL keeps the default
                    ' set by Clear. Convert.ToInt32 raises OverflowException for ids outside Int32
                    ' range, and the OleDbException handler does not catch that.
                    If IsDBNull(R.Item(0).Item("RssFeedRootID")) = False Then
                        RssFeedRootID = Convert.ToInt32(R.Item(0).Item("RssFeedRootID"))
                    End If
                    If IsDBNull(R.Item(0).Item("title")) = False Then
                        Me.title = Convert.ToString(R.Item(0).Item("title"))
                    End If
                    If IsDBNull(R.Item(0).Item("link")) = False Then
                        Me.link = Convert.ToString(R.Item(0).Item("link"))
                    End If
                    If IsDBNull(R.Item(0).Item("description")) = False Then
                        Me.description = Convert.ToString(R.Item(0).Item("description"))
                    End If
                    If IsDBNull(R.Item(0).Item("language")) = False Then
                        Me.language = Convert.ToString(R.Item(0).Item("language"))
                    End If
                    If IsDBNull(R.Item(0).Item("managingEditor")) = False Then
                        Me.managingEditor = Convert.ToString(R.Item(0).Item("managingEditor"))
                    End If
                    If IsDBNull(R.Item(0).Item("webMaster")) = False Then
                        Me.webMaster = Convert.ToString(R.Item(0).Item("webMaster"))
                    End If
                    If IsDBNull(R.Item(0).Item("pubDate")) = False Then
                        Me.pubDate = Convert.ToString(R.Item(0).Item("pubDate"))
                    End If
                    If IsDBNull(R.Item(0).Item("lastBuildDate")) = False Then
                        Me.lastBuildDate = Convert.ToString(R.Item(0).Item("lastBuildDate"))
                    End If
                    If IsDBNull(R.Item(0).Item("category")) = False Then
                        Me.category = Convert.ToString(R.Item(0).Item("category"))
                    End If
                    If IsDBNull(R.Item(0).Item("generator")) = False Then
                        Me.generator = Convert.ToString(R.Item(0).Item("generator"))
                    End If
                    If IsDBNull(R.Item(0).Item("docs")) = False Then
                        Me.docs = Convert.ToString(R.Item(0).Item("docs"))
                    End If
                    If IsDBNull(R.Item(0).Item("cloud")) = False Then
                        Me.cloud = Convert.ToString(R.Item(0).Item("cloud"))
                    End If
                    If IsDBNull(R.Item(0).Item("ttl")) = False Then
                        Me.ttl = Convert.ToString(R.Item(0).Item("ttl"))
                    End If
                    If IsDBNull(R.Item(0).Item("image_url")) = False Then
                        Me.image_url = Convert.ToString(R.Item(0).Item("image_url"))
                    End If
                    If IsDBNull(R.Item(0).Item("image_link")) = False Then
                        Me.image_link = Convert.ToString(R.Item(0).Item("image_link"))
                    End If
                    If IsDBNull(R.Item(0).Item("image_description")) = False Then
                        Me.image_description = Convert.ToString(R.Item(0).Item("image_description"))
                    End If
                    If IsDBNull(R.Item(0).Item("image_title")) = False Then
                        Me.image_title = Convert.ToString(R.Item(0).Item("image_title"))
                    End If
                    If IsDBNull(R.Item(0).Item("rating")) = False Then
                        Me.rating = Convert.ToString(R.Item(0).Item("rating"))
                    End If
                    If IsDBNull(R.Item(0).Item("textInput")) = False Then
                        Me.textInput = Convert.ToString(R.Item(0).Item("textInput"))
                    End If
                    If IsDBNull(R.Item(0).Item("skipHours")) = False Then
                        Me.skipHours = Convert.ToString(R.Item(0).Item("skipHours"))
                    End If
                    If IsDBNull(R.Item(0).Item("skipDays")) = False Then
                        Me.skipDays = Convert.ToString(R.Item(0).Item("skipDays"))
                    End If
                    If IsDBNull(R.Item(0).Item("RssFeedID")) = False Then
                        ' The stored value is turned into text by GuidConverter and parsed back
                        ' into a Guid. This works whatever object type the provider returns, as
                        ' long as its text form is a valid Guid.
                        Dim guidconv As New GuidConverter
                        Me.RssFeedID = New Guid(guidconv.ConvertToString(R.Item(0).Item("RssFeedID")))
                    End If
                    If IsDBNull(R.Item(0).Item("Sequence")) = False Then
                        Me.Sequence = Convert.ToInt32(R.Item(0).Item("Sequence"))
                    End If
                    If IsDBNull(R.Item(0).Item("Encoding")) = False Then
                        Me.Encoding = Convert.ToString(R.Item(0).Item("Encoding"))
                    End If
                    If IsDBNull(R.Item(0).Item("MergeFeed")) = False Then
                        Me.MergeFeed = Convert.ToString(R.Item(0).Item("MergeFeed"))
                    End If
                    If IsDBNull(R.Item(0).Item("MergeSequence")) = False Then
                        Me.MergeSequence = Convert.ToInt32(R.Item(0).Item("MergeSequence"))
                    End If
                    Dim X As New CryptoCore

                    Fetch = True
                Else
                    Fetch = False
                End If
            End If
        Catch ex As OleDbException
            ' Only provider errors land here. The connection handling after the Try still runs,
            ' and the fields keep whatever had been copied before the failure.
            ErrorMessage = ex.Message
            Fetch = False
        End Try
        Closeconnection()
    End Function

    Sub DefaultRestore()
    End Sub

    ''' <summary>
    ''' Checks the fields in a fixed order and stops at the first one that is too long, so only that
    ''' field's message reaches ErrorMessage. For example, a 251-character title and a 300-character
    ''' link report only the title. The limits are 250 for each text column and 50 for Encoding.
    ''' </summary>
    Function CheckData() As Boolean
        If title.Length > 250 Then
            ErrorMessage = "title can have maximum 250 characters"
            CheckData = False
            Exit Function
        End If
        If link.Length > 250 Then
            ErrorMessage = "link can have maximum 250 characters"
            CheckData = False
            Exit Function
        End If
        If description.Length > 250 Then
            ErrorMessage = "description can have maximum 250 characters"
            CheckData = False
            Exit Function
        End If
        If language.Length > 250 Then
            ErrorMessage = "language can have maximum 250 characters"
            CheckData = False
            Exit Function
        End If
        If managingEditor.Length > 250 Then
            ErrorMessage = "managingEditor can have maximum 250 characters"
            CheckData = False
            Exit Function
        End If
        If webMaster.Length > 250 Then
            ErrorMessage = "webMaster can have maximum 250 characters"
            CheckData = False
            Exit Function
        End If
        If pubDate.Length > 250 Then
            ErrorMessage = "pubDate can have maximum 250 characters"
            CheckData = False
            Exit Function
        End If
        If lastBuildDate.Length > 250 Then
            ErrorMessage = "lastBuildDate can have maximum 250 characters"
            CheckData = False
            Exit Function
        End If
        If category.Length > 250 Then
            ErrorMessage = "category can have maximum 250 characters"
            CheckData = False
            Exit Function
        End If
        If generator.Length > 250 Then
            ErrorMessage = "generator can have maximum 250 characters"
            CheckData = False
            Exit Function
        End If
        If docs.Length > 250 Then
            ErrorMessage = "docs can have maximum 250 characters"
            CheckData = False
            Exit Function
        End If
        If cloud.Length > 250 Then
            ErrorMessage = "cloud can have maximum 250 characters"
            CheckData = False
            Exit Function
        End If
        If ttl.Length > 250 Then
            ErrorMessage = "ttl can have maximum 250 characters"
            CheckData = False
            Exit Function
        End If
        If image_url.Length > 250 Then
            ErrorMessage = "image_url can have maximum 250 characters"
            CheckData = False
            Exit Function
        End If
        If image_link.Length > 250 Then
            ErrorMessage = "image_link can have maximum 250 characters"
            CheckData = False
            Exit Function
        End If
        If image_description.Length > 250 Then
            ErrorMessage = "image_description can have maximum 250 characters"
            CheckData = False
            Exit Function
        End If
        If image_title.Length > 250 Then
            ErrorMessage = "image_title can have maximum 250 characters"
            CheckData = False
            Exit Function
        End If
        If rating.Length > 250 Then
            ErrorMessage = "rating can have maximum 250 characters"
            CheckData = False
            Exit Function
        End If
        If textInput.Length > 250 Then
            ErrorMessage = "textInput can have maximum 250 characters"
            CheckData = False
            Exit Function
        End If
        If skipHours.Length > 250 Then
            ErrorMessage = "skipHours can have maximum 250 characters"
            CheckData = False
            Exit Function
        End If
        If skipDays.Length > 250 Then
            ErrorMessage = "skipDays can have maximum 250 characters"
            CheckData = False
            Exit Function
        End If
        If Encoding.Length > 50 Then
            ErrorMessage = "Encoding can have maximum 50 characters"
            CheckData = False
            Exit Function
        End If
        If MergeFeed.Length > 250 Then
            ErrorMessage = "MergeFeed can have maximum 250 characters"
            CheckData = False
            Exit Function
        End If
        Return True
    End Function


    Public Property RssFeedRootID() As Long
        Get
            RssFeedRootID = _RssFeedRootID
        End Get
        Set(ByVal Value As Long)
            _RssFeedRootID = Value
        End Set
    End Property

    ''' <summary>
    ''' The getter treats Nothing, and by VB string comparison also "", as unset and stores "". The
    ''' property therefore never returns Nothing, and every other text property below follows the
    ''' same pattern.
    ''' </summary>
    Public Property title() As String
        Get
            If _title = Nothing Then _title = ""
            Return _title
        End Get
        Set(ByVal Value As String)
            _title = Value
        End Set
    End Property

    Public Property link() As String
        Get
            If _link = Nothing Then _link = ""
            Return _link
        End Get
        Set(ByVal Value As String)
            _link = Value
        End Set
    End Property

    Public Property description() As String
        Get
            If _description = Nothing Then _description = ""
            Return _description
        End Get
        Set(ByVal Value As String)
            _description = Value
        End Set
    End Property

    Public Property language() As String
        Get
            If _language = Nothing Then _language = ""
            Return _language
        End Get
        Set(ByVal Value As String)
            _language = Value
        End Set
    End Property

    Public Property managingEditor() As String
        Get
            If _managingEditor = Nothing Then _managingEditor = ""
            Return _managingEditor
        End Get
        Set(ByVal Value As String)
            _managingEditor = Value
        End Set
    End Property

    Public Property webMaster() As String
        Get
            If _webMaster = Nothing Then _webMaster = ""
            Return _webMaster
        End Get
        Set(ByVal Value As String)
            _webMaster = Value
        End Set
    End Property

    Public Property pubDate() As String
        Get
            If _pubDate = Nothing Then _pubDate = ""
            Return _pubDate
        End Get
        Set(ByVal Value As String)
            _pubDate = Value
        End Set
    End Property

    Public Property lastBuildDate() As String
        Get
            If _lastBuildDate = Nothing Then _lastBuildDate = ""
            Return _lastBuildDate
        End Get
        Set(ByVal Value As String)
            _lastBuildDate = Value
        End Set
    End Property

    Public Property category() As String
        Get
            If _category = Nothing Then _category = ""
            Return _category
        End Get
        Set(ByVal Value As String)
            _category = Value
        End Set
    End Property

    Public Property generator() As String
        Get
            If _generator = Nothing Then _generator = ""
            Return _generator
        End Get
        Set(ByVal Value As String)
            _generator = Value
        End Set
    End Property

    Public Property docs() As String
        Get
            If _docs = Nothing Then _docs = ""
            Return _docs
        End Get
        Set(ByVal Value As String)
            _docs = Value
        End Set
    End Property

    Public Property cloud() As String
        Get
            If _cloud = Nothing Then _cloud = ""
            Return _cloud
        End Get
        Set(ByVal Value As String)
            _cloud = Value
        End Set
    End Property

    Public Property ttl() As String
        Get
            If _ttl = Nothing Then _ttl = ""
            Return _ttl
        End Get
        Set(ByVal Value As String)
            _ttl = Value
        End Set
    End Property

    Public Property image_url() As String
        Get
            If _image_url = Nothing Then _image_url = ""
            Return _image_url
        End Get
        Set(ByVal Value As String)
            _image_url = Value
        End Set
    End Property

    Public Property image_link() As String
        Get
            If _image_link = Nothing Then _image_link = ""
            Return _image_link
        End Get
        Set(ByVal Value As String)
            _image_link = Value
        End Set
    End Property

    Public Property image_description() As String
        Get
            If _image_description = Nothing Then _image_description = ""
            Return _image_description
        End Get
        Set(ByVal Value As String)
            _image_description = Value
        End Set
    End Property

    Public Property image_title() As String
        Get
            If _image_title = Nothing Then _image_title = ""
            Return _image_title
        End Get
        Set(ByVal Value As String)
            _image_title = Value
        End Set
    End Property

    Public Property rating() As String
        Get
            If _rating = Nothing Then _rating = ""
            Return _rating
        End Get
        Set(ByVal Value As String)
            _rating = Value
        End Set
    End Property

    Public Property textInput() As String
        Get
            If _textInput = Nothing Then _textInput = ""
            Return _textInput
        End Get
        Set(ByVal Value As String)
            _textInput = Value
        End Set
    End Property

    Public Property skipHours() As String
        Get
            If _skipHours = Nothing Then _skipHours = ""
            Return _skipHours
        End Get
        Set(ByVal Value As String)
            _skipHours = Value
        End Set
    End Property

    Public Property skipDays() As String
        Get
            If _skipDays = Nothing Then _skipDays = ""
            Return _skipDays
        End Get
        Set(ByVal Value As String)
            _skipDays = Value
        End Set
    End Property

    ''' <summary>
    ''' Plain storage with no normalising; Clear sets Guid.Empty, which Update and AddNew then write
    ''' as a real value.
    ''' </summary>
    Public Property RssFeedID() As Guid
        Get
            RssFeedID = _RssFeedID
        End Get
        Set(ByVal Value As Guid)
            _RssFeedID = Value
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

    Public Property Encoding() As String
        Get
            If _Encoding = Nothing Then _Encoding = ""
            Return _Encoding
        End Get
        Set(ByVal Value As String)
            _Encoding = Value
        End Set
    End Property

    Public Property MergeFeed() As String
        Get
            If _MergeFeed = Nothing Then _MergeFeed = ""
            Return _MergeFeed
        End Get
        Set(ByVal Value As String)
            _MergeFeed = Value
        End Set
    End Property

    Public Property MergeSequence() As Long
        Get
            MergeSequence = _MergeSequence
        End Get
        Set(ByVal Value As Long)
            _MergeSequence = Value
        End Set
    End Property

    Function BeforeUpdate() As Boolean
        BeforeUpdate = True
    End Function

    ''' <summary>
    ''' Removes every row of the table, with no condition and no confirmation. Errors from the
    ''' provider become False with ErrorMessage set.
    ''' </summary>
    Public Function DeleteAll() As Boolean
        Try
            OpenConnection()
            Dim Cmd As OleDbCommand
            Dim SQLstring As String
            SQLstring = "Delete From RssFeedRoot "
            Cmd = New OleDbCommand(SQLstring, SqlConnection)
            Cmd.ExecuteNonQuery()
            DeleteAll = True
        Catch ex As OleDbException
            DeleteAll = False
            ErrorMessage = ex.Message
        End Try
        Closeconnection()
    End Function
    ''' <summary>
    ''' Removes rows whose key equals the current RssFeedRootID. The result is True even when no row
    ''' matched, for example after Clear, when the id is 0.
    ''' </summary>
    Public Function Delete() As Boolean
        Try
            OpenConnection()
            Dim Cmd As OleDbCommand
            Dim SQLstring As String
            SQLstring = "Delete From RssFeedRoot Where "
            If ClsGlobal.IsSqlServer = False Then
                SQLstring &= " RssFeedRootID = @RssFeedRootID"
            Else
                SQLstring &= " RssFeedRootID = ?"
            End If
            Cmd = New OleDbCommand(SQLstring, SqlConnection)
            ' Bound as a Double like the key in Fetch. With a single parameter, named and ?
            ' placeholders bind the same way.
            Cmd.Parameters.Add(New OleDbParameter("RssFeedRootID", OleDbType.Double, 0, "RssFeedRootID"))
            Cmd.Parameters("RssFeedRootID").Value = Me.RssFeedRootID
            Cmd.ExecuteNonQuery()
            Delete = True
        Catch ex As OleDbException
            Delete = False
            ErrorMessage = ex.Message
        End Try
        Closeconnection()
    End Function

    'returns the last inserted Id or 0 if error
    Private Function GetNewId() As Long
        ' Reads the identity created by the last insert. An error returns 0, and so does a fill
        ' that returns no table, because the Long result keeps its default.
        Try
            Dim R As DataView
            OpenConnection()
            Dim Cmd As New OleDbCommand
            Cmd.Connection = SqlConnection
            Cmd.CommandType = CommandType.Text
            Dim Sql As String
            ' @@IDENTITY returns the last identity generated on the current connection, so the
            ' value means something only right after an INSERT made on that same connection.
            Sql = "Select @@IDENTITY as MaxID"
            Cmd = New OleDbCommand(Sql, SqlConnection)
            Dim Da As New OleDbDataAdapter(Cmd)
            Dim Ds As New DataSet()
            Da.Fill(Ds)
            If Ds.Tables.Count > 0 Then
                R = Ds.Tables(0).DefaultView
                If R.Count = 1 Then
                    ' A NULL MaxID, as when nothing was inserted on this connection, makes
                    ' Convert.ToInt32 throw. The empty Catch then leaves the result at 0.
                    GetNewId = Convert.ToInt32(R.Item(0).Item("MaxID"))
                Else
                    GetNewId = 0
                End If
            End If
        Catch
        End Try
        Closeconnection()
    End Function
    ''' <summary>
    ''' Ensures the instance holds a record. If the table is empty, it inserts one with the current
    ''' field values and Sequence 0, which AddNew then replaces with 1. Otherwise it loads the first
    ''' row of the cached view.
    ''' </summary>
    Function FetchFirst() As Boolean
        If DvwRssFeedRoot.Count = 0 Then
            GetDefaulValues()
            FetchFirst = AddNew()
        Else
            ' Takes the first row in the view's current order. If GetNewSequence has already
            ' sorted the cached view, this is the row with the lowest Sequence.
            FetchFirst = Fetch(CInt(DvwRssFeedRoot(0).Item("RssFeedRootID")))
        End If
    End Function
    ''' <summary>
    ''' Defaults for a new record, applied by FetchFirst before its insert and at the end of Clear.
    ''' </summary>
    Sub GetDefaulValues()
        Me.Sequence = 0
        Me.MergeSequence = 0
    End Sub
    ''' <summary>
    ''' Resets every field so that Fetch and ImportDataView start each row from the same empty
    ''' state: text to "", the Guid to empty and the numbers to 0.
    ''' </summary>
    Sub Clear()
        Me.RssFeedRootID = 0
        Me.title = ""
        Me.link = ""
        Me.description = ""
        Me.language = ""
        Me.managingEditor = ""
        Me.webMaster = ""
        Me.pubDate = ""
        Me.lastBuildDate = ""
        Me.category = ""
        Me.generator = ""
        Me.docs = ""
        Me.cloud = ""
        Me.ttl = ""
        Me.image_url = ""
        Me.image_link = ""
        Me.image_description = ""
        Me.image_title = ""
        Me.rating = ""
        Me.textInput = ""
        Me.skipHours = ""
        Me.skipDays = ""
        Me.RssFeedID = Guid.Empty
        Me.Sequence = 0
        Me.Encoding = ""
        Me.MergeFeed = ""
        Me.MergeSequence = 0
        GetDefaulValues()
    End Sub
    Sub SaveAll()
    End Sub
    ''' <summary>
    ''' Reloads the cached list from the database with the current SqlSpecial. This discards any
    ''' sort or filter that had been applied to the previous view.
    ''' </summary>
    Sub ResetList()
        GlDataView = GetListRssFeedRoot()
    End Sub
    ''' <summary>
    ''' Loads the list on first read and returns the shared cached view after that.
    ''' </summary>
    Property DvwRssFeedRoot() As DataView
        Get
            If GlDataView Is Nothing Then
                GlDataView = GetListRssFeedRoot()
            End If
            Return GlDataView
        End Get
        Set(ByVal Value As DataView)
            ' An assigned value is discarded after a message box is shown. The cache only changes
            ' through GetListRssFeedRoot and ResetList.
            MsgBox("Unexpected")
        End Set
    End Property
    ''' <summary>
    ''' Returns one more than the highest stored Sequence, or 1 when the table is empty. Any failure
    ''' shows a message box and returns the Long default of 0.
    ''' </summary>
    Private Function GetNewSequence() As Long
        Try
            ' The list is reloaded first, so rows added by other instances since the last read are
            ' counted.
            ResetList()
            OpenConnection()
            If GlDataView.Count = 0 Then
                GetNewSequence = 1
                ' Exit Try jumps past the sort to Closeconnection, keeping the result of 1.
                Exit Try
            End If
            ' Sorting ascending puts the highest Sequence last. For example, 3, 1 and 7 sort to 1,
            ' 3, 7; the last row gives 7, and the result is 8. The sort stays on the shared cached
            ' view.
            GlDataView.Sort = "Sequence"
            GetNewSequence = Convert.ToInt64(GlDataView.Item(GlDataView.Count - 1).Item("Sequence"))
            GetNewSequence = GetNewSequence + 1
        Catch ex As Exception
            ' This also covers a list that failed to load, since a Nothing view makes the Count
            ' check above throw.
            MsgBox(ex.Message)
        End Try
        Closeconnection()
    End Function
    ''' <summary>
    ''' For each source row, tries Fetch with id 0. Only when that finds nothing does it copy the
    ''' row's non-NULL columns that exist in the source into the fields, then insert them with
    ''' AddNew.
    ''' </summary>
    Function ImportDataView(ByVal Dvw As DataView)
        NoNewGuid = True
        For L = 0 To Dvw.Count - 1
            ' The id is reset first, so the record added for the previous row is not found again.
            ' Fetch also clears all fields, so no value carries over from the previous row.
            RssFeedRootID = 0
            ' Fetch(0) succeeds only if a stored row has key 0. In that case the source row is
            ' skipped entirely.
            If Fetch(RssFeedRootID) = False Then
                ' The copied id does not survive: AddNew replaces RssFeedRootID with the generated
                ' identity. Likewise, any Sequence copied below is replaced by GetNewSequence.
                If FieldExist("RssFeedRootID", Dvw) Then
                    If IsDBNull(Dvw.Item(L).Item("RssFeedRootID")) = False Then
                        Me.RssFeedRootID = Dvw.Item(L).Item("RssFeedRootID")
                    End If
                End If
                If FieldExist("title", Dvw) Then
                    If IsDBNull(Dvw.Item(L).Item("title")) = False Then
                        ' With Option Strict Off, these assignments convert the cell value at run
                        ' time. A value that cannot be converted throws, and nothing in this loop
                        ' catches it.
                        Me.title = Dvw.Item(L).Item("title")
                    End If
                End If
                If FieldExist("link", Dvw) Then
                    If IsDBNull(Dvw.Item(L).Item("link")) = False Then
                        Me.link = Dvw.Item(L).Item("link")
                    End If
                End If
                If FieldExist("description", Dvw) Then
                    If IsDBNull(Dvw.Item(L).Item("description")) = False Then
                        Me.description = Dvw.Item(L).Item("description")
                    End If
                End If
                If FieldExist("language", Dvw) Then
                    If IsDBNull(Dvw.Item(L).Item("language")) = False Then
                        Me.language = Dvw.Item(L).Item("language")
                    End If
                End If
                If FieldExist("managingEditor", Dvw) Then
                    If IsDBNull(Dvw.Item(L).Item("managingEditor")) = False Then
                        Me.managingEditor = Dvw.Item(L).Item("managingEditor")
                    End If
                End If
                If FieldExist("webMaster", Dvw) Then
                    If IsDBNull(Dvw.Item(L).Item("webMaster")) = False Then
                        Me.webMaster = Dvw.Item(L).Item("webMaster")
                    End If
                End If
                If FieldExist("pubDate", Dvw) Then
                    If IsDBNull(Dvw.Item(L).Item("pubDate")) = False Then
                        Me.pubDate = Dvw.Item(L).Item("pubDate")
                    End If
                End If
                If FieldExist("lastBuildDate", Dvw) Then
                    If IsDBNull(Dvw.Item(L).Item("lastBuildDate")) = False Then
                        Me.lastBuildDate = Dvw.Item(L).Item("lastBuildDate")
                    End If
                End If
                If FieldExist("category", Dvw) Then
                    If IsDBNull(Dvw.Item(L).Item("category")) = False Then
                        Me.category = Dvw.Item(L).Item("category")
                    End If
                End If
                If FieldExist("generator", Dvw) Then
                    If IsDBNull(Dvw.Item(L).Item("generator")) = False Then
                        Me.generator = Dvw.Item(L).Item("generator")
                    End If
                End If
                If FieldExist("docs", Dvw) Then
                    If IsDBNull(Dvw.Item(L).Item("docs")) = False Then
                        Me.docs = Dvw.Item(L).Item("docs")
                    End If
                End If
                If FieldExist("cloud", Dvw) Then
                    If IsDBNull(Dvw.Item(L).Item("cloud")) = False Then
                        Me.cloud = Dvw.Item(L).Item("cloud")
                    End If
                End If
                If FieldExist("ttl", Dvw) Then
                    If IsDBNull(Dvw.Item(L).Item("ttl")) = False Then
                        Me.ttl = Dvw.Item(L).Item("ttl")
                    End If
                End If
                If FieldExist("image_url", Dvw) Then
                    If IsDBNull(Dvw.Item(L).Item("image_url")) = False Then
                        Me.image_url = Dvw.Item(L).Item("image_url")
                    End If
                End If
                If FieldExist("image_link", Dvw) Then
                    If IsDBNull(Dvw.Item(L).Item("image_link")) = False Then
                        Me.image_link = Dvw.Item(L).Item("image_link")
                    End If
                End If
                If FieldExist("image_description", Dvw) Then
                    If IsDBNull(Dvw.Item(L).Item("image_description")) = False Then
                        Me.image_description = Dvw.Item(L).Item("image_description")
                    End If
                End If
                If FieldExist("image_title", Dvw) Then
                    If IsDBNull(Dvw.Item(L).Item("image_title")) = False Then
                        Me.image_title = Dvw.Item(L).Item("image_title")
                    End If
                End If
                If FieldExist("rating", Dvw) Then
                    If IsDBNull(Dvw.Item(L).Item("rating")) = False Then
                        Me.rating = Dvw.Item(L).Item("rating")
                    End If
                End If
                If FieldExist("textInput", Dvw) Then
                    If IsDBNull(Dvw.Item(L).Item("textInput")) = False Then
                        Me.textInput = Dvw.Item(L).Item("textInput")
                    End If
                End If
                If FieldExist("skipHours", Dvw) Then
                    If IsDBNull(Dvw.Item(L).Item("skipHours")) = False Then
                        Me.skipHours = Dvw.Item(L).Item("skipHours")
                    End If
                End If
                If FieldExist("skipDays", Dvw) Then
                    If IsDBNull(Dvw.Item(L).Item("skipDays")) = False Then
                        Me.skipDays = Dvw.Item(L).Item("skipDays")
                    End If
                End If
                If FieldExist("RssFeedID", Dvw) Then
                    If IsDBNull(Dvw.Item(L).Item("RssFeedID")) = False Then
                        ' The cell is read as text and parsed, so the source column must hold a
                        ' Guid string or a value whose CStr form is one.
                        Me.RssFeedID = New Guid(CStr(Dvw.Item(L).Item("RssFeedID")))
                    End If
                End If
                If FieldExist("Sequence", Dvw) Then
                    If IsDBNull(Dvw.Item(L).Item("Sequence")) = False Then
                        Me.Sequence = Dvw.Item(L).Item("Sequence")
                    End If
                End If
                If FieldExist("Encoding", Dvw) Then
                    If IsDBNull(Dvw.Item(L).Item("Encoding")) = False Then
                        Me.Encoding = Dvw.Item(L).Item("Encoding")
                    End If
                End If
                If FieldExist("MergeFeed", Dvw) Then
                    If IsDBNull(Dvw.Item(L).Item("MergeFeed")) = False Then
                        Me.MergeFeed = Dvw.Item(L).Item("MergeFeed")
                    End If
                End If
                If FieldExist("MergeSequence", Dvw) Then
                    If IsDBNull(Dvw.Item(L).Item("MergeSequence")) = False Then
                        Me.MergeSequence = Dvw.Item(L).Item("MergeSequence")
                    End If
                End If
                ' The result of AddNew is not checked. A row that fails validation or the insert
                ' is passed over, with its message left in ErrorMessage, and the next Fetch clears
                ' the fields.
                AddNew()
            End If
        Next
        ' Reached only when every row completes without an exception. An exception leaves
        ' NoNewGuid set to True.
        NoNewGuid = False
    End Function
    ''' <summary>
    ''' Matches a name against the underlying table's columns, ignoring case; for example, "TITLE"
    ''' matches a column named "title". When nothing matches, the loop ends and the function returns
    ''' the Boolean default, False.
    ''' </summary>
    Function FieldExist(ByVal Name As String, ByVal dvw As DataView) As Boolean
        For L = 0 To dvw.Table.Columns.Count - 1
            If Name.ToUpper = dvw.Table.Columns(L).ColumnName.ToUpper Then Return True
        Next
    End Function
    ''' <summary>
    ''' True while ImportDataView is running, and reset to False only when the import finishes
    ''' without an exception.
    ''' </summary>
    Property NoNewGuid() As Boolean
        Get
            Return _noNewguid
        End Get
        Set(ByVal value As Boolean)
            _noNewguid = value
        End Set
    End Property

End Class
