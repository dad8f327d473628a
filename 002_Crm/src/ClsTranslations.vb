' Maps rows of the Translations table onto one in-memory record and moves it through OLE DB. Each
' row is keyed by a Guid TranslationsID and holds a Name plus eighteen text columns. Callers fill
' the properties and call AddNew or Update, which both run CheckData and then bind each value as a
' command parameter, or call Fetch to load one row by key into the properties. Every database
' method wraps its work in OpenConnection and Closeconnection, which decide per instance between a
' private connection and the one ClsGlobal hands out. GetListTranslations fills a cached DataView
' shared by DvwTranslations, ResetList and FetchFirst. ImportDataView inserts rows from another
' view whenever Fetch cannot load their key here.
Imports System.Data.OleDb
Imports CommonLib

''' <summary>
''' Each string property getter turns Nothing into an empty string. Because of that, the Length
''' checks in CheckData and the empty-string tests that choose DBNull in AddNew and Update never
''' meet Nothing.
''' </summary>
Public Class ClsTranslations
    Public XmlFileName As String
    ''' <summary>
    ''' Cached list view. GetListTranslations overwrites it on every call, including calls with a
    ''' Criteria filter, so a filtered query also changes what DvwTranslations and FetchFirst see
    ''' afterwards.
    ''' </summary>
    Dim GlDataView As DataView


    ''' <summary>
    ''' Key of the current record, and Guid.Empty after Clear. Update and Delete target whatever row
    ''' has this value, and AddNew either keeps it or replaces it depending on NoNewGuid.
    ''' </summary>
    Private _TranslationsID As Guid
    ''' <summary>
    ''' Backing fields start as empty strings. Clear resets them to empty, and Fetch refills only
    ''' the columns that are not NULL in the database.
    ''' </summary>
    Private _Name As String = ""
    Private _TransNext As String = ""
    Private _TransRefresh As String = ""
    Private _TransAllRead As String = ""
    Private _TransOpen As String = ""
    Private _TransClose As String = ""
    Private _TransOrigninal As String = ""
    Private _TransRead As String = ""
    Private _TransSearch As String = ""
    Private _TransBack As String = ""
    Private _TransBigger As String = ""
    Private _TransSmaller As String = ""
    Private _TransHome As String = ""
    Private _TransFind As String = ""
    Private _TransAllReadMessage As String = ""
    Private _TransAddToReader As String = ""
    Private _TransNextRss As String = ""
    Private _TransPreviousRss As String = ""
    Private _TransNextTen As String = ""

    ''' <summary>
    ''' Shared by all methods of this instance. OpenConnection replaces it on each call, either with
    ''' a newly opened connection or with the one returned by ClsGlobal.GetConnection.
    ''' </summary>
    Public SqlConnection As New OleDbConnection
    ''' <summary>
    ''' Holds the text of the last validation failure or OleDbException. Successful calls do not
    ''' clear it, so read it only right after a method returns False.
    ''' </summary>
    Public ErrorMessage As String

    Public TheConnectionString As String

    ''' <summary>
    ''' When empty, OpenConnection falls back to ClsGlobal.GetConnectionString. GetListTranslations
    ''' also compares this value with ClsGlobal.ConnectionDatabase to decide whether its SQL must be
    ''' adapted.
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
    ''' When True, OpenConnection opens a private connection and Closeconnection closes it. When
    ''' False, the connection comes from ClsGlobal and is left open. OpenConnection sets it to True
    ''' for any connection string containing Server=tcp, and nothing here sets it back to False.
    ''' </summary>
    Private _forcenew As Boolean
    ''' <summary>
    ''' Lets the caller demand a private connection for every call, even when the connection string
    ''' contains no Server=tcp.
    ''' </summary>
    Public Sub New(ByVal ConnectionString As String, ByVal fore As Boolean)
        _forcenew = fore
        _ConnectionStringDatabase = ConnectionString
    End Sub
    ''' <summary>
    ''' Leaves _forcenew False, so only the Server=tcp test in OpenConnection decides the connection
    ''' mode.
    ''' </summary>
    Public Sub New(ByVal ConnectionString As String)

        _ConnectionStringDatabase = ConnectionString
    End Sub
    ''' <summary>
    ''' Leaves the connection string empty, so the first OpenConnection takes
    ''' ClsGlobal.GetConnectionString and stores it.
    ''' </summary>
    Public Sub New()

    End Sub

    ''' <summary>
    ''' Reports whether the table holds at least one row by asking for a single key. Any exception,
    ''' including a failed connection, yields False instead of propagating, so False can mean either
    ''' an empty table or an unreachable database.
    ''' </summary>
    Public Function HasItems() As Boolean
        Try
            OpenConnection()
            Dim dvw As DataView
            Dim Command As New OleDbCommand
            Command.Connection = SqlConnection
            Command.CommandType = CommandType.Text
            Command.CommandText = "Select Top 1 TranslationsID from Translations"

            Dim MyDa As New OleDbDataAdapter(Command)
            Dim ds As DataSet = New DataSet
            MyDa.Fill(ds)
            ' If the adapter returns no table, neither branch runs and the function returns its
            ' default of False.
            If ds.Tables.Count > 0 Then

                dvw = ds.Tables(0).DefaultView
                ' One row is enough here, since the query asks for at most one.
                If dvw.Count > 0 Then
                    HasItems = True
                Else
                    HasItems = False
                End If
            End If
            Closeconnection()
        Catch
            HasItems = False
            ' Closes in the failure path too, so a private connection is released even when the
            ' query throws.
            Closeconnection()
        End Try
    End Function


    ''' <summary>
    ''' When non-empty, GetListTranslations uses this text as the whole query instead of selecting
    ''' every column, and still appends any Criteria after it.
    ''' </summary>
    Private _SqlSpecial As String = ""
    Public Property SqlSpecial() As String
        Get
            Return _SqlSpecial
        End Get
        Set(ByVal Value As String)
            _SqlSpecial = Value
        End Set
    End Property


    ''' <summary>
    ''' Builds the list query, runs it, and returns the first result table's default view, also
    ''' storing that view in GlDataView. Criteria is raw SQL appended after the word Where and is
    ''' not parameterized. For example, Criteria "Name = 'x'" gives "Select  Translations.* From
    ''' Translations  Where Name = 'x'".
    ''' </summary>
    Public Function GetListTranslations(Optional ByVal Criteria As String = "") As DataView
        OpenConnection()
        Dim dvw As DataView = Nothing
        Dim SqlString As String
        Dim Command As New OleDbCommand
        Command.Connection = SqlConnection
        Command.CommandType = CommandType.Text
        If SqlSpecial = "" Then
            SqlString = "Select  Translations.* "
            SqlString += "From Translations "
        Else
            SqlString = SqlSpecial
        End If
        If Not (Criteria = "") Then
            SqlString = SqlString & " Where " & Criteria
        End If
        ' The SQL passes unchanged only when this instance uses exactly the same connection string
        ' as ClsGlobal.ConnectionDatabase. For any other database the text is rewritten by
        ' ClsGlobal.AdaptSql.
        If (ConnectionStringDatabase = ClsGlobal.ConnectionDatabase) Then
            Command.CommandText = SqlString
        Else
            Command.CommandText = ClsGlobal.AdaptSql(SqlString)
        End If


        Dim MyDa As New OleDbDataAdapter(Command)
        Dim ds As DataSet = New DataSet
        ' A failed fill closes the connection before rethrowing, so the caller sees the original
        ' exception and a private connection is still released.
        Try
            MyDa.Fill(ds)
        Catch
            Closeconnection()
            Throw
        End Try
        ' If no table comes back, the function returns Nothing and also sets the cache to Nothing,
        ' so the next read of DvwTranslations queries again.
        If ds.Tables.Count > 0 Then

            dvw = ds.Tables(0).DefaultView


        End If
        GlDataView = dvw
        GetListTranslations = dvw
        Closeconnection()
    End Function

    ''' <summary>
    ''' Closes only connections this instance opened itself, that is, when _forcenew is True. A
    ''' connection obtained from ClsGlobal stays open for its other users. The function returns no
    ''' value.
    ''' </summary>
    Public Function Closeconnection()
        If _forcenew = True Then
            If SqlConnection.State = ConnectionState.Open Then
                SqlConnection.Close()
            End If

        End If

    End Function

    ''' <summary>
    ''' Chooses the connection mode and leaves SqlConnection ready before each command. The local
    ''' cons is used only for the Server=tcp test. For example, a string containing server=TCP:host
    ''' upper-cases to SERVER=TCP:HOST, InStr returns a position above zero, and the instance
    ''' switches to private connections for good.
    ''' </summary>
    Private Sub OpenConnection()
        Dim cons As String
        If ConnectionStringDatabase = "" Then
            cons = ClsGlobal.GetConnectionString
        Else
            cons = ConnectionStringDatabase
        End If


        If InStr(1, cons.ToUpper, "Server=tcp".ToUpper) Then
            _forcenew = True
        End If

        If _forcenew = True Then
            ' An already open private connection is reused; otherwise a new connection object
            ' replaces the old one.
            If SqlConnection.State <> ConnectionState.Open Then

                SqlConnection = New OleDbConnection

                ' Writes the ClsGlobal string into the property, so later calls and the comparison
                ' in GetListTranslations see the same value.
                If (ConnectionStringDatabase = "") Then
                    ConnectionStringDatabase = ClsGlobal.GetConnectionString
                End If

                SqlConnection.ConnectionString = ConnectionStringDatabase

                SqlConnection.Open()
            End If
        Else
            ' Shared mode: ClsGlobal supplies the connection, keyed by this instance's string when
            ' one is set.
            If Not (ConnectionStringDatabase = "") Then
                SqlConnection = ClsGlobal.GetConnection(ConnectionStringDatabase)
            Else
                SqlConnection = ClsGlobal.GetConnection()
            End If
        End If
    End Sub


    '*****************************************************************************************
    '   Update Method
    '
    '*****************************************************************************************
    Public Function Update() As Boolean
        ' Saves the current property values over the row whose key equals TranslationsID. Returns
        ' False with ErrorMessage set when CheckData rejects a field or the command raises an
        ' OleDbException; other exceptions propagate. A key that matches no row still returns
        ' True, because the affected-row count is not read.
        Dim SqlString As String
        Dim Command As OleDbCommand

        ' Validation runs before any connection is opened, so a rejected record never touches the
        ' database.
        If Not CheckData() Then
            Update = False
            Exit Function
        End If
        'To restore default data if user has filled the data
        DefaultRestore()
        ' OpenConnection sits inside this Try, so an OleDbException raised while opening also
        ' becomes a False result.
        Try
            Dim mEnc As New CryptoCore
            OpenConnection()
            'Begin update query 
            SqlString = "Update Translations Set"
            ' Uses named @ markers when ClsGlobal.IsSqlServer is False and question marks
            ' otherwise. In both cases OLE DB binds values in the order the parameters are added
            ' below. The Add calls must therefore follow the order of the SET list and end with
            ' TranslationsID for the WHERE clause.
            If ClsGlobal.IsSqlServer = False Then
                SqlString += "[Name] = @Name,"
                SqlString += "[TransNext] = @TransNext,"
                SqlString += "[TransRefresh] = @TransRefresh,"
                SqlString += "[TransAllRead] = @TransAllRead,"
                SqlString += "[TransOpen] = @TransOpen,"
                SqlString += "[TransClose] = @TransClose,"
                SqlString += "[TransOrigninal] = @TransOrigninal,"
                SqlString += "[TransRead] = @TransRead,"
                SqlString += "[TransSearch] = @TransSearch,"
                SqlString += "[TransBack] = @TransBack,"
                SqlString += "[TransBigger] = @TransBigger,"
                SqlString += "[TransSmaller] = @TransSmaller,"
                SqlString += "[TransHome] = @TransHome,"
                SqlString += "[TransFind] = @TransFind,"
                SqlString += "[TransAllReadMessage] = @TransAllReadMessage,"
                SqlString += "[TransAddToReader] = @TransAddToReader,"
                SqlString += "[TransNextRss] = @TransNextRss,"
                SqlString += "[TransPreviousRss] = @TransPreviousRss,"
                SqlString += "[TransNextTen] = @TransNextTen"
            Else
                SqlString += "[Name] = ?,"
                SqlString += "[TransNext] = ?,"
                SqlString += "[TransRefresh] = ?,"
                SqlString += "[TransAllRead] = ?,"
                SqlString += "[TransOpen] = ?,"
                SqlString += "[TransClose] = ?,"
                SqlString += "[TransOrigninal] = ?,"
                SqlString += "[TransRead] = ?,"
                SqlString += "[TransSearch] = ?,"
                SqlString += "[TransBack] = ?,"
                SqlString += "[TransBigger] = ?,"
                SqlString += "[TransSmaller] = ?,"
                SqlString += "[TransHome] = ?,"
                SqlString += "[TransFind] = ?,"
                SqlString += "[TransAllReadMessage] = ?,"
                SqlString += "[TransAddToReader] = ?,"
                SqlString += "[TransNextRss] = ?,"
                SqlString += "[TransPreviousRss] = ?,"
                SqlString += "[TransNextTen] = ?"
            End If
            If ClsGlobal.IsSqlServer = False Then
                SqlString += " Where [TranslationsID] = @TranslationsID"
            Else
                SqlString += " Where [TranslationsID] = ?"
            End If
            Command = New OleDbCommand(SqlString, SqlConnection)
            ' Each text value is sent as VarWChar with size 50, the same limit CheckData enforces.
            ' An empty string is stored as DBNull, and Fetch later reads that NULL back as an
            ' empty string.
            Command.Parameters.Add(New OleDbParameter("Name", OleDbType.VarWChar))
            Command.Parameters("Name").Size = 50

            If (Name <> "") Then
                Command.Parameters("Name").Value = Name
            Else
                Command.Parameters("Name").Value = System.DBNull.Value
            End If

            Command.Parameters.Add(New OleDbParameter("TransNext", OleDbType.VarWChar))
            Command.Parameters("TransNext").Size = 50

            If (TransNext <> "") Then
                Command.Parameters("TransNext").Value = TransNext
            Else
                Command.Parameters("TransNext").Value = System.DBNull.Value
            End If

            Command.Parameters.Add(New OleDbParameter("TransRefresh", OleDbType.VarWChar))
            Command.Parameters("TransRefresh").Size = 50

            If (TransRefresh <> "") Then
                Command.Parameters("TransRefresh").Value = TransRefresh
            Else
                Command.Parameters("TransRefresh").Value = System.DBNull.Value
            End If

            Command.Parameters.Add(New OleDbParameter("TransAllRead", OleDbType.VarWChar))
            Command.Parameters("TransAllRead").Size = 50

            If (TransAllRead <> "") Then
                Command.Parameters("TransAllRead").Value = TransAllRead
            Else
                Command.Parameters("TransAllRead").Value = System.DBNull.Value
            End If

            Command.Parameters.Add(New OleDbParameter("TransOpen", OleDbType.VarWChar))
            Command.Parameters("TransOpen").Size = 50

            If (TransOpen <> "") Then
                Command.Parameters("TransOpen").Value = TransOpen
            Else
                Command.Parameters("TransOpen").Value = System.DBNull.Value
            End If

            Command.Parameters.Add(New OleDbParameter("TransClose", OleDbType.VarWChar))
            Command.Parameters("TransClose").Size = 50

            If (TransClose <> "") Then
                Command.Parameters("TransClose").Value = TransClose
            Else
                Command.Parameters("TransClose").Value = System.DBNull.Value
            End If

            Command.Parameters.Add(New OleDbParameter("TransOrigninal", OleDbType.VarWChar))
            Command.Parameters("TransOrigninal").Size = 50

            If (TransOrigninal <> "") Then
                Command.Parameters("TransOrigninal").Value = TransOrigninal
            Else
                Command.Parameters("TransOrigninal").Value = System.DBNull.Value
            End If

            Command.Parameters.Add(New OleDbParameter("TransRead", OleDbType.VarWChar))
            Command.Parameters("TransRead").Size = 50

            If (TransRead <> "") Then
                Command.Parameters("TransRead").Value = TransRead
            Else
                Command.Parameters("TransRead").Value = System.DBNull.Value
            End If

            Command.Parameters.Add(New OleDbParameter("TransSearch", OleDbType.VarWChar))
            Command.Parameters("TransSearch").Size = 50

            If (TransSearch <> "") Then
                Command.Parameters("TransSearch").Value = TransSearch
            Else
                Command.Parameters("TransSearch").Value = System.DBNull.Value
            End If

            Command.Parameters.Add(New OleDbParameter("TransBack", OleDbType.VarWChar))
            Command.Parameters("TransBack").Size = 50

            If (TransBack <> "") Then
                Command.Parameters("TransBack").Value = TransBack
            Else
                Command.Parameters("TransBack").Value = System.DBNull.Value
            End If

            Command.Parameters.Add(New OleDbParameter("TransBigger", OleDbType.VarWChar))
            Command.Parameters("TransBigger").Size = 50

            If (TransBigger <> "") Then
                Command.Parameters("TransBigger").Value = TransBigger
            Else
                Command.Parameters("TransBigger").Value = System.DBNull.Value
            End If

            Command.Parameters.Add(New OleDbParameter("TransSmaller", OleDbType.VarWChar))
            Command.Parameters("TransSmaller").Size = 50

            If (TransSmaller <> "") Then
                Command.Parameters("TransSmaller").Value = TransSmaller
            Else
                Command.Parameters("TransSmaller").Value = System.DBNull.Value
            End If

            Command.Parameters.Add(New OleDbParameter("TransHome", OleDbType.VarWChar))
            Command.Parameters("TransHome").Size = 50

            If (TransHome <> "") Then
                Command.Parameters("TransHome").Value = TransHome
            Else
                Command.Parameters("TransHome").Value = System.DBNull.Value
            End If

            Command.Parameters.Add(New OleDbParameter("TransFind", OleDbType.VarWChar))
            Command.Parameters("TransFind").Size = 50

            If (TransFind <> "") Then
                Command.Parameters("TransFind").Value = TransFind
            Else
                Command.Parameters("TransFind").Value = System.DBNull.Value
            End If

            Command.Parameters.Add(New OleDbParameter("TransAllReadMessage", OleDbType.VarWChar))
            Command.Parameters("TransAllReadMessage").Size = 50

            If (TransAllReadMessage <> "") Then
                Command.Parameters("TransAllReadMessage").Value = TransAllReadMessage
            Else
                Command.Parameters("TransAllReadMessage").Value = System.DBNull.Value
            End If

            Command.Parameters.Add(New OleDbParameter("TransAddToReader", OleDbType.VarWChar))
            Command.Parameters("TransAddToReader").Size = 50

            If (TransAddToReader <> "") Then
                Command.Parameters("TransAddToReader").Value = TransAddToReader
            Else
                Command.Parameters("TransAddToReader").Value = System.DBNull.Value
            End If

            Command.Parameters.Add(New OleDbParameter("TransNextRss", OleDbType.VarWChar))
            Command.Parameters("TransNextRss").Size = 50

            If (TransNextRss <> "") Then
                Command.Parameters("TransNextRss").Value = TransNextRss
            Else
                Command.Parameters("TransNextRss").Value = System.DBNull.Value
            End If

            Command.Parameters.Add(New OleDbParameter("TransPreviousRss", OleDbType.VarWChar))
            Command.Parameters("TransPreviousRss").Size = 50

            If (TransPreviousRss <> "") Then
                Command.Parameters("TransPreviousRss").Value = TransPreviousRss
            Else
                Command.Parameters("TransPreviousRss").Value = System.DBNull.Value
            End If

            Command.Parameters.Add(New OleDbParameter("TransNextTen", OleDbType.VarWChar))
            Command.Parameters("TransNextTen").Size = 50

            If (TransNextTen <> "") Then
                Command.Parameters("TransNextTen").Value = TransNextTen
            Else
                Command.Parameters("TransNextTen").Value = System.DBNull.Value
            End If


            ' The key is added last so it fills the WHERE placeholder.
            Command.Parameters.Add(New OleDbParameter("TranslationsID", OleDbType.Guid, 8, "TranslationsID"))
            Command.Parameters("TranslationsID").Value = TranslationsID


            'Execute the query
            Command.ExecuteNonQuery()

            Update = True

        Catch SqlException As OleDbException
            Update = False
            ErrorMessage = SqlException.Message
        End Try
        ' Runs after both success and an OleDbException; only a private connection is actually
        ' closed.
        Closeconnection()
    End Function


    '*****************************************************************************************
    '   AddNew Method
    '
    '*****************************************************************************************
    Public Function AddNew() As Boolean
        ' Inserts the current property values as a new row. Unlike Update, OpenConnection runs
        ' outside any Try, so a connection failure propagates. Only an OleDbException from the
        ' insert becomes False with ErrorMessage set. On success with NoNewGuid False,
        ' TranslationsID holds the Guid the row was stored under.
        Dim GetKeyID As String

        If Not CheckData() Then
            AddNew = False
            Exit Function
        End If

        'To restore default data if user has filled the data
        DefaultRestore()

        Dim mEnc As New CryptoCore
        OpenConnection()
        'Insert Query
        Dim SqlString As String
        ' The column list starts with TranslationsID. The key parameter is therefore added first,
        ' and the text parameters follow in the same order as the columns.
        SqlString = "Insert Into Translations (  [TranslationsID],  [Name],  [TransNext],  [TransRefresh],  [TransAllRead],  [TransOpen],  [TransClose],  [TransOrigninal],  [TransRead],  [TransSearch],  [TransBack],  [TransBigger],  [TransSmaller],  [TransHome],  [TransFind],  [TransAllReadMessage],  [TransAddToReader],  [TransNextRss],  [TransPreviousRss],  [TransNextTen])"

        If ClsGlobal.IsSqlServer = False Then
            SqlString += "Values ( @TranslationsID ,  @Name ,  @TransNext ,  @TransRefresh ,  @TransAllRead ,  @TransOpen ,  @TransClose ,  @TransOrigninal ,  @TransRead ,  @TransSearch ,  @TransBack ,  @TransBigger ,  @TransSmaller ,  @TransHome ,  @TransFind ,  @TransAllReadMessage ,  @TransAddToReader ,  @TransNextRss ,  @TransPreviousRss ,  @TransNextTen )"
        Else
            SqlString += "Values ( ?,  ?,  ?,  ?,  ?,  ?,  ?,  ?,  ?,  ?,  ?,  ?,  ?,  ?,  ?,  ?,  ?,  ?,  ?,  ?)"
        End If
        Dim Command As OleDbCommand
        Command = New OleDbCommand(SqlString, SqlConnection)
        Command.Parameters.Add(New OleDbParameter("TranslationsID", OleDbType.Guid, 8, "TranslationsID"))

        ' NoNewGuid True keeps the caller's TranslationsID, which ImportDataView uses to preserve
        ' imported keys. Otherwise a fresh Guid is generated and written back to the property, so
        ' the caller can Update or Delete the new row afterwards.
        If NoNewGuid Then
            Command.Parameters("TranslationsID").Value = TranslationsID
        Else
            Dim id As Guid = Guid.NewGuid()
            Command.Parameters("TranslationsID").Value = id
            TranslationsID = id
        End If


        ' Same binding rule as in Update: a 50-character VarWChar parameter, with an empty string
        ' sent as DBNull.
        Command.Parameters.Add(New OleDbParameter("Name", OleDbType.VarWChar))
        Command.Parameters("Name").Size = 50

        If (Name <> "") Then
            Command.Parameters("Name").Value = Name
        Else
            Command.Parameters("Name").Value = System.DBNull.Value
        End If

        Command.Parameters.Add(New OleDbParameter("TransNext", OleDbType.VarWChar))
        Command.Parameters("TransNext").Size = 50

        If (TransNext <> "") Then
            Command.Parameters("TransNext").Value = TransNext
        Else
            Command.Parameters("TransNext").Value = System.DBNull.Value
        End If

        Command.Parameters.Add(New OleDbParameter("TransRefresh", OleDbType.VarWChar))
        Command.Parameters("TransRefresh").Size = 50

        If (TransRefresh <> "") Then
            Command.Parameters("TransRefresh").Value = TransRefresh
        Else
            Command.Parameters("TransRefresh").Value = System.DBNull.Value
        End If

        Command.Parameters.Add(New OleDbParameter("TransAllRead", OleDbType.VarWChar))
        Command.Parameters("TransAllRead").Size = 50

        If (TransAllRead <> "") Then
            Command.Parameters("TransAllRead").Value = TransAllRead
        Else
            Command.Parameters("TransAllRead").Value = System.DBNull.Value
        End If

        Command.Parameters.Add(New OleDbParameter("TransOpen", OleDbType.VarWChar))
        Command.Parameters("TransOpen").Size = 50

        If (TransOpen <> "") Then
            Command.Parameters("TransOpen").Value = TransOpen
        Else
            Command.Parameters("TransOpen").Value = System.DBNull.Value
        End If

        Command.Parameters.Add(New OleDbParameter("TransClose", OleDbType.VarWChar))
        Command.Parameters("TransClose").Size = 50

        If (TransClose <> "") Then
            Command.Parameters("TransClose").Value = TransClose
        Else
            Command.Parameters("TransClose").Value = System.DBNull.Value
        End If

        Command.Parameters.Add(New OleDbParameter("TransOrigninal", OleDbType.VarWChar))
        Command.Parameters("TransOrigninal").Size = 50

        If (TransOrigninal <> "") Then
            Command.Parameters("TransOrigninal").Value = TransOrigninal
        Else
            Command.Parameters("TransOrigninal").Value = System.DBNull.Value
        End If

        Command.Parameters.Add(New OleDbParameter("TransRead", OleDbType.VarWChar))
        Command.Parameters("TransRead").Size = 50

        If (TransRead <> "") Then
            Command.Parameters("TransRead").Value = TransRead
        Else
            Command.Parameters("TransRead").Value = System.DBNull.Value
        End If

        Command.Parameters.Add(New OleDbParameter("TransSearch", OleDbType.VarWChar))
        Command.Parameters("TransSearch").Size = 50

        If (TransSearch <> "") Then
            Command.Parameters("TransSearch").Value = TransSearch
        Else
            Command.Parameters("TransSearch").Value = System.DBNull.Value
        End If

        Command.Parameters.Add(New OleDbParameter("TransBack", OleDbType.VarWChar))
        Command.Parameters("TransBack").Size = 50

        If (TransBack <> "") Then
            Command.Parameters("TransBack").Value = TransBack
        Else
            Command.Parameters("TransBack").Value = System.DBNull.Value
        End If

        Command.Parameters.Add(New OleDbParameter("TransBigger", OleDbType.VarWChar))
        Command.Parameters("TransBigger").Size = 50

        If (TransBigger <> "") Then
            Command.Parameters("TransBigger").Value = TransBigger
        Else
            Command.Parameters("TransBigger").Value = System.DBNull.Value
        End If

        Command.Parameters.Add(New OleDbParameter("TransSmaller", OleDbType.VarWChar))
        Command.Parameters("TransSmaller").Size = 50

        If (TransSmaller <> "") Then
            Command.Parameters("TransSmaller").Value = TransSmaller
        Else
            Command.Parameters("TransSmaller").Value = System.DBNull.Value
        End If

        Command.Parameters.Add(New OleDbParameter("TransHome", OleDbType.VarWChar))
        Command.Parameters("TransHome").Size = 50

        If (TransHome <> "") Then
            Command.Parameters("TransHome").Value = TransHome
        Else
            Command.Parameters("TransHome").Value = System.DBNull.Value
        End If

        Command.Parameters.Add(New OleDbParameter("TransFind", OleDbType.VarWChar))
        Command.Parameters("TransFind").Size = 50

        If (TransFind <> "") Then
            Command.Parameters("TransFind").Value = TransFind
        Else
            Command.Parameters("TransFind").Value = System.DBNull.Value
        End If

        Command.Parameters.Add(New OleDbParameter("TransAllReadMessage", OleDbType.VarWChar))
        Command.Parameters("TransAllReadMessage").Size = 50

        If (TransAllReadMessage <> "") Then
            Command.Parameters("TransAllReadMessage").Value = TransAllReadMessage
        Else
            Command.Parameters("TransAllReadMessage").Value = System.DBNull.Value
        End If

        Command.Parameters.Add(New OleDbParameter("TransAddToReader", OleDbType.VarWChar))
        Command.Parameters("TransAddToReader").Size = 50

        If (TransAddToReader <> "") Then
            Command.Parameters("TransAddToReader").Value = TransAddToReader
        Else
            Command.Parameters("TransAddToReader").Value = System.DBNull.Value
        End If

        Command.Parameters.Add(New OleDbParameter("TransNextRss", OleDbType.VarWChar))
        Command.Parameters("TransNextRss").Size = 50

        If (TransNextRss <> "") Then
            Command.Parameters("TransNextRss").Value = TransNextRss
        Else
            Command.Parameters("TransNextRss").Value = System.DBNull.Value
        End If

        Command.Parameters.Add(New OleDbParameter("TransPreviousRss", OleDbType.VarWChar))
        Command.Parameters("TransPreviousRss").Size = 50

        If (TransPreviousRss <> "") Then
            Command.Parameters("TransPreviousRss").Value = TransPreviousRss
        Else
            Command.Parameters("TransPreviousRss").Value = System.DBNull.Value
        End If

        Command.Parameters.Add(New OleDbParameter("TransNextTen", OleDbType.VarWChar))
        Command.Parameters("TransNextTen").Size = 50

        If (TransNextTen <> "") Then
            Command.Parameters("TransNextTen").Value = TransNextTen
        Else
            Command.Parameters("TransNextTen").Value = System.DBNull.Value
        End If


        '   Execute the query
        Try
            Command.ExecuteNonQuery()
            AddNew = True
        Catch SqlException As OleDbException
            GetKeyID = SqlException.Message
            AddNew = False
            ErrorMessage = SqlException.Message
        End Try
        Closeconnection()
    End Function
    ''' <summary>
    ''' Loads one row by key into the properties and returns True only when exactly one row matches.
    ''' Clear runs first, so a failed or partial load leaves empty strings rather than values from
    ''' an earlier record, and NULL columns stay empty. Only OleDbException is caught; other errors
    ''' propagate without reaching Closeconnection.
    ''' </summary>
    Public Function Fetch(ByVal TranslationsID As Guid) As Boolean
        Try
            Clear()

            'Open the connection
            OpenConnection()

            Dim Command As OleDbCommand
            Dim MyDa As OleDbDataAdapter
            Dim Ds As DataSet
            'Get data into data
            Dim dvw As DataView

            Command = New OleDbCommand
            Command.Connection = SqlConnection
            Command.CommandType = CommandType.Text
            ' Clear has just set the key to Guid.Empty. Storing the requested key here means
            ' TranslationsID still holds that value even when no row is found, and ImportDataView
            ' then inserts under it.
            _TranslationsID = TranslationsID

            'Get data into dataview
            Dim SqlString As String
            ' Same placeholder switch as in Update, with a single key parameter.
            If ClsGlobal.IsSqlServer = False Then
                SqlString = "Select * From Translations where " & vbTab & vbTab & "TranslationsID = @TranslationsID"
            Else
                SqlString = "Select * From Translations where " & vbTab & vbTab & "TranslationsID = ?"
            End If
            Command = New OleDbCommand(SqlString, SqlConnection)
            Command.Parameters.Add(New OleDbParameter("TranslationsID", OleDbType.Guid, 8, "TranslationsID"))
            Command.Parameters("TranslationsID").Value = TranslationsID

            MyDa = New OleDbDataAdapter(Command)
            Ds = New DataSet
            MyDa.Fill(Ds)
            If Ds.Tables.Count > 0 Then
                dvw = Ds.Tables(0).DefaultView
                ' Zero matches or more than one both return False, and in either case no
                ' properties are filled.
                If dvw.Count = 1 Then
                    If (Not IsDBNull(dvw.Item(0)("TranslationsID"))) Then
                        Dim ConvertFromString As New System.ComponentModel.GuidConverter()
                        ' The stored key is read back through GuidConverter's string form and
                        ' replaces the requested key, so the property reflects the value exactly
                        ' as the database returns it.
                        TranslationsID = New Guid(ConvertFromString.ConvertToString(dvw.Item(0)("TranslationsID")))
                    End If

                    If (Not IsDBNull(dvw.Item(0)("Name"))) Then
                        Name = Convert.ToString(dvw.Item(0)("Name"))
                    End If

                    If (Not IsDBNull(dvw.Item(0)("TransNext"))) Then
                        TransNext = Convert.ToString(dvw.Item(0)("TransNext"))
                    End If

                    If (Not IsDBNull(dvw.Item(0)("TransRefresh"))) Then
                        TransRefresh = Convert.ToString(dvw.Item(0)("TransRefresh"))
                    End If

                    If (Not IsDBNull(dvw.Item(0)("TransAllRead"))) Then
                        TransAllRead = Convert.ToString(dvw.Item(0)("TransAllRead"))
                    End If

                    If (Not IsDBNull(dvw.Item(0)("TransOpen"))) Then
                        TransOpen = Convert.ToString(dvw.Item(0)("TransOpen"))
                    End If

                    If (Not IsDBNull(dvw.Item(0)("TransClose"))) Then
                        TransClose = Convert.ToString(dvw.Item(0)("TransClose"))
                    End If

                    If (Not IsDBNull(dvw.Item(0)("TransOrigninal"))) Then
                        TransOrigninal = Convert.ToString(dvw.Item(0)("TransOrigninal"))
                    End If

                    If (Not IsDBNull(dvw.Item(0)("TransRead"))) Then
                        TransRead = Convert.ToString(dvw.Item(0)("TransRead"))
                    End If

                    If (Not IsDBNull(dvw.Item(0)("TransSearch"))) Then
                        TransSearch = Convert.ToString(dvw.Item(0)("TransSearch"))
                    End If

                    If (Not IsDBNull(dvw.Item(0)("TransBack"))) Then
                        TransBack = Convert.ToString(dvw.Item(0)("TransBack"))
                    End If

                    If (Not IsDBNull(dvw.Item(0)("TransBigger"))) Then
                        TransBigger = Convert.ToString(dvw.Item(0)("TransBigger"))
                    End If

                    If (Not IsDBNull(dvw.Item(0)("TransSmaller"))) Then
                        TransSmaller = Convert.ToString(dvw.Item(0)("TransSmaller"))
                    End If

                    If (Not IsDBNull(dvw.Item(0)("TransHome"))) Then
                        TransHome = Convert.ToString(dvw.Item(0)("TransHome"))
                    End If

                    If (Not IsDBNull(dvw.Item(0)("TransFind"))) Then
                        TransFind = Convert.ToString(dvw.Item(0)("TransFind"))
                    End If

                    If (Not IsDBNull(dvw.Item(0)("TransAllReadMessage"))) Then
                        TransAllReadMessage = Convert.ToString(dvw.Item(0)("TransAllReadMessage"))
                    End If

                    If (Not IsDBNull(dvw.Item(0)("TransAddToReader"))) Then
                        TransAddToReader = Convert.ToString(dvw.Item(0)("TransAddToReader"))
                    End If

                    If (Not IsDBNull(dvw.Item(0)("TransNextRss"))) Then
                        TransNextRss = Convert.ToString(dvw.Item(0)("TransNextRss"))
                    End If

                    If (Not IsDBNull(dvw.Item(0)("TransPreviousRss"))) Then
                        TransPreviousRss = Convert.ToString(dvw.Item(0)("TransPreviousRss"))
                    End If

                    If (Not IsDBNull(dvw.Item(0)("TransNextTen"))) Then
                        TransNextTen = Convert.ToString(dvw.Item(0)("TransNextTen"))
                    End If


                    Dim mEnc As New CryptoCore

                    Fetch = True
                Else
                    Fetch = False
                End If
            End If
        Catch SqlException As OleDbException
            ErrorMessage = SqlException.Message
            Fetch = False
        End Try
        Closeconnection()
    End Function
    ''' <summary>
    ''' Called by Update and AddNew after CheckData passes and before the SQL is built. Anything it
    ''' assigns to the properties is what gets saved.
    ''' </summary>
    Public Sub DefaultRestore()
    End Sub
    ''' <summary>
    ''' Checks each text property against the 50-character parameter size, in declaration order, and
    ''' stops at the first failure. For example, a 51-character TransOpen with valid earlier fields
    ''' sets ErrorMessage to the TransOpen message and returns False without checking TransClose or
    ''' later fields. Empty values pass, and because the getters never return Nothing, Length is
    ''' never called on Nothing.
    ''' </summary>
    Public Function CheckData() As Boolean

        If (Name.Length > 50) Then
            ErrorMessage = "Name can have maximum 50 characters"
            CheckData = False
            Exit Function
        End If

        If (TransNext.Length > 50) Then
            ErrorMessage = "TransNext can have maximum 50 characters"
            CheckData = False
            Exit Function
        End If

        If (TransRefresh.Length > 50) Then
            ErrorMessage = "TransRefresh can have maximum 50 characters"
            CheckData = False
            Exit Function
        End If

        If (TransAllRead.Length > 50) Then
            ErrorMessage = "TransAllRead can have maximum 50 characters"
            CheckData = False
            Exit Function
        End If

        If (TransOpen.Length > 50) Then
            ErrorMessage = "TransOpen can have maximum 50 characters"
            CheckData = False
            Exit Function
        End If

        If (TransClose.Length > 50) Then
            ErrorMessage = "TransClose can have maximum 50 characters"
            CheckData = False
            Exit Function
        End If

        If (TransOrigninal.Length > 50) Then
            ErrorMessage = "TransOrigninal can have maximum 50 characters"
            CheckData = False
            Exit Function
        End If

        If (TransRead.Length > 50) Then
            ErrorMessage = "TransRead can have maximum 50 characters"
            CheckData = False
            Exit Function
        End If

        If (TransSearch.Length > 50) Then
            ErrorMessage = "TransSearch can have maximum 50 characters"
            CheckData = False
            Exit Function
        End If

        If (TransBack.Length > 50) Then
            ErrorMessage = "TransBack can have maximum 50 characters"
            CheckData = False
            Exit Function
        End If

        If (TransBigger.Length > 50) Then
            ErrorMessage = "TransBigger can have maximum 50 characters"
            CheckData = False
            Exit Function
        End If

        If (TransSmaller.Length > 50) Then
            ErrorMessage = "TransSmaller can have maximum 50 characters"
            CheckData = False
            Exit Function
        End If

        If (TransHome.Length > 50) Then
            ErrorMessage = "TransHome can have maximum 50 characters"
            CheckData = False
            Exit Function
        End If

        If (TransFind.Length > 50) Then
            ErrorMessage = "TransFind can have maximum 50 characters"
            CheckData = False
            Exit Function
        End If

        If (TransAllReadMessage.Length > 50) Then
            ErrorMessage = "TransAllReadMessage can have maximum 50 characters"
            CheckData = False
            Exit Function
        End If

        If (TransAddToReader.Length > 50) Then
            ErrorMessage = "TransAddToReader can have maximum 50 characters"
            CheckData = False
            Exit Function
        End If

        If (TransNextRss.Length > 50) Then
            ErrorMessage = "TransNextRss can have maximum 50 characters"
            CheckData = False
            Exit Function
        End If

        If (TransPreviousRss.Length > 50) Then
            ErrorMessage = "TransPreviousRss can have maximum 50 characters"
            CheckData = False
            Exit Function
        End If

        If (TransNextTen.Length > 50) Then
            ErrorMessage = "TransNextTen can have maximum 50 characters"
            CheckData = False
            Exit Function
        End If

        CheckData = True
    End Function
    ''' <summary>
    ''' Plain Guid property with no Nothing handling; Guid.Empty is the cleared state.
    ''' </summary>
    Public Property TranslationsID() As Guid
        Get
            Return _TranslationsID
        End Get
        Set(ByVal Value As Guid)
            _TranslationsID = Value
        End Set
    End Property

    ''' <summary>
    ''' The getter replaces Nothing with an empty string and stores it. In Visual Basic, comparing a
    ''' string with Nothing also matches an empty string, so the test is true for both. The setter
    ''' accepts Nothing, which only becomes empty on the next read.
    ''' </summary>
    Public Property Name() As String
        Get
            If _Name = Nothing Then
                _Name = ""
            End If
            Return _Name
        End Get
        Set(ByVal Value As String)
            _Name = Value
        End Set
    End Property

    ''' <summary>
    ''' This property and the seventeen text properties after it follow the same pattern as Name.
    ''' AddNew, Update and CheckData can therefore treat every one of them as a non-Nothing string.
    ''' </summary>
    Public Property TransNext() As String
        Get
            If _TransNext = Nothing Then
                _TransNext = ""
            End If
            Return _TransNext
        End Get
        Set(ByVal Value As String)
            _TransNext = Value
        End Set
    End Property

    Public Property TransRefresh() As String
        Get
            If _TransRefresh = Nothing Then
                _TransRefresh = ""
            End If
            Return _TransRefresh
        End Get
        Set(ByVal Value As String)
            _TransRefresh = Value
        End Set
    End Property

    Public Property TransAllRead() As String
        Get
            If _TransAllRead = Nothing Then
                _TransAllRead = ""
            End If
            Return _TransAllRead
        End Get
        Set(ByVal Value As String)
            _TransAllRead = Value
        End Set
    End Property

    Public Property TransOpen() As String
        Get
            If _TransOpen = Nothing Then
                _TransOpen = ""
            End If
            Return _TransOpen
        End Get
        Set(ByVal Value As String)
            _TransOpen = Value
        End Set
    End Property

    Public Property TransClose() As String
        Get
            If _TransClose = Nothing Then
                _TransClose = ""
            End If
            Return _TransClose
        End Get
        Set(ByVal Value As String)
            _TransClose = Value
        End Set
    End Property

    Public Property TransOrigninal() As String
        Get
            If _TransOrigninal = Nothing Then
                _TransOrigninal = ""
            End If
            Return _TransOrigninal
        End Get
        Set(ByVal Value As String)
            _TransOrigninal = Value
        End Set
    End Property

    Public Property TransRead() As String
        Get
            If _TransRead = Nothing Then
                _TransRead = ""
            End If
            Return _TransRead
        End Get
        Set(ByVal Value As String)
            _TransRead = Value
        End Set
    End Property

    Public Property TransSearch() As String
        Get
            If _TransSearch = Nothing Then
                _TransSearch = ""
            End If
            Return _TransSearch
        End Get
        Set(ByVal Value As String)
            _TransSearch = Value
        End Set
    End Property

    Public Property TransBack() As String
        Get
            If _TransBack = Nothing Then
                _TransBack = ""
            End If
            Return _TransBack
        End Get
        Set(ByVal Value As String)
            _TransBack = Value
        End Set
    End Property

    Public Property TransBigger() As String
        Get
            If _TransBigger = Nothing Then
                _TransBigger = ""
            End If
            Return _TransBigger
        End Get
        Set(ByVal Value As String)
            _TransBigger = Value
        End Set
    End Property

    Public Property TransSmaller() As String
        Get
            If _TransSmaller = Nothing Then
                _TransSmaller = ""
            End If
            Return _TransSmaller
        End Get
        Set(ByVal Value As String)
            _TransSmaller = Value
        End Set
    End Property

    Public Property TransHome() As String
        Get
            If _TransHome = Nothing Then
                _TransHome = ""
            End If
            Return _TransHome
        End Get
        Set(ByVal Value As String)
            _TransHome = Value
        End Set
    End Property

    Public Property TransFind() As String
        Get
            If _TransFind = Nothing Then
                _TransFind = ""
            End If
            Return _TransFind
        End Get
        Set(ByVal Value As String)
            _TransFind = Value
        End Set
    End Property

    Public Property TransAllReadMessage() As String
        Get
            If _TransAllReadMessage = Nothing Then
                _TransAllReadMessage = ""
            End If
            Return _TransAllReadMessage
        End Get
        Set(ByVal Value As String)
            _TransAllReadMessage = Value
        End Set
    End Property

    Public Property TransAddToReader() As String
        Get
            If _TransAddToReader = Nothing Then
                _TransAddToReader = ""
            End If
            Return _TransAddToReader
        End Get
        Set(ByVal Value As String)
            _TransAddToReader = Value
        End Set
    End Property

    Public Property TransNextRss() As String
        Get
            If _TransNextRss = Nothing Then
                _TransNextRss = ""
            End If
            Return _TransNextRss
        End Get
        Set(ByVal Value As String)
            _TransNextRss = Value
        End Set
    End Property

    Public Property TransPreviousRss() As String
        Get
            If _TransPreviousRss = Nothing Then
                _TransPreviousRss = ""
            End If
            Return _TransPreviousRss
        End Get
        Set(ByVal Value As String)
            _TransPreviousRss = Value
        End Set
    End Property

    Public Property TransNextTen() As String
        Get
            If _TransNextTen = Nothing Then
                _TransNextTen = ""
            End If
            Return _TransNextTen
        End Get
        Set(ByVal Value As String)
            _TransNextTen = Value
        End Set
    End Property
    ''' <summary>
    ''' Always returns True.
    ''' </summary>
    Public Function BeforeUpdate() As Boolean
        BeforeUpdate = True
    End Function

    ''' <summary>
    ''' Removes every row of the table with no WHERE clause, and returns True even when the table
    ''' was already empty. An OleDbException becomes False with ErrorMessage set. The cached list is
    ''' not refreshed, so call ResetList if DvwTranslations must reflect the change.
    ''' </summary>
    Public Function DeleteAll() As Boolean

        Try
            'Open the connection
            OpenConnection()

            Dim SqlString As String
            Dim Command As OleDbCommand
            'Delete query 
            SqlString = "Delete From Translations "

            'set the delete query
            Command = New OleDbCommand(SqlString, SqlConnection)
            'Execute the query
            Command.ExecuteNonQuery()
            DeleteAll = True

        Catch SqlException As OleDbException
            DeleteAll = False
            ErrorMessage = SqlException.Message
        End Try
        Closeconnection()
    End Function

    ''' <summary>
    ''' Deletes the row whose key equals the current TranslationsID, so set the key or call Fetch
    ''' first. With Guid.Empty or an unknown key nothing is removed, but the result is still True.
    ''' The cached list keeps the old row until ResetList runs.
    ''' </summary>
    Public Function Delete() As Boolean

        Try
            'Open the connection
            OpenConnection()

            'Delete query 
            Dim SqlString As String = "Delete From Translations Where "


            ' Same placeholder switch as the other commands; the single key parameter fills it.
            If ClsGlobal.IsSqlServer = False Then
                SqlString += " TranslationsID = @TranslationsID"
            Else
                SqlString += " TranslationsID = ?"
            End If


            Dim Command As OleDbCommand

            'set the delete query
            Command = New OleDbCommand(SqlString, SqlConnection)

            Command.Parameters.Add(New OleDbParameter("TranslationsID", OleDbType.Guid, 8, "TranslationsID"))
            Command.Parameters("TranslationsID").Value = TranslationsID


            'Execute the query

            Command.ExecuteNonQuery()
            Delete = True

        Catch SqlException As OleDbException
            Delete = False
            ErrorMessage = SqlException.Message
        End Try

        Closeconnection()
    End Function


    ''' <summary>
    ''' Private helper that reads the largest TranslationsID and converts it with Convert.ToInt32.
    ''' Every exception is swallowed, in which case the function returns its default of 0, and the
    ''' connection is still closed below.
    ''' </summary>
    Private Function GetNewId() As Long
        Try
            'Open the connection
            OpenConnection()

            Dim Command As OleDbCommand
            Dim MyDa As OleDbDataAdapter
            Dim Ds As DataSet
            Dim dvw As DataView

            'Get Mximum TranslationsID
            Command = New OleDbCommand
            Command.Connection = SqlConnection
            Command.CommandType = CommandType.Text

            Dim SqlString As String = "Select Max(TranslationsID) as MaxID From Translations"
            Command = New OleDbCommand(SqlString, SqlConnection)

            MyDa = New OleDbDataAdapter(Command)
            Ds = New DataSet
            MyDa.Fill(Ds)
            If Ds.Tables.Count > 0 Then
                dvw = Ds.Tables(0).DefaultView
                If dvw.Count = 1 Then
                    GetNewId = Convert.ToInt32(dvw.Item(0)("MaxID"))
                Else
                    GetNewId = 0
                End If
            End If

        Catch
        End Try
        Closeconnection()
    End Function


    ''' <summary>
    ''' If the cached list is empty, this inserts a row from the current property values after
    ''' GetDefaulValues. Otherwise it loads the first row of the cached view, which may be older
    ''' than the table. It returns whether the insert or the load succeeded; the outcome is also in
    ''' TranslationsID and ErrorMessage.
    ''' </summary>
    Public Function FetchFirst() As Boolean
        ' Reading DvwTranslations runs GetListTranslations the first time, so this check can query
        ' the database; after that it reuses the cached view.
        If (DvwTranslations.Count = 0) Then
            'There is no data into the table so lets Set the Defaul Values
            GetDefaulValues()
            FetchFirst = AddNew()
        Else
            'Fetch the first row in the table
            FetchFirst = Fetch(New Guid(Convert.ToString(DvwTranslations.Item(0)("TranslationsID"))))
        End If
    End Function


    ''' <summary>
    ''' Called by Clear and by FetchFirst before inserting into an empty table. Assignments here
    ''' become the starting values of every cleared or first-time record.
    ''' </summary>
    Public Sub GetDefaulValues()
    End Sub

    ''' <summary>
    ''' Resets the record in memory only; nothing is written to the database until AddNew or Update
    ''' runs.
    ''' </summary>
    Public Sub Clear()
        '***************************************************************************
        '*Get the default values in a user friendly way
        '* e.g. most probably in a Flex grid you do not want Ids /Keys but the Data
        '* For this reason, in the tables Code all Keys/Ids Codes are set to ""
        '* and in the table Views all Keys/Ids verification are taken out. So you need
        '* to check Keys/Ids  before updating the database .
        '***************************************************************************
        TranslationsID = Guid.Empty
        Name = ""
        TransNext = ""
        TransRefresh = ""
        TransAllRead = ""
        TransOpen = ""
        TransClose = ""
        TransOrigninal = ""
        TransRead = ""
        TransSearch = ""
        TransBack = ""
        TransBigger = ""
        TransSmaller = ""
        TransHome = ""
        TransFind = ""
        TransAllReadMessage = ""
        TransAddToReader = ""
        TransNextRss = ""
        TransPreviousRss = ""
        TransNextTen = ""
        'defaut values
        GetDefaulValues()
    End Sub

    Public Sub SaveAll()
    End Sub

    ''' <summary>
    ''' Useful after AddNew, Update, Delete or DeleteAll, since none of them touch the cached view.
    ''' </summary>
    Public Sub ResetList()
        '******************************************************************************
        '*   GList<NewList> Reset 
        '*   Dataview will  be refreshed from the database
        '******************************************************************************
        GlDataView = GetListTranslations()
    End Sub

    ''' <summary>
    ''' Loads the unfiltered list on first read and then returns the cached view, which only
    ''' GetListTranslations and ResetList replace. Assigning to this property shows a message box
    ''' and discards the value.
    ''' </summary>
    Public Property DvwTranslations() As DataView
        Get
            If GlDataView Is Nothing Then
                GlDataView = GetListTranslations()
            End If
            Return GlDataView
        End Get
        Set(ByVal Value As DataView)
            MsgBox("Unexpected")
        End Set
    End Property
    ''' <summary>
    ''' Copies rows from another view into the table while keeping their keys. For each source row
    ''' it tries Fetch on that row's TranslationsID, and rows that load are left as they are in the
    ''' database, not updated. For the others, the properties start empty from Fetch's Clear, take
    ''' each column that exists in the source and is not NULL, and are inserted by AddNew. The
    ''' AddNew result is not checked, so failures show only in ErrorMessage, which later rows may
    ''' overwrite.
    ''' </summary>
    Public Function ImportDataView(ByVal Dvw As DataView)
        ' NoNewGuid stays True for the whole loop, so AddNew inserts under the imported key
        ' instead of generating one. It is reset after the last row.
        NoNewGuid = True
        Dim I As Integer
        For I = 0 To Dvw.Count - 1
            ' The key is read through CStr and the Guid string constructor. The source cell must
            ' therefore hold a value that constructor can parse, and it must not be NULL.
            TranslationsID = New Guid(CStr(Dvw(I)("TranslationsID")))
            If Not Fetch(TranslationsID) Then

                If FieldExist("TranslationsID", Dvw) Then
                    If Not IsDBNull(Dvw(I)("TranslationsID")) Then
                        TranslationsID = New Guid(CStr(Dvw(I)("TranslationsID")))
                    End If

                End If


                ' FieldExist matches source columns case-insensitively. A view that lacks a column
                ' simply leaves that property empty.
                If FieldExist("Name", Dvw) Then
                    If Not IsDBNull(Dvw(I)("Name")) Then
                        ' The cell is assigned through an implicit conversion from Object, so a
                        ' non-text column is stored in its string form.
                        Name = Dvw(I)("Name")
                    End If

                End If


                If FieldExist("TransNext", Dvw) Then
                    If Not IsDBNull(Dvw(I)("TransNext")) Then
                        TransNext = Dvw(I)("TransNext")
                    End If

                End If


                If FieldExist("TransRefresh", Dvw) Then
                    If Not IsDBNull(Dvw(I)("TransRefresh")) Then
                        TransRefresh = Dvw(I)("TransRefresh")
                    End If

                End If


                If FieldExist("TransAllRead", Dvw) Then
                    If Not IsDBNull(Dvw(I)("TransAllRead")) Then
                        TransAllRead = Dvw(I)("TransAllRead")
                    End If

                End If


                If FieldExist("TransOpen", Dvw) Then
                    If Not IsDBNull(Dvw(I)("TransOpen")) Then
                        TransOpen = Dvw(I)("TransOpen")
                    End If

                End If


                If FieldExist("TransClose", Dvw) Then
                    If Not IsDBNull(Dvw(I)("TransClose")) Then
                        TransClose = Dvw(I)("TransClose")
                    End If

                End If


                If FieldExist("TransOrigninal", Dvw) Then
                    If Not IsDBNull(Dvw(I)("TransOrigninal")) Then
                        TransOrigninal = Dvw(I)("TransOrigninal")
                    End If

                End If


                If FieldExist("TransRead", Dvw) Then
                    If Not IsDBNull(Dvw(I)("TransRead")) Then
                        TransRead = Dvw(I)("TransRead")
                    End If

                End If


                If FieldExist("TransSearch", Dvw) Then
                    If Not IsDBNull(Dvw(I)("TransSearch")) Then
                        TransSearch = Dvw(I)("TransSearch")
                    End If

                End If


                If FieldExist("TransBack", Dvw) Then
                    If Not IsDBNull(Dvw(I)("TransBack")) Then
                        TransBack = Dvw(I)("TransBack")
                    End If

                End If


                If FieldExist("TransBigger", Dvw) Then
                    If Not IsDBNull(Dvw(I)("TransBigger")) Then
                        TransBigger = Dvw(I)("TransBigger")
                    End If

                End If


                If FieldExist("TransSmaller", Dvw) Then
                    If Not IsDBNull(Dvw(I)("TransSmaller")) Then
                        TransSmaller = Dvw(I)("TransSmaller")
                    End If

                End If


                If FieldExist("TransHome", Dvw) Then
                    If Not IsDBNull(Dvw(I)("TransHome")) Then
                        TransHome = Dvw(I)("TransHome")
                    End If

                End If


                If FieldExist("TransFind", Dvw) Then
                    If Not IsDBNull(Dvw(I)("TransFind")) Then
                        TransFind = Dvw(I)("TransFind")
                    End If

                End If


                If FieldExist("TransAllReadMessage", Dvw) Then
                    If Not IsDBNull(Dvw(I)("TransAllReadMessage")) Then
                        TransAllReadMessage = Dvw(I)("TransAllReadMessage")
                    End If

                End If


                If FieldExist("TransAddToReader", Dvw) Then
                    If Not IsDBNull(Dvw(I)("TransAddToReader")) Then
                        TransAddToReader = Dvw(I)("TransAddToReader")
                    End If

                End If


                If FieldExist("TransNextRss", Dvw) Then
                    If Not IsDBNull(Dvw(I)("TransNextRss")) Then
                        TransNextRss = Dvw(I)("TransNextRss")
                    End If

                End If


                If FieldExist("TransPreviousRss", Dvw) Then
                    If Not IsDBNull(Dvw(I)("TransPreviousRss")) Then
                        TransPreviousRss = Dvw(I)("TransPreviousRss")
                    End If

                End If


                If FieldExist("TransNextTen", Dvw) Then
                    If Not IsDBNull(Dvw(I)("TransNextTen")) Then
                        TransNextTen = Dvw(I)("TransNextTen")
                    End If

                End If

                ' CheckData still runs inside AddNew. A source value longer than 50 characters
                ' stops that row from being inserted, while the loop moves on to the next row.
                AddNew()

            End If

        Next

        NoNewGuid = False
    End Function

    ''' <summary>
    ''' Scans the columns of the view's underlying table and compares names after upper-casing both,
    ''' so "transnext" matches a column named TransNext. Returns False for a table with no columns.
    ''' </summary>
    Public Function FieldExist(ByVal Name As String, ByVal dvw As DataView) As Boolean
        Dim I As Integer
        For I = 0 To dvw.Table.Columns.Count - 1
            If Name.ToUpper = dvw.Table.Columns(I).ColumnName.ToUpper Then
                Return True
            End If
        Next
        Return False
    End Function


    Private _noNewguid As Boolean
    ''' <summary>
    ''' Read only by AddNew: True makes it insert under the current TranslationsID instead of a new
    ''' Guid. ImportDataView sets it for the length of its loop. After any manual use, set it back
    ''' to False, or later AddNew calls will reuse the same key.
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
