' Maps rows of the ClickRegistration table to one object over OleDb: Fetch loads a row into the
' properties, AddNew and Update write them back, Delete and DeleteAll remove rows, and
' GetListClickRegistration returns rows as a DataView. Every database method calls OpenConnection
' first and Closeconnection last, and Closeconnection only closes the connection in forced mode.
' Update and AddNew run CheckData before writing, store empty strings and the default date as
' NULL, and Fetch turns NULL back into those empty values. ClsGlobal.IsSqlServer picks the
' parameter marker style. The list is cached in GlDataView, which DvwClickRegistration and
' FetchFirst read.
Imports System.Data.OleDb

Imports Settings
Imports [Global]

Public Class ClsClickRegistration
    Public XmlFileName As String
    ''' <summary>
    ''' Cache of the last list read by GetListClickRegistration. DvwClickRegistration fills it on
    ''' first use and ResetList refreshes it; AddNew, Update and Delete leave it as it was, so it
    ''' can be out of date after them.
    ''' </summary>
    Private GlDataView As DataView

    ''' <summary>
    ''' Primary key of the current row. Fetch and AddNew set it, Update and Delete use it in their
    ''' WHERE clause, and Clear sets it to 0.
    ''' </summary>
    Private _ClickRegestrationID As Long
    Private _RegisterKey As String = ""
    Private _ItemName As String = ""
    Private _Url As String = ""
    Private _DateClick As Date
    Private _ItemType As String = ""
    Private _UserGuid As String = ""

    ''' <summary>
    ''' OpenConnection replaces this object except when forced mode finds it already open, so a
    ''' reference taken before a call may not be the one used afterwards.
    ''' </summary>
    Public SqlConnection As New OleDbConnection
    ''' <summary>
    ''' Holds the message of the last OleDbException or CheckData failure. Successful calls do not
    ''' clear it, so it only means something after a False result.
    ''' </summary>
    Public ErrorMessage As String
    Public TheConnectionString As String
    Private _ConnectionStringDatabase As String = ""
    ''' <summary>
    ''' When True, this object opens and closes its own OleDbConnection. When False it takes one
    ''' from ClsGlobal.GetConnection, and Closeconnection leaves that one open. OpenConnection turns
    ''' it on for any connection string containing Server=tcp, and nothing here turns it off again.
    ''' </summary>
    Private _forcenew As Boolean
    ''' <summary>
    ''' Optional full SELECT that replaces the default one in GetListClickRegistration; Criteria is
    ''' still appended after it with Where.
    ''' </summary>
    Private _SqlSpecial As String = ""
    Private _noNewguid As Boolean

    Public Property ConnectionStringDatabase() As String
        Get
            Return _ConnectionStringDatabase
        End Get
        Set(ByVal Value As String)
            _ConnectionStringDatabase = Value
        End Set
    End Property

    ''' <summary>
    ''' fore chooses forced mode up front. A Server=tcp connection string switches it on anyway at
    ''' the first OpenConnection.
    ''' </summary>
    Public Sub New(ByVal ConnectionString As String, ByVal fore As Boolean)
        MyBase.New()
        _forcenew = fore
        _ConnectionStringDatabase = ConnectionString
    End Sub

    Public Sub New(ByVal ConnectionString As String)
        MyBase.New()
        _ConnectionStringDatabase = ConnectionString
    End Sub

    ''' <summary>
    ''' With no connection string, OpenConnection falls back to ClsGlobal.GetConnectionString in
    ''' forced mode or ClsGlobal.GetConnection otherwise.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Reports whether the table has at least one row by reading at most one ID. Any exception,
    ''' including a failed open, yields False, and a fill that returns no table also leaves the
    ''' default False.
    ''' </summary>
    Public Function HasItems() As Boolean
        Try
            OpenConnection()
            Dim SqlCommand As New OleDbCommand
            Dim SqlAdapter As OleDbDataAdapter
            Dim DApater As DataSet
            Dim DView As DataView

            SqlCommand.Connection = SqlConnection
            SqlCommand.CommandType = CommandType.Text

            SqlCommand.CommandText = "Select Top 1 ClickRegestrationID from ClickRegistration"

            SqlAdapter = New OleDbDataAdapter(SqlCommand)
            DApater = New DataSet
            SqlAdapter.Fill(DApater)
            If DApater.Tables.Count > 0 Then
                DView = DApater.Tables(0).DefaultView
                If DView.Count > 0 Then
                    HasItems = True
                Else
                    HasItems = False
                End If
            End If
            Closeconnection()

        Catch
            HasItems = False
            Closeconnection()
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
    ''' Returns every row, or the rows matching Criteria, as a DataView and caches it in GlDataView.
    ''' Criteria is appended as written: "ItemType = 'x'" gives Select  ClickRegistration.* From
    ''' ClickRegistration  Where ItemType = 'x'.
    ''' </summary>
    Public Function GetListClickRegistration(Optional ByVal Criteria As String = "") As DataView

        Dim SqlCommand As New OleDbCommand
        Dim SqlAdapter As OleDbDataAdapter
        Dim DApater As DataSet
        Dim CommandText As String
        OpenConnection()
        GetListClickRegistration = Nothing
        SqlCommand.Connection = SqlConnection
        SqlCommand.CommandType = CommandType.Text
        ' A SqlSpecial that already has its own WHERE clause cannot be combined with a Criteria,
        ' because a second Where would be appended after it.
        If SqlSpecial = "" Then
            CommandText = "Select  ClickRegistration.* "
            CommandText &= "From ClickRegistration "
        Else
            CommandText = SqlSpecial
        End If
        If Criteria <> "" Then
            CommandText &= " Where " & Criteria
        End If
        ' The text goes through ClsGlobal.AdaptSql unless this object uses exactly the connection
        ' string held in ClsGlobal.ConnectionDatabase.
        If ConnectionStringDatabase = ClsGlobal.ConnectionDatabase Then
            SqlCommand.CommandText = CommandText
        Else
            SqlCommand.CommandText = ClsGlobal.AdaptSql(CommandText)
        End If

        SqlAdapter = New OleDbDataAdapter(SqlCommand)
        DApater = New DataSet
        ' On a failed fill the connection is released before the exception reaches the caller, and
        ' GlDataView keeps its earlier value.
        Try
            SqlAdapter.Fill(DApater)
        Catch
            Closeconnection()
            Throw
        End Try

        If DApater.Tables.Count > 0 Then
            GetListClickRegistration = DApater.Tables(0).DefaultView()
        End If
        GlDataView = GetListClickRegistration
        Closeconnection()
        Return GetListClickRegistration
    End Function

    ''' <summary>
    ''' Closes only in forced mode, so a connection handed out by ClsGlobal.GetConnection stays
    ''' open. The function returns Nothing.
    ''' </summary>
    Public Function Closeconnection() As Object
        If _forcenew Then
            If SqlConnection.State = ConnectionState.Open Then
                SqlConnection.Close()
            End If
        End If

    End Function

    ''' <summary>
    ''' Makes SqlConnection ready before each query. In forced mode an already open connection is
    ''' kept, so a nested call such as GetNewId inside AddNew runs on the same connection. Otherwise
    ''' a new one is opened, or one is taken from ClsGlobal.
    ''' </summary>
    Private Sub OpenConnection()

        Dim CstringDataBase As String
        If ConnectionStringDatabase = "" Then
            CstringDataBase = ClsGlobal.GetConnectionString
        Else
            CstringDataBase = ConnectionStringDatabase
        End If
        ' Both strings are upper-cased, so the test ignores case: "Data Source=x;server=TCP:host"
        ' also switches on forced mode.
        If InStr(1, CstringDataBase.ToUpper, "Server=tcp".ToUpper, CompareMethod.Binary) <> 0 Then
            _forcenew = True
        End If

        If _forcenew Then

            If SqlConnection.State <> ConnectionState.Open Then
                SqlConnection = New OleDbConnection
                ' An empty string is replaced by the global one and stored, so later calls and the
                ' ConnectionStringDatabase property return it.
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
                SqlConnection = ClsGlobal.GetConnection
            End If
        End If
    End Sub

    ''' <summary>
    ''' Writes the current properties over the row with ClickRegestrationID. It returns False
    ''' without touching the database if CheckData fails, and False with ErrorMessage set on an
    ''' OleDbException. A key that matches no row still returns True, because the affected row count
    ''' is not checked.
    ''' </summary>
    Function Update() As Boolean
        If Not CheckData() Then
            Return False
        End If

        DefaultRestore()
        Dim SqlCommand As OleDbCommand
        Try
            Dim KrReplace As New CommonLib.CryptoCore
            Dim SqlText As String
            OpenConnection()

            SqlText = "Update ClickRegistration Set"

            ' The markers are named or positional ? depending on ClsGlobal.IsSqlServer. Either way
            ' OleDb binds parameters by position, so the Add calls below must follow this column
            ' order, with the ID last.
            If ClsGlobal.IsSqlServer = False Then
                SqlText &= "[RegisterKey] = @RegisterKey,"
                SqlText &= "[ItemName] = @ItemName,"
                SqlText &= "[Url] = @Url,"
                SqlText &= "[DateClick] = @DateClick,"
                SqlText &= "[ItemType] = @ItemType,"
                SqlText &= "[UserGuid] = @UserGuid"
            Else
                SqlText &= "[RegisterKey] = ?,"
                SqlText &= "[ItemName] = ?,"
                SqlText &= "[Url] = ?,"
                SqlText &= "[DateClick] = ?,"
                SqlText &= "[ItemType] = ?,"
                SqlText &= "[UserGuid] = ?"
            End If

            If ClsGlobal.IsSqlServer = False Then
                SqlText &= " Where [ClickRegestrationID] = @ClickRegestrationID"
            Else
                SqlText &= " Where [ClickRegestrationID] = ?"

            End If

            Dim CMyCommandText As String = SqlText
            SqlCommand = New OleDbCommand(CMyCommandText, SqlConnection)
            ' Parameter sizes match the limits in CheckData: 250, and 10 for ItemType. Change the
            ' two together.
            SqlCommand.Parameters.Add( _
                               New OleDbParameter("RegisterKey", OleDbType.VarWChar))
            SqlCommand.Parameters.Item("RegisterKey").Size = 250
            ' Empty strings are stored as NULL. Fetch turns NULL back into "" because Clear runs
            ' first.
            If Not RegisterKey = "" Then
                SqlCommand.Parameters.Item("RegisterKey").Value = RegisterKey
            Else
                SqlCommand.Parameters.Item("RegisterKey").Value = DBNull.Value
            End If
            SqlCommand.Parameters.Add( _
                               New OleDbParameter("ItemName", OleDbType.VarWChar))
            SqlCommand.Parameters.Item("ItemName").Size = 250
            If Not ItemName = "" Then
                SqlCommand.Parameters.Item("ItemName").Value = ItemName
            Else
                SqlCommand.Parameters.Item("ItemName").Value = DBNull.Value
            End If
            SqlCommand.Parameters.Add( _
                               New OleDbParameter("Url", OleDbType.VarWChar))
            SqlCommand.Parameters.Item("Url").Size = 250
            If Not Url = "" Then
                SqlCommand.Parameters.Item("Url").Value = Url
            Else
                SqlCommand.Parameters.Item("Url").Value = DBNull.Value
            End If
            SqlCommand.Parameters.Add( _
                               New OleDbParameter("DateClick", OleDbType.Date, 8, "DateClick"))
            ' #12:00:00 AM# is the default Date value, the one Clear assigns, so an unset click
            ' date is written as NULL.
            If DateClick = #12:00:00 AM# Then
                SqlCommand.Parameters.Item("DateClick").Value = DBNull.Value

            Else
                SqlCommand.Parameters.Item("DateClick").Value = DateClick
            End If

            SqlCommand.Parameters.Add( _
                               New OleDbParameter("ItemType", OleDbType.VarWChar))
            SqlCommand.Parameters.Item("ItemType").Size = 10
            If Not ItemType = "" Then
                SqlCommand.Parameters.Item("ItemType").Value = ItemType
            Else
                SqlCommand.Parameters.Item("ItemType").Value = DBNull.Value
            End If
            SqlCommand.Parameters.Add( _
                               New OleDbParameter("UserGuid", OleDbType.VarWChar))
            SqlCommand.Parameters.Item("UserGuid").Size = 250
            If Not UserGuid = "" Then
                SqlCommand.Parameters.Item("UserGuid").Value = UserGuid
            Else
                SqlCommand.Parameters.Item("UserGuid").Value = DBNull.Value
            End If
            SqlCommand.Parameters.Add( _
                               New OleDbParameter("ClickRegestrationID", OleDbType.Integer))
            SqlCommand.Parameters.Item("ClickRegestrationID").Value = ClickRegestrationID
            SqlCommand.ExecuteNonQuery()
            Update = True
        Catch SqlError As OleDbException
            Update = False
            ErrorMessage = SqlError.Message
        End Try
        Closeconnection()
    End Function

    ''' <summary>
    ''' Inserts the current properties as a new row and then reads back its key. The ID column is
    ''' not in the column list, so the database assigns it.
    ''' </summary>
    Function AddNew() As Boolean
        If Not CheckData() Then
            Return False
        End If

        DefaultRestore()
        Dim KrReplace As New CommonLib.CryptoCore
        OpenConnection()
        Dim SqlText As String
        Dim CMyCommandText As String
        SqlText = "Insert Into ClickRegistration (  [RegisterKey],  [ItemName],  [Url],  [DateClick],  [ItemType],  [UserGuid])"

        ' Same marker choice and positional binding as Update: six parameters, added in the order
        ' of the column list.
        If ClsGlobal.IsSqlServer = False Then
            SqlText &= "Values ( @RegisterKey ,  @ItemName ,  @Url ,  @DateClick ,  @ItemType ,  @UserGuid )"
        Else
            SqlText &= "Values ( ?,  ?,  ?,  ?,  ?,  ?)"
        End If

        CMyCommandText = SqlText
        Dim SqlCommand As New OleDbCommand(CMyCommandText, SqlConnection)
        SqlCommand.Parameters.Add( _
                           New OleDbParameter("RegisterKey", OleDbType.VarWChar))
        SqlCommand.Parameters.Item("RegisterKey").Size = 250
        If Not RegisterKey = "" Then
            SqlCommand.Parameters.Item("RegisterKey").Value = RegisterKey
        Else
            SqlCommand.Parameters.Item("RegisterKey").Value = DBNull.Value
        End If
        SqlCommand.Parameters.Add( _
                           New OleDbParameter("ItemName", OleDbType.VarWChar))
        SqlCommand.Parameters.Item("ItemName").Size = 250
        If Not ItemName = "" Then
            SqlCommand.Parameters.Item("ItemName").Value = ItemName
        Else
            SqlCommand.Parameters.Item("ItemName").Value = DBNull.Value
        End If
        SqlCommand.Parameters.Add( _
                           New OleDbParameter("Url", OleDbType.VarWChar))
        SqlCommand.Parameters.Item("Url").Size = 250
        If Not Url = "" Then
            SqlCommand.Parameters.Item("Url").Value = Url
        Else
            SqlCommand.Parameters.Item("Url").Value = DBNull.Value
        End If
        SqlCommand.Parameters.Add( _
                           New OleDbParameter("DateClick", OleDbType.Date, 8, "DateClick"))
        If DateClick = #12:00:00 AM# Then
            SqlCommand.Parameters.Item("DateClick").Value = DBNull.Value
        Else
            SqlCommand.Parameters.Item("DateClick").Value = DateClick
        End If
        SqlCommand.Parameters.Add( _
                           New OleDbParameter("ItemType", OleDbType.VarWChar))
        SqlCommand.Parameters.Item("ItemType").Size = 10
        If Not ItemType = "" Then
            SqlCommand.Parameters.Item("ItemType").Value = ItemType
        Else
            SqlCommand.Parameters.Item("ItemType").Value = DBNull.Value
        End If
        SqlCommand.Parameters.Add( _
                           New OleDbParameter("UserGuid", OleDbType.VarWChar))
        SqlCommand.Parameters.Item("UserGuid").Size = 250
        If Not UserGuid = "" Then
            SqlCommand.Parameters.Item("UserGuid").Value = UserGuid
        Else
            SqlCommand.Parameters.Item("UserGuid").Value = DBNull.Value
        End If
        ' Only the execute is guarded. A failure while opening the connection or building the
        ' command reaches the caller as an exception.
        Try
            SqlCommand.ExecuteNonQuery()
            AddNew = True

            ' The new row's ID is the identity this connection's insert created, read by a
            ' separate query after the insert.
            ClickRegestrationID = GetNewId()
        Catch SqlError As OleDbException
            Dim Message As String
            Message = SqlError.Message
            AddNew = False
            ErrorMessage = SqlError.Message

        End Try
        Closeconnection()
    End Function

    ''' <summary>
    ''' Loads the row with the given key into the properties. Clear runs first, so NULL columns come
    ''' back as "" or the default date. It returns True only when exactly one row matches.
    ''' </summary>
    Function Fetch(ByVal ClickRegestrationID As Long) As Boolean
        Try
            Dim DView As DataView
            Clear()

            OpenConnection()
            Dim Sqlcommand As New OleDbCommand
            Sqlcommand.Connection = SqlConnection
            Sqlcommand.CommandType = CommandType.Text
            ' The key is stored before the query, so on no match the object keeps the requested
            ' key while every other property stays cleared.
            _ClickRegestrationID = ClickRegestrationID
            If ClsGlobal.IsSqlServer = False Then
                Sqlcommand.CommandText = "Select * From ClickRegistration " &
                                        "where " &
                                        vbTab & vbTab & "ClickRegestrationID = @ClickRegestrationID"
            Else
                Sqlcommand.CommandText = "Select * From ClickRegistration " &
                                        "where " &
                                        vbTab & vbTab & "ClickRegestrationID = ?"
            End If
            Sqlcommand = New OleDbCommand(Sqlcommand.CommandText, SqlConnection)

            ' The key is passed as Double. The single parameter binds to the single marker
            ' whichever style was chosen.
            Sqlcommand.Parameters.Add(New OleDbParameter("@ClickRegestrationID", OleDbType.Double, 0, "ClickRegestrationID"))
            Sqlcommand.Parameters.Item("@ClickRegestrationID").Value = ClickRegestrationID
            Dim Adapter As New OleDbDataAdapter(Sqlcommand)
            Dim DApater As New DataSet
            Adapter.Fill(DApater)
            If DApater.Tables.Count > 0 Then
                DView = DApater.Tables(0).DefaultView()
                If DView.Count = 1 Then
                    If Not IsDBNull(DView(0)("ClickRegestrationID")) Then
                        ClickRegestrationID = CInt(DView(0)("ClickRegestrationID"))
                    End If
                    If Not IsDBNull(DView(0)("RegisterKey")) Then
                        RegisterKey = CStr(DView(0)("RegisterKey"))
                    End If
                    If Not IsDBNull(DView(0)("ItemName")) Then
                        ItemName = CStr(DView(0)("ItemName"))
                    End If
                    If Not IsDBNull(DView(0)("Url")) Then
                        Url = CStr(DView(0)("Url"))
                    End If
                    If Not IsDBNull(DView(0)("DateClick")) Then
                        DateClick = CDate(DView(0)("DateClick"))
                    End If
                    If Not IsDBNull(DView(0)("ItemType")) Then
                        ItemType = CStr(DView(0)("ItemType"))
                    End If
                    If Not IsDBNull(DView(0)("UserGuid")) Then
                        UserGuid = CStr(DView(0)("UserGuid"))
                    End If

                    Dim KrReplace As New CommonLib.CryptoCore
                    Fetch = True
                Else
                    Fetch = False

                End If


            End If
        Catch SqlError As OleDbException
            ErrorMessage = SqlError.Message
            Fetch = False
        End Try
        Closeconnection()
    End Function

    ''' <summary>
    ''' Called by Update and AddNew after validation. It is empty, so it changes nothing before the
    ''' write.
    ''' </summary>
    Public Sub DefaultRestore()
    End Sub

    ''' <summary>
    ''' Compares string lengths with the parameter sizes used in Update and AddNew. It stops at the
    ''' first field that is too long and puts its message in ErrorMessage. The getters turn Nothing
    ''' into "", so Length never sees Nothing here.
    ''' </summary>
    Public Function CheckData() As Boolean

        If RegisterKey.Length > 250 Then
            ErrorMessage = "RegisterKey can have maximum 250 characters"
            Return False
        End If
        If ItemName.Length > 250 Then
            ErrorMessage = "ItemName can have maximum 250 characters"
            Return False
        End If
        If Url.Length > 250 Then
            ErrorMessage = "Url can have maximum 250 characters"
            Return False
        End If
        If ItemType.Length > 10 Then
            ErrorMessage = "ItemType can have maximum 10 characters"
            Return False
        End If
        If UserGuid.Length > 250 Then
            ErrorMessage = "UserGuid can have maximum 250 characters"
            Return False
        End If

        Return True
    End Function

    Public Property ClickRegestrationID() As Long
        Get
            Return _ClickRegestrationID
        End Get
        Set(ByVal Value As Long)
            _ClickRegestrationID = Value
        End Set
    End Property

    ''' <summary>
    ''' The getter replaces Nothing with "" and stores it, so CheckData and the SQL code always get
    ''' a string. The same pattern is used for ItemName, Url, ItemType and UserGuid.
    ''' </summary>
    Public Property RegisterKey() As String
        Get
            If _RegisterKey = Nothing Then
                _RegisterKey = ""
            End If
            Return _RegisterKey
        End Get
        Set(ByVal Value As String)
            _RegisterKey = Value
        End Set
    End Property

    Public Property ItemName() As String
        Get
            If _ItemName = Nothing Then
                _ItemName = ""
            End If
            Return _ItemName
        End Get
        Set(ByVal Value As String)
            _ItemName = Value
        End Set
    End Property

    Public Property Url() As String
        Get
            If _Url = Nothing Then
                _Url = ""
            End If
            Return _Url
        End Get
        Set(ByVal Value As String)
            _Url = Value
        End Set
    End Property

    ''' <summary>
    ''' This property has no normalising; the default Date stands for "no date" and is written as
    ''' NULL.
    ''' </summary>
    Public Property DateClick() As Date
        Get
            Return _DateClick
        End Get
        Set(ByVal Value As Date)
            _DateClick = Value
        End Set
    End Property

    Public Property ItemType() As String
        Get
            If _ItemType = Nothing Then
                _ItemType = ""
            End If
            Return _ItemType
        End Get
        Set(ByVal Value As String)
            _ItemType = Value
        End Set
    End Property

    Public Property UserGuid() As String
        Get
            If _UserGuid = Nothing Then
                _UserGuid = ""
            End If
            Return _UserGuid
        End Get
        Set(ByVal Value As String)
            _UserGuid = Value
        End Set
    End Property

    Function BeforeUpdate() As Boolean
        BeforeUpdate = True
    End Function

    ''' <summary>
    ''' Removes every row in the table with no condition. It returns True even when the table was
    ''' already empty.
    ''' </summary>
    Function DeleteAll() As Boolean

        Try

            OpenConnection()
            Dim SqlText As String
            Dim CMyCommand As OleDbCommand
            SqlText = "Delete From ClickRegistration "
            Dim CMyCommandText As String = SqlText
            CMyCommand = New OleDbCommand(CMyCommandText, SqlConnection)
            CMyCommand.ExecuteNonQuery()
            DeleteAll = True
        Catch SqlError As OleDbException
            DeleteAll = False
            ErrorMessage = SqlError.Message
        End Try
        Closeconnection()
    End Function

    ''' <summary>
    ''' Deletes the row whose key is in ClickRegestrationID, so the key must be fetched or set
    ''' first. A key that matches nothing still returns True.
    ''' </summary>
    Function Delete() As Boolean

        Try

            OpenConnection()
            Dim SqlText As String
            Dim CMyCommand As OleDbCommand
            SqlText = "Delete From ClickRegistration Where "

            If ClsGlobal.IsSqlServer = False Then
                SqlText &= " ClickRegestrationID = @ClickRegestrationID"
            Else
                SqlText &= " ClickRegestrationID = ?"
            End If
            Dim CMyCommandText As String = SqlText
            CMyCommand = New OleDbCommand(CMyCommandText, SqlConnection)
            CMyCommand.Parameters.Add( _
             New OleDbParameter( _
                "ClickRegestrationID", OleDbType.Double, _
                0, "ClickRegestrationID"))
            CMyCommand.Parameters.Item("ClickRegestrationID").Value = ClickRegestrationID

            CMyCommand.ExecuteNonQuery()
            Delete = True
        Catch SqlError As OleDbException
            Delete = False
            ErrorMessage = SqlError.Message
        End Try
        Closeconnection()
    End Function

    ''' <summary>
    ''' Returns the ClickRegestrationID that the last insert on this connection created. Without
    ''' one the value is NULL, CInt throws, and the catch leaves the function at its default of 0.
    ''' Any other failure also gives 0.
    ''' </summary>
    Private Function GetNewId() As Long
        Try

            ' In forced mode OpenConnection keeps AddNew's still open connection, so this query
            ' runs on the same connection as the insert. The Closeconnection below then closes it,
            ' and AddNew's own call finds it already closed. Otherwise the connection comes from
            ' ClsGlobal.GetConnection.
            OpenConnection()
            Dim DView As DataView
            Dim Sqlcommand As New OleDbCommand
            Sqlcommand.Connection = SqlConnection
            Sqlcommand.CommandType = CommandType.Text
            Sqlcommand = New OleDbCommand("Select @@IDENTITY as MaxID", SqlConnection)
            Dim Adapter As New OleDbDataAdapter(Sqlcommand)
            Dim DApater As New DataSet
            Adapter.Fill(DApater)
            If DApater.Tables.Count > 0 Then
                DView = DApater.Tables(0).DefaultView()
                If DView.Count = 1 Then
                    GetNewId = CInt(DView(0)("MaxID"))
                Else
                    GetNewId = 0
                End If
            End If
        Catch
            ' do nothing
        End Try
        Closeconnection()
    End Function

    ''' <summary>
    ''' An empty list causes a new row with default values to be inserted; otherwise the first row
    ''' of the cached list is loaded. It returns whether that insert or load succeeded.
    ''' </summary>
    Function FetchFirst() As Boolean

        ' Reading DvwClickRegistration loads and caches the list on first use, so a row added
        ' after that is not seen until ResetList.
        If Me.DvwClickRegistration.Count = 0 Then
            GetDefaulValues()
            FetchFirst = AddNew()
        Else
            FetchFirst = Fetch(CInt(Me.DvwClickRegistration.Item(0)("ClickRegestrationID")))
        End If
    End Function

    ''' <summary>
    ''' Hook for default values, called by Clear and before FetchFirst's insert. It is empty, so
    ''' FetchFirst inserts whatever the properties already hold.
    ''' </summary>
    Sub GetDefaulValues()

    End Sub

    ''' <summary>
    ''' Resets every property to its empty value: 0 for the key, "" for strings, and the default
    ''' Date, which Update and AddNew write as NULL.
    ''' </summary>
    Public Sub Clear()
        ClickRegestrationID = Nothing
        RegisterKey = ""
        ItemName = ""
        Url = ""
        DateClick = Nothing
        ItemType = ""
        UserGuid = ""
        GetDefaulValues()
    End Sub

    Public Sub SaveAll()

    End Sub

    ''' <summary>
    ''' Forces a fresh, unfiltered read, since DvwClickRegistration only loads the list once.
    ''' </summary>
    Sub ResetList()
        GlDataView = Me.GetListClickRegistration("")
    End Sub

    ''' <summary>
    ''' Loads the unfiltered list lazily. The setter ignores the value and shows a message box, so
    ''' the cache changes only through GetListClickRegistration or ResetList.
    ''' </summary>
    Public Property DvwClickRegistration() As DataView
        Get
            If GlDataView Is Nothing Then
                GlDataView = Me.GetListClickRegistration("")
            End If

            Return GlDataView
        End Get

        Set(ByVal Value As DataView)
            MsgBox("Unexpected")
        End Set

    End Property

    ''' <summary>
    ''' The value is stored and returned only; no method in this class reads it.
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
