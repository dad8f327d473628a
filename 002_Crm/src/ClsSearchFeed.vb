' Reads and writes rows of the SearchFeed table through OLE DB. The object holds one record's
' columns in properties: Fetch fills them, and AddNew, Update and Delete write them back, keyed by
' SearchFeedID. The database methods pair OpenConnection with Closeconnection around their
' commands. The connection is opened and closed privately only when _forcenew is set, either by
' the constructor or by a connection string containing "Server=tcp"; otherwise it comes from
' ClsGlobal.GetConnection. A cached DataView of the list backs FetchFirst and DvwSearchFeed, and
' GetListSearchFeed or ResetList refreshes it. Failures mostly come back as False with the text in
' ErrorMessage.
Option Strict Off
Option Explicit On 
Imports System.ComponentModel
Imports System.Data.OleDb
Public Class ClsSearchFeed
    Public XmlFileName As String
    ''' <summary>
    ''' Cached result of the last GetListSearchFeed call; DvwSearchFeed loads it on first read and
    ''' ResetList reloads it.
    ''' </summary>
    Private GlDataView As DataView
    Private _SearchFeedID As Guid
    Private _NameSearch As String = ""
    Private _UrlSearch As String = ""
    Private _UrlSearchNext As String = ""
    Private _Website As String = ""
    ''' <summary>
    ''' OpenConnection replaces this on each call, either with a new connection or with the one from
    ''' ClsGlobal.GetConnection, unless _forcenew is set and it is already open.
    ''' </summary>
    Public SqlConnection As New OleDbConnection
    Public ErrorMessage As String, TheConnectionString As String
    Private _ConnectionStringDatabase As String = ""
    ''' <summary>
    ''' When True, OpenConnection builds and opens its own connection and Closeconnection closes it;
    ''' once OpenConnection sees "Server=tcp" in the connection string it stays True for the life of
    ''' the object.
    ''' </summary>
    Private _forcenew As Boolean
    ''' <summary>
    ''' When not empty, replaces the default select in GetListSearchFeed; any Criteria is still
    ''' appended after it with " Where ".
    ''' </summary>
    Private _SqlSpecial As String = ""
    Public Property ConnectionStringDatabase() As String
        Get
            Return _ConnectionStringDatabase
        End Get
        Set(ByVal Value As String)
            _ConnectionStringDatabase = Value
        End Set
    End Property
    ''' <summary>
    ''' fore presets _forcenew; OpenConnection may still turn it on later from the connection
    ''' string.
    ''' </summary>
    Public Sub New(ByVal ConnectionString As String, ByVal fore As Boolean)
        _forcenew = fore
        _ConnectionStringDatabase = ConnectionString
    End Sub
    ''' <summary>
    ''' Leaves _forcenew False, so the connection comes from ClsGlobal.GetConnection unless the
    ''' string contains "Server=tcp".
    ''' </summary>
    Public Sub New(ByVal ConnectionString As String)
        _ConnectionStringDatabase = ConnectionString
    End Sub
    ''' <summary>
    ''' With ConnectionStringDatabase empty, OpenConnection falls back to
    ''' ClsGlobal.GetConnectionString or ClsGlobal.GetConnection().
    ''' </summary>
    Public Sub New()
    End Sub
    ''' <summary>
    ''' Returns True when the table has at least one row, reading a single id with Top 1; any
    ''' exception, including a failed connection, yields False instead of being thrown.
    ''' </summary>
    Public Function HasItems() As Boolean
        Try
            OpenConnection()
            Dim cmd As OleDbCommand, da As OleDbDataAdapter, ds As DataSet, dvw As DataView
            cmd = New OleDbCommand
            cmd.Connection = SqlConnection
            cmd.CommandType = CommandType.Text
            cmd.CommandText = "Select Top 1 SearchFeedID from SearchFeed"
            da = New OleDbDataAdapter(cmd)
            ds = New DataSet
            da.Fill(ds)
            ' With no result table the function value is never assigned and keeps its default
            ' False.
            If ds.Tables.Count > 0 Then
                dvw = ds.Tables(0).DefaultView
                If dvw.Count > 0 Then
                    HasItems = True
                Else
                    HasItems = False
                End If
            End If
            Closeconnection()
        Catch
            Closeconnection()
            HasItems = False
        End Try
    End Function
    Public Property SqlSpecial() As String
        Get
            Return _SqlSpecial
        End Get
        Set(ByVal Value As String)
            _SqlSpecial = Value
        End Set
    End Property
    ''' <summary>
    ''' Criteria is raw SQL placed after Where; for example Criteria "Website = 'x'" with no
    ''' SqlSpecial gives "Select  SearchFeed.* From SearchFeed  Where Website = 'x'". The view is
    ''' also stored in GlDataView, so DvwSearchFeed and FetchFirst see this filtered list until
    ''' ResetList runs.
    ''' </summary>
    Public Function GetListSearchFeed(Optional ByVal Criteria As String = "") As DataView
        OpenConnection()
        Dim cmd As New OleDbCommand, da As OleDbDataAdapter, ds As DataSet
        Dim dvw As DataView = Nothing
        Dim strCmd As String
        cmd.Connection = SqlConnection
        cmd.CommandType = CommandType.Text
        If SqlSpecial = "" Then
            strCmd = "Select  SearchFeed.* "
            strCmd += "From SearchFeed "
        Else
            strCmd = SqlSpecial
        End If

        If Criteria <> "" Then
            strCmd += " Where " & Criteria
        End If
        ' SQL goes unchanged only when the connection string equals ClsGlobal.ConnectionDatabase;
        ' any other connection string gets the text passed through ClsGlobal.AdaptSql first.
        If ConnectionStringDatabase = ClsGlobal.ConnectionDatabase Then
            cmd.CommandText = strCmd
        Else
            cmd.CommandText = ClsGlobal.AdaptSql(strCmd)
        End If

        da = New OleDbDataAdapter(cmd)
        ds = New DataSet
        ' A failed fill is not turned into a return value here: the connection is closed and the
        ' exception reaches the caller.
        Try
            da.Fill(ds)
        Catch
            Closeconnection()
            Throw
        End Try
        If ds.Tables.Count > 0 Then
            dvw = ds.Tables(0).DefaultView
        End If
        GlDataView = dvw
        GetListSearchFeed = dvw
        Closeconnection()
    End Function
    ''' <summary>
    ''' Only connections opened in the _forcenew path of OpenConnection are closed here; a
    ''' connection obtained from ClsGlobal.GetConnection is left in whatever state it is.
    ''' </summary>
    Public Function Closeconnection()
        If _forcenew And SqlConnection.State = ConnectionState.Open Then
            SqlConnection.Close()
        End If
    End Function
    ''' <summary>
    ''' Resolves the connection string from ConnectionStringDatabase, falling back to
    ''' ClsGlobal.GetConnectionString, then chooses between a private connection and
    ''' ClsGlobal.GetConnection.
    ''' </summary>
    Private Sub OpenConnection()
        Dim connxstring As String
        If ConnectionStringDatabase = "" Then
            connxstring = ClsGlobal.GetConnectionString()
        Else
            connxstring = ConnectionStringDatabase
        End If
        ' InStr returns a position, which Option Strict Off lets the If treat as a Boolean: a
        ' match position above zero counts as True, zero as False. Upper-casing both sides makes
        ' "server=TCP" match too.
        If InStr(1, connxstring.ToUpper(), "Server=tcp".ToUpper) Then
            _forcenew = True
        End If
        If _forcenew Then
            ' A private connection that is already open is reused, so calls made between
            ' OpenConnection and Closeconnection share it.
            If SqlConnection.State <> ConnectionState.Open Then
                SqlConnection = New OleDbConnection
                If ConnectionStringDatabase = "" Then
                    ' Writes the fallback string back into the property, so later calls and the
                    ' AdaptSql check in GetListSearchFeed use it.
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
    ''' <summary>
    ''' Writes the four text columns of the row whose id equals SearchFeedID. It returns False with
    ''' ErrorMessage set if CheckData rejects the values or the command raises an OleDbException.
    ''' The affected row count is not read, so an id with no row still returns True.
    ''' </summary>
    Public Function Update() As Boolean
        Dim SqlUpdate As String, myCommand As System.Data.OleDb.OleDbCommand
        If Not CheckData() Then
            Update = False
            Exit Function
        End If
        DefaultRestore()
        Try
            Dim crypto As New CommonLib.CryptoCore
            OpenConnection()
            SqlUpdate = "Update SearchFeed Set"
            ' OLE DB binds parameters by position, not by name, so the Add calls below must stay
            ' in the same order as the placeholders: the four columns, then SearchFeedID last for
            ' the Where clause.
            If ClsGlobal.IsSqlServer() = False Then
                SqlUpdate = SqlUpdate & "[NameSearch] = @NameSearch,"
                SqlUpdate = SqlUpdate & "[UrlSearch] = @UrlSearch,"
                SqlUpdate = SqlUpdate & "[UrlSearchNext] = @UrlSearchNext,"
                SqlUpdate = SqlUpdate & "[Website] = @Website"
            Else
                SqlUpdate = SqlUpdate & "[NameSearch] = ?,"
                SqlUpdate = SqlUpdate & "[UrlSearch] = ?,"
                SqlUpdate = SqlUpdate & "[UrlSearchNext] = ?,"
                SqlUpdate = SqlUpdate & "[Website] = ?"
            End If
            If ClsGlobal.IsSqlServer() = False Then SqlUpdate = SqlUpdate & " Where [SearchFeedID] = @SearchFeedID" Else SqlUpdate = SqlUpdate & " Where [SearchFeedID] = ?"
            Dim strSql As String = SqlUpdate
            myCommand = New OleDbCommand(strSql, SqlConnection)

            myCommand.Parameters.Add(New OleDbParameter("NameSearch", OleDb.OleDbType.VarWChar))
            myCommand.Parameters("NameSearch").Size = 50
            ' An empty string is stored as NULL, and Fetch leaves a NULL as "", so empty and NULL
            ' read back the same.
            If NameSearch <> "" Then
                myCommand.Parameters("NameSearch").Value = NameSearch
            Else
                myCommand.Parameters("NameSearch").Value = DBNull.Value
            End If
            myCommand.Parameters.Add(New OleDbParameter("UrlSearch", OleDb.OleDbType.VarWChar))
            myCommand.Parameters("UrlSearch").Size = 250
            If UrlSearch <> "" Then
                myCommand.Parameters("UrlSearch").Value = UrlSearch
            Else
                myCommand.Parameters("UrlSearch").Value = DBNull.Value
            End If
            myCommand.Parameters.Add(New OleDbParameter("UrlSearchNext", OleDb.OleDbType.VarWChar))
            myCommand.Parameters("UrlSearchNext").Size = 250
            If UrlSearchNext <> "" Then
                myCommand.Parameters("UrlSearchNext").Value = UrlSearchNext
            Else
                myCommand.Parameters("UrlSearchNext").Value = DBNull.Value
            End If
            myCommand.Parameters.Add(New OleDbParameter("Website", OleDb.OleDbType.VarWChar))
            myCommand.Parameters("Website").Size = 250
            If Website <> "" Then
                myCommand.Parameters("Website").Value = Website
            Else
                myCommand.Parameters("Website").Value = DBNull.Value
            End If
            myCommand.Parameters.Add(New OleDbParameter("SearchFeedID", OleDb.OleDbType.Guid, 8, "SearchFeedID"))
            myCommand.Parameters("SearchFeedID").Value = SearchFeedID
            myCommand.ExecuteNonQuery()
            Update = True
        Catch objException As System.Data.OleDb.OleDbException
            Update = False
            ErrorMessage = objException.Message
        End Try
        Closeconnection()
    End Function
    ''' <summary>
    ''' Inserts the current property values as a new row. Unless NoNewGuid is set, a fresh Guid is
    ''' generated and copied into SearchFeedID, so a following Update, Delete or Fetch targets the
    ''' inserted row.
    ''' </summary>
    Public Function AddNew() As Boolean
        Dim strSql As String, myCommand As System.Data.OleDb.OleDbCommand
        If Not CheckData() Then
            AddNew = False
            Exit Function
        End If
        DefaultRestore()
        Dim crypto As New CommonLib.CryptoCore
        OpenConnection()
        strSql = "Insert Into SearchFeed (  [SearchFeedID],  [NameSearch],  [UrlSearch],  [UrlSearchNext],  [Website])"
        ' SearchFeedID comes first in both the column list and the values here, so its parameter
        ' is added first, unlike in Update where it is last.
        If ClsGlobal.IsSqlServer() = False Then strSql = strSql & "Values ( @SearchFeedID ,  @NameSearch ,  @UrlSearch ,  @UrlSearchNext ,  @Website )" Else strSql = strSql & "Values ( ?,  ?,  ?,  ?,  ?)"
        myCommand = New OleDbCommand(strSql, SqlConnection)
        myCommand.Parameters.Add(New OleDbParameter("SearchFeedID", OleDb.OleDbType.Guid, 8, "SearchFeedID"))
        If NoNewGuid Then
            myCommand.Parameters("SearchFeedID").Value = SearchFeedID
        Else
            Dim NewGuid As Guid = Guid.NewGuid
            myCommand.Parameters("SearchFeedID").Value = NewGuid
            SearchFeedID = NewGuid
        End If

        myCommand.Parameters.Add(New OleDbParameter("NameSearch", OleDb.OleDbType.VarWChar))
        myCommand.Parameters("NameSearch").Size = 50
        If NameSearch <> "" Then
            myCommand.Parameters("NameSearch").Value = NameSearch
        Else
            myCommand.Parameters("NameSearch").Value = DBNull.Value
        End If
        myCommand.Parameters.Add(New OleDbParameter("UrlSearch", OleDb.OleDbType.VarWChar))
        myCommand.Parameters("UrlSearch").Size = 250
        If UrlSearch <> "" Then
            myCommand.Parameters("UrlSearch").Value = UrlSearch
        Else
            myCommand.Parameters("UrlSearch").Value = DBNull.Value
        End If
        myCommand.Parameters.Add(New OleDbParameter("UrlSearchNext", OleDb.OleDbType.VarWChar))
        myCommand.Parameters("UrlSearchNext").Size = 250
        If UrlSearchNext <> "" Then
            myCommand.Parameters("UrlSearchNext").Value = UrlSearchNext
        Else
            myCommand.Parameters("UrlSearchNext").Value = DBNull.Value
        End If
        myCommand.Parameters.Add(New OleDbParameter("Website", OleDb.OleDbType.VarWChar))
        myCommand.Parameters("Website").Size = 250
        If Website <> "" Then
            myCommand.Parameters("Website").Value = Website
        Else
            myCommand.Parameters("Website").Value = DBNull.Value
        End If
        ' Only the execute sits in this Try; an OleDbException there yields False with
        ' ErrorMessage set.
        Try
            myCommand.ExecuteNonQuery()
            AddNew = True
        Catch objException As System.Data.OleDb.OleDbException
            Dim StrError As String
            StrError = objException.Message
            AddNew = False
            ErrorMessage = objException.Message
        End Try
        Closeconnection()
    End Function
    ''' <summary>
    ''' Loads one row into the properties and returns True only when exactly one row matches; zero
    ''' rows or an OleDbException return False with the properties already cleared.
    ''' </summary>
    Public Function Fetch(ByVal SearchFeedID As Guid) As Boolean
        Try
            Clear()
            OpenConnection()
            Dim cmd As OleDbCommand, da As OleDbDataAdapter, ds As DataSet, dvw As DataView
            cmd = New OleDbCommand
            cmd.Connection = SqlConnection
            cmd.CommandType = CommandType.Text
            ' The requested id is kept even when no row is found, so a later AddNew with NoNewGuid
            ' set inserts under this id.
            Me._SearchFeedID = SearchFeedID
            Dim sqlstr As String
            If ClsGlobal.IsSqlServer() = False Then sqlstr = "Select * From SearchFeed where " & vbTab & vbTab & "SearchFeedID = @SearchFeedID" Else sqlstr = "Select * From SearchFeed where " & vbTab & vbTab & "SearchFeedID = ?"
            cmd = New OleDbCommand(sqlstr, SqlConnection)
            cmd.Parameters.Add(New OleDbParameter("SearchFeedID", OleDbType.Guid, 8, "SearchFeedID"))
            cmd.Parameters("SearchFeedID").Value = SearchFeedID

            da = New OleDbDataAdapter(cmd)
            ds = New DataSet
            da.Fill(ds)
            If ds.Tables.Count > 0 Then
                dvw = ds.Tables(0).DefaultView
                If dvw.Count = 1 Then
                    ' The GuidConverter round trip takes the string form of the column value and
                    ' parses it back into a Guid.
                    If Not IsDBNull(dvw(0)("SearchFeedID")) Then
                        Dim Mykey As New GuidConverter()
                        SearchFeedID = New Guid(Mykey.ConvertToString(dvw(0)("SearchFeedID")))
                    End If
                    ' NULL columns are skipped, leaving the "" that Clear set.
                    If Not IsDBNull(dvw(0)("NameSearch")) Then
                        NameSearch = Convert.ToString(dvw(0)("NameSearch"))
                    End If
                    If Not IsDBNull(dvw(0)("UrlSearch")) Then
                        UrlSearch = Convert.ToString(dvw(0)("UrlSearch"))
                    End If
                    If Not IsDBNull(dvw(0)("UrlSearchNext")) Then
                        UrlSearchNext = Convert.ToString(dvw(0)("UrlSearchNext"))
                    End If
                    If Not IsDBNull(dvw(0)("Website")) Then
                        Website = Convert.ToString(dvw(0)("Website"))
                    End If

                    Dim MyvarcryptON As New CommonLib.CryptoCore

                    Fetch = True
                Else
                    Fetch = False
                End If
            End If
        Catch objException As System.Data.OleDb.OleDbException
            ErrorMessage = objException.Message
            Fetch = False
        End Try
        Closeconnection()
    End Function
    ''' <summary>
    ''' Called by AddNew and Update after validation and before the command is built; it does
    ''' nothing here.
    ''' </summary>
    Public Sub DefaultRestore()
    End Sub
    ''' <summary>
    ''' The limits match the parameter sizes used in AddNew and Update (50 for NameSearch, 250 for
    ''' the rest); only the first failing field is reported. The getters turn Nothing into "", so
    ''' Length is never called on Nothing.
    ''' </summary>
    Public Function CheckData() As Boolean
        If NameSearch.Length > 50 Then
            ErrorMessage = "NameSearch can have maximum 50 characters"
            Return False
        End If
        If UrlSearch.Length > 250 Then
            ErrorMessage = "UrlSearch can have maximum 250 characters"
            Return False
        End If
        If UrlSearchNext.Length > 250 Then
            ErrorMessage = "UrlSearchNext can have maximum 250 characters"
            Return False
        End If
        If Website.Length > 250 Then
            ErrorMessage = "Website can have maximum 250 characters"
            Return False
        End If

        Return True
    End Function
    Public Property SearchFeedID() As Guid
        Get
            Return _SearchFeedID
        End Get
        Set(ByVal Value As Guid)
            _SearchFeedID = Value
        End Set
    End Property

    ''' <summary>
    ''' The getter replaces Nothing with "" before returning, which CheckData and the empty checks
    ''' in AddNew and Update rely on; the other string properties follow the same pattern.
    ''' </summary>
    Public Property NameSearch() As String
        Get
            If _NameSearch = Nothing Then
                _NameSearch = ""
            End If
            Return _NameSearch
        End Get
        Set(ByVal Value As String)
            _NameSearch = Value
        End Set
    End Property

    Public Property UrlSearch() As String
        Get
            If _UrlSearch = Nothing Then
                _UrlSearch = ""
            End If
            Return _UrlSearch
        End Get
        Set(ByVal Value As String)
            _UrlSearch = Value
        End Set
    End Property

    Public Property UrlSearchNext() As String
        Get
            If _UrlSearchNext = Nothing Then
                _UrlSearchNext = ""
            End If
            Return _UrlSearchNext
        End Get
        Set(ByVal Value As String)
            _UrlSearchNext = Value
        End Set
    End Property

    Public Property Website() As String
        Get
            If _Website = Nothing Then
                _Website = ""
            End If
            Return _Website
        End Get
        Set(ByVal Value As String)
            _Website = Value
        End Set
    End Property

    Public Function BeforeUpdate() As Boolean

        BeforeUpdate = True
    End Function
    ''' <summary>
    ''' Removes every row of the table with no condition; the cached GlDataView is not refreshed.
    ''' </summary>
    Public Function DeleteAll() As Boolean
        Try
            OpenConnection()
            Dim strSql As String, myCommand As System.Data.OleDb.OleDbCommand
            strSql = "Delete From SearchFeed "
            myCommand = New OleDbCommand(strSql, SqlConnection)
            myCommand.ExecuteNonQuery()
            DeleteAll = True
        Catch objException As System.Data.OleDb.OleDbException
            DeleteAll = False
            ErrorMessage = objException.Message
        End Try
        Closeconnection()
    End Function
    ''' <summary>
    ''' Deletes the row whose id equals the current SearchFeedID, as set by Fetch, AddNew or the
    ''' caller; the affected row count is not read, so an id with no row still returns True.
    ''' </summary>
    Public Function Delete() As Boolean
        Try
            OpenConnection()
            Dim strSql As String, myCommand As System.Data.OleDb.OleDbCommand
            strSql = "Delete From SearchFeed Where "
            If ClsGlobal.IsSqlServer() = False Then strSql = strSql & " SearchFeedID = @SearchFeedID" Else strSql = strSql & " SearchFeedID = ?"
            myCommand = New OleDbCommand(strSql, SqlConnection)
            myCommand.Parameters.Add(New OleDbParameter("SearchFeedID", OleDb.OleDbType.Guid, 8, "SearchFeedID"))
            myCommand.Parameters("SearchFeedID").Value = SearchFeedID
            myCommand.ExecuteNonQuery()
            Delete = True
        Catch objException As System.Data.OleDb.OleDbException
            Delete = False
            ErrorMessage = objException.Message
        End Try
        Closeconnection()
    End Function
    Private Function GetNewId() As Long
        Try
            OpenConnection()
            Dim cmd As OleDbCommand, da As OleDbDataAdapter, ds As DataSet, dvw As DataView
            cmd = New OleDbCommand
            cmd.Connection = SqlConnection
            cmd.CommandType = CommandType.Text
            Dim sqlstr As String
            sqlstr = "Select Max(SearchFeedID) as MaxID From SearchFeed"
            cmd = New OleDbCommand(sqlstr, SqlConnection)
            da = New OleDbDataAdapter(cmd)
            ds = New DataSet
            da.Fill(ds)
            If ds.Tables.Count > 0 Then
                dvw = ds.Tables(0).DefaultView
                If dvw.Count = 1 Then
                    GetNewId = Convert.ToInt32(dvw(0)("MaxID"))
                Else
                    GetNewId = 0
                End If
            End If
        Catch
        End Try
        Closeconnection()
    End Function
    Public Function FetchFirst() As Boolean
        ' An empty table gets one new record with default values, and nothing is fetched. The
        ' Function then returns whether that insert succeeded.
        If DvwSearchFeed.Count = 0 Then
            GetDefaulValues()
            FetchFirst = AddNew()
            ' Reloads the cache so the inserted row appears in DvwSearchFeed.
            ResetList()
            Exit Function
        End If
        ' Otherwise the first row of the cached list is loaded. That list may be filtered or
        ' stale, since only ResetList or GetListSearchFeed reloads it.
        Return Me.Fetch(New Guid(DvwSearchFeed(0)("SearchFeedID").ToString()))
    End Function
    ''' <summary>
    ''' Called by Clear and by FetchFirst before inserting into an empty table; it sets nothing
    ''' here.
    ''' </summary>
    Public Sub GetDefaulValues()
    End Sub
    ''' <summary>
    ''' Resets the record to Guid.Empty and empty strings, then lets GetDefaulValues apply defaults;
    ''' Fetch calls it first so columns that are NULL in the row stay empty.
    ''' </summary>
    Public Sub Clear()
        SearchFeedID = System.Guid.Empty
        NameSearch = ""
        UrlSearch = ""
        UrlSearchNext = ""
        Website = ""
        GetDefaulValues()
    End Sub
    Public Sub SaveAll()
    End Sub
    Public Sub ResetList()
        GlDataView = GetListSearchFeed("")
    End Sub
    ''' <summary>
    ''' Loads the full list on first read only; an assignment shows a message box and the value is
    ''' discarded.
    ''' </summary>
    Public Property DvwSearchFeed() As DataView
        Get
            If GlDataView Is Nothing Then
                GlDataView = GetListSearchFeed("")
            End If
            DvwSearchFeed = GlDataView
        End Get
        Set(ByVal Value As DataView)
            MsgBox("Unexpected")
        End Set
    End Property
    ''' <summary>
    ''' Inserts each row of Dvw whose SearchFeedID is not already in the table, keeping the row's
    ''' own id by setting NoNewGuid for the loop. Rows that Fetch finds are left untouched, not
    ''' updated. Columns that are absent from Dvw or NULL keep the empty values set by Clear.
    ''' </summary>
    Public Function ImportDataView(ByVal Dvw As DataView)
        NoNewGuid = True
        For i As Integer = 0 To Dvw.Count - 1
            SearchFeedID = New Guid(Dvw(i)("SearchFeedID").ToString())
            ' A failed Fetch has already cleared the properties and stored this id, so values from
            ' the previous row cannot carry over.
            If Me.Fetch(SearchFeedID) Then
            Else
                If FieldExist("SearchFeedID", Dvw) Then
                    If Not IsDBNull(Dvw(i)("SearchFeedID")) Then
                        SearchFeedID = New Guid(Dvw(i)("SearchFeedID").ToString())
                    End If
                End If
                If FieldExist("NameSearch", Dvw) Then
                    If Not IsDBNull(Dvw(i)("NameSearch")) Then
                        ' Option Strict Off lets the Object cell be assigned to the String
                        ' property through an implicit conversion.
                        NameSearch = Dvw(i)("NameSearch")
                    End If
                End If
                If FieldExist("UrlSearch", Dvw) Then
                    If Not IsDBNull(Dvw(i)("UrlSearch")) Then
                        UrlSearch = Dvw(i)("UrlSearch")
                    End If
                End If
                If FieldExist("UrlSearchNext", Dvw) Then
                    If Not IsDBNull(Dvw(i)("UrlSearchNext")) Then
                        UrlSearchNext = Dvw(i)("UrlSearchNext")
                    End If
                End If
                If FieldExist("Website", Dvw) Then
                    If Not IsDBNull(Dvw(i)("Website")) Then
                        Website = Dvw(i)("Website")
                    End If
                End If

                ' A failed insert leaves its text in ErrorMessage and the loop moves on to the
                ' next row.
                AddNew()
            End If
        Next
        ' Reset so that later AddNew calls generate new ids again.
        NoNewGuid = False
    End Function

    ''' <summary>
    ''' Compares column names case-insensitively, so "namesearch" matches a column named NameSearch;
    ''' a table with no columns returns False.
    ''' </summary>
    Public Function FieldExist(ByVal Name As String, ByVal dvw As DataView) As Boolean
        For x As Integer = 0 To dvw.Table.Columns.Count - 1
            If Name.ToUpper = dvw.Table.Columns(x).ColumnName.ToUpper Then
                Return True
            End If
        Next
        Return False
    End Function
    Private _noNewguid As Boolean
    ''' <summary>
    ''' When True, AddNew inserts under the current SearchFeedID instead of generating a new one.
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
