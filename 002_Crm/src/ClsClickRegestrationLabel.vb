' Reads and writes rows of the ClickRegestrationLabel table, each holding a Code and a Label,
' through OLE DB. The Code and Label properties hold the current record: Fetch fills them from the
' database, and AddNew, Update and Delete write them back. Update and AddNew first run CheckData
' and return False before touching the database if it fails. Every data method calls
' OpenConnection first and Closeconnection last, and both depend on the shared _forcenew flag.
' GetListClickRegestrationLabel caches its result in GlDataView, which DvwClickRegestrationLabel
' and FetchFirst reuse until ResetList reloads it.
Imports System
Imports System.Data
Imports System.Data.OleDb
Imports System.Data.SqlClient
Public Class ClsClickRegestrationLabel
    Public XmlFileName As String
    ''' <summary>
    ''' Cache of the last list loaded by GetListClickRegestrationLabel; Nothing until the first
    ''' load.
    ''' </summary>
    Private GlDataView As DataView


    Private _Code As String = ""
    Private _Label As String = ""


    ''' <summary>
    ''' Starts as an unopened connection; OpenConnection replaces it with either a fresh connection
    ''' or one from ClsGlobal.GetConnection.
    ''' </summary>
    Public SqlConnection As New OleDbConnection
    ''' <summary>
    ''' Set from the exception text when a write or Fetch fails, or by CheckData; it is not cleared
    ''' on success.
    ''' </summary>
    Public ErrorMessage As String
    Public TheConnectionString As String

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
    ''' Passing True for fore puts the object in own-connection mode, so each call opens a new
    ''' connection and Closeconnection closes it.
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
    Public Sub New()
        MyBase.New()
    End Sub
    ''' <summary>
    ''' Returns True when the table has at least one row. It also returns False when the query fails
    ''' or yields no table, and the connection is released in both paths.
    ''' </summary>
    Public Function HasItems() As Boolean
        Try
            OpenConnection()
            Dim myCommand As New OleDbCommand()
            Dim dvwDataView As DataView
            myCommand.Connection = SqlConnection
            myCommand.CommandType = CommandType.Text
            Dim da As OleDbDataAdapter
            myCommand.CommandText = "Select Top 1 Code from ClickRegestrationLabel"
            da = New OleDbDataAdapter(myCommand)
            Dim ds As New DataSet()
            da.Fill(ds)
            If ds.Tables.Count > 0 Then
                dvwDataView = ds.Tables(0).DefaultView
                If dvwDataView.Count > 0 Then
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
    Private _Sqlspecial As String = ""
    Public Property SqlSpecial() As String
        Get
            Return _Sqlspecial
        End Get
        Set(ByVal Value As String)
            _Sqlspecial = Value
        End Set
    End Property

    ''' <summary>
    ''' Criteria is appended after " Where " without changes, so it must be valid SQL text. For
    ''' example, "Code='A'" yields "Select  ClickRegestrationLabel.* From ClickRegestrationLabel
    ''' Where Code='A'". When SqlSpecial is set, it replaces the whole base select.
    ''' </summary>
    Public Function GetListClickRegestrationLabel(Optional ByVal Criteria As String = "") _
           As DataView
        OpenConnection()
        Dim SqlString As String
        Dim MyCommand As New OleDbCommand()
        Dim DvwDataView As DataView
        DvwDataView = Nothing
        MyCommand.Connection = SqlConnection
        MyCommand.CommandType = CommandType.Text
        If SqlSpecial = "" Then
            SqlString = "Select  ClickRegestrationLabel.* "
            SqlString = SqlString + "From ClickRegestrationLabel "
        Else
            SqlString = SqlSpecial
        End If
        If Criteria <> "" Then
            SqlString = SqlString & " Where " & Criteria
        End If
        ' Only the main database connection gets the SQL unchanged; any other connection string
        ' goes through ClsGlobal.AdaptSql first.
        If ConnectionStringDatabase = ClsGlobal.ConnectionDatabase Then
            MyCommand.CommandText = SqlString
        Else
            MyCommand.CommandText = ClsGlobal.AdaptSql(SqlString)
        End If
        Dim da As New OleDbDataAdapter(MyCommand)
        Dim ds As New DataSet()
        Try
            da.Fill(ds)
        Catch
            Closeconnection()
            Throw
        End Try
        If ds.Tables.Count > 0 Then
            DvwDataView = ds.Tables(0).DefaultView
        End If
        ' Each load refreshes the cache, even if the load returns Nothing when no table comes
        ' back.
        GlDataView = DvwDataView
        GetListClickRegestrationLabel = DvwDataView
        Closeconnection()
    End Function

    Private _forcenew As Boolean
    ''' <summary>
    ''' Closes only in own-connection mode. Connections obtained from ClsGlobal.GetConnection are
    ''' left open for other users.
    ''' </summary>
    Public Function Closeconnection()
        If _forcenew = True Then
            If SqlConnection.State = ConnectionState.Open Then
                SqlConnection.Close()
            End If
        End If
    End Function

    Private Sub OpenConnection()
        Dim TheConnectionString As String
        If ConnectionStringDatabase = "" Then
            TheConnectionString = ClsGlobal.GetConnectionString
        Else
            TheConnectionString = ConnectionStringDatabase
        End If
        ' A connection string containing "Server=tcp" in any letter case switches on
        ' own-connection mode for good, because _forcenew is never set back to False.
        Dim myTest As String = "Server=tcp"
        If InStr(1, TheConnectionString.ToUpper, myTest.ToUpper) <> 0 Then
            _forcenew = True
        End If
        If _forcenew = True Then
            If SqlConnection.State <> ConnectionState.Open Then
                SqlConnection = New OleDbConnection
                ' Copies the global connection string into ConnectionStringDatabase, so later
                ' calls and the AdaptSql check in the list query use that value.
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
    ''' Writes Label for the row matching the current Code. Returns False with ErrorMessage set when
    ''' validation or the command fails.
    ''' </summary>
    Public Function Update() As Boolean
        If CheckData() = False Then
            Return False
        End If
        DefaultRestore()
        Try
            Dim CryptObj As New CommonLib.CryptoCore
            OpenConnection()
            Dim sqlstring As String
            sqlstring = "Update ClickRegestrationLabel Set"
            ' The SQL Server setting picks positional ? markers; otherwise named @ markers are
            ' used. Parameters are added in the order the markers appear, Label then Code, because
            ' OLE DB binds them by position.
            If ClsGlobal.IsSqlServer = False Then
                sqlstring = sqlstring + "[Label] = @Label"
            Else
                sqlstring = sqlstring + "[Label] = ?"
            End If
            If ClsGlobal.IsSqlServer = False Then
                sqlstring = sqlstring & " Where [Code] = @Code"
            Else
                sqlstring = sqlstring & " Where [Code] = ?"
            End If
            Dim SqlUpdateCommand As New OleDbCommand(sqlstring, SqlConnection)
            SqlUpdateCommand.Parameters.Add(New OleDbParameter("Label", OleDbType.VarWChar))
            SqlUpdateCommand.Parameters("Label").Size = 50
            ' An empty Label is stored as NULL rather than as an empty string.
            If Label <> "" Then
                SqlUpdateCommand.Parameters("Label").Value = Label
            Else
                SqlUpdateCommand.Parameters("Label").Value = DBNull.Value
            End If
            SqlUpdateCommand.Parameters.Add(New OleDbParameter("Code", OleDbType.VarWChar))
            SqlUpdateCommand.Parameters("Code").Size = 50
            If Code <> "" Then
                SqlUpdateCommand.Parameters("Code").Value = Code
            Else
                SqlUpdateCommand.Parameters("Code").Value = DBNull.Value
            End If

            SqlUpdateCommand.ExecuteNonQuery()
            Update = True
        Catch SqlException As OleDbException
            Update = False
            ErrorMessage = SqlException.Message
        End Try
        Closeconnection()
    End Function


    ''' <summary>
    ''' Inserts the current Code and Label as a new row. Empty values become NULL, and a database
    ''' error returns False with ErrorMessage set.
    ''' </summary>
    Public Function AddNew() As Boolean
        Dim SqlString As String
        If CheckData() = False Then
            Return False
        End If


        DefaultRestore()
        Dim CryptObj As New CommonLib.CryptoCore
        OpenConnection()
        SqlString = "Insert Into ClickRegestrationLabel (  [Code],  [Label])"

        If ClsGlobal.IsSqlServer = False Then
            SqlString += "Values ( @Code ,  @Label )"
        Else
            SqlString += "Values ( ?,  ?)"
        End If
        Dim SqlCommand As New OleDbCommand(SqlString, SqlConnection)
        SqlCommand.Parameters.Add(New OleDbParameter("Code", OleDbType.VarWChar))
        SqlCommand.Parameters("Code").Size = 50
        If Code <> "" Then
            SqlCommand.Parameters("Code").Value = Code
        Else
            SqlCommand.Parameters("Code").Value = DBNull.Value
        End If

        SqlCommand.Parameters.Add(New OleDbParameter("Label", OleDbType.VarWChar))
        SqlCommand.Parameters("Label").Size = 50
        If Label <> "" Then
            SqlCommand.Parameters("Label").Value = Label
        Else
            SqlCommand.Parameters("Label").Value = DBNull.Value
        End If

        Try
            SqlCommand.ExecuteNonQuery()
            AddNew = True
        Catch SqlException As OleDbException
            Dim exceptionMessage As String
            exceptionMessage = SqlException.Message
            AddNew = False
            ErrorMessage = SqlException.Message
        End Try
        Closeconnection()
    End Function
    ''' <summary>
    ''' Loads the row whose Code equals the argument into Code and Label. Returns True only when
    ''' exactly one row matches.
    ''' </summary>
    Public Function Fetch(ByVal Code As String) As Boolean
        Try
            ' Clear runs first, so a NULL column leaves the property as "". When no row matches,
            ' Code still holds the requested value and Label is "".
            Me.Clear()
            OpenConnection()
            Dim sqlSString As String
            Dim MyCommand As OleDbCommand
            Dim Dvw As DataView
            MyCommand = New OleDbCommand()
            MyCommand.Connection = SqlConnection
            MyCommand.CommandType = CommandType.Text
            _Code = Code
            If ClsGlobal.IsSqlServer = False Then
                sqlSString = "Select * From ClickRegestrationLabel where " & _
                vbTab & vbTab & "Code = @Code"
            Else
                sqlSString = "Select * From ClickRegestrationLabel where " & _
                vbTab & vbTab & "Code = ?"
            End If
            MyCommand = New OleDbCommand(sqlSString, SqlConnection)
            ' A single parameter serves both the @Code and ? forms, since OLE DB binds by
            ' position.
            MyCommand.Parameters.Add(New OleDbParameter("@Code", OleDbType.VarChar, 50, "Code"))
            MyCommand.Parameters("@Code").Value = Code
            Dim da As New OleDbDataAdapter(MyCommand)
            Dim ds As New DataSet()
            da.Fill(ds)
            If ds.Tables.Count > 0 Then
                Dvw = ds.Tables(0).DefaultView
                If Dvw.Count = 1 Then
                    If IsDBNull(Dvw(0).Item("Code")) = False Then
                        Me.Code = Dvw(0).Item("Code")
                    End If
                    If IsDBNull(Dvw(0).Item("Label")) = False Then
                        Me.Label = Dvw(0).Item("Label")
                    End If
                    Dim CryptObj As New CommonLib.CryptoCore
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
    Public Sub DefaultRestore()
    End Sub
    ''' <summary>
    ''' The 50-character limits match the parameter sizes used in Update and AddNew. A 51-character
    ''' Label returns False with its message, and no command runs. Code is checked before Label, so
    ''' only the first failure is reported.
    ''' </summary>
    Public Function CheckData() As Boolean
        If Code.Length > 50 Then
            ErrorMessage = "Code can have maximum 50 characters"
            CheckData = False
            Exit Function
        End If
        If Label.Length > 50 Then
            ErrorMessage = "Label can have maximum 50 characters"
            CheckData = False
            Exit Function
        End If

        CheckData = True
    End Function

    Public Property Code() As String
        Get
            ' For strings, comparing with Nothing is also True for "", so a Nothing value is
            ' turned into "" and the getter never returns Nothing.
            If _Code = Nothing Then
                _Code = ""
            End If
            Return _Code
        End Get
        Set(ByVal Value As String)
            _Code = Value
        End Set

    End Property
    Public Property Label() As String
        Get
            If _Label = Nothing Then
                _Label = ""
            End If
            Return _Label
        End Get
        Set(ByVal Value As String)
            _Label = Value
        End Set

    End Property

    Public Function BeforeUpdate() As Boolean
        Dim ReturnValue As Boolean
        ReturnValue = True
        Return ReturnValue
    End Function


    ''' <summary>
    ''' Removes every row in the table with no condition.
    ''' </summary>
    Public Function DeleteAll() As Boolean
        Try
            OpenConnection()
            Dim SqlString As String
            SqlString = "Delete From ClickRegestrationLabel "
            Dim SqlCommand As New OleDbCommand(SqlString, SqlConnection)
            SqlCommand.ExecuteNonQuery()
            DeleteAll = True
        Catch SqlException As OleDbException
            DeleteAll = False
            ErrorMessage = SqlException.Message
        End Try
        Closeconnection()
    End Function

    ''' <summary>
    ''' Deletes by the current Code. Unlike the insert and update paths, an empty Code is sent as an
    ''' empty string, not NULL.
    ''' </summary>
    Public Function Delete() As Boolean
        Try
            OpenConnection()
            Dim SqlString As String
            SqlString = "Delete From ClickRegestrationLabel Where "
            If ClsGlobal.IsSqlServer = False Then
                SqlString += " Code = @Code"
            Else
                SqlString += " Code = ?"
            End If
            Dim SqlCommand As New OleDbCommand(SqlString, SqlConnection)
            SqlCommand.Parameters.Add(New OleDbParameter("Code", OleDbType.VarWChar, 50, "Code"))
            SqlCommand.Parameters("Code").Value = Code
            SqlCommand.ExecuteNonQuery()
            Delete = True
        Catch SqlException As OleDbException
            Delete = False
            ErrorMessage = SqlException.Message
        End Try
        Closeconnection()
    End Function
    ''' <summary>
    ''' Reads Max(Code) and converts it with CInt. On any exception, or when no table is returned,
    ''' the result stays 0, the Long default.
    ''' </summary>
    Private Function GetNewId() As Long
        Try
            OpenConnection()
            Dim Sqlstring As String
            Dim MyCommand As New OleDbCommand()
            Dim Dvw As DataView
            MyCommand.Connection = SqlConnection
            MyCommand.CommandType = CommandType.Text
            Sqlstring = "Select Max(Code) as MaxID From ClickRegestrationLabel"
            MyCommand = New OleDbCommand(Sqlstring, SqlConnection)
            Dim da As New OleDbDataAdapter(MyCommand)
            Dim ds As New DataSet()
            da.Fill(ds)
            If ds.Tables.Count > 0 Then
                Dvw = ds.Tables(0).DefaultView
                If Dvw.Count = 1 Then
                    GetNewId = CInt(Dvw(0).Item("MaxID"))
                Else
                    GetNewId = 0
                End If
            End If
        Catch
        End Try
        Closeconnection()
    End Function
    ''' <summary>
    ''' Uses the cached list and loads it on first access. If the list is empty it inserts the
    ''' current Code and Label as a new row; otherwise it fetches the first row's Code.
    ''' </summary>
    Public Function FetchFirst() As Boolean
        If Me.DvwClickRegestrationLabel.Count = 0 Then
            Me.GetDefaulValues()
            FetchFirst = AddNew()
        Else
            FetchFirst = Fetch(CStr(DvwClickRegestrationLabel(0).Item("Code")))
        End If
    End Function
    Public Sub GetDefaulValues()
    End Sub
    ''' <summary>
    ''' Blanks both fields and then applies defaults, which do nothing here because GetDefaulValues
    ''' is empty.
    ''' </summary>
    Public Sub Clear()
        Code = ""
        Label = ""
        GetDefaulValues()
    End Sub
    Public Sub SaveAll()
    End Sub
    ''' <summary>
    ''' Forces a fresh query, unlike DvwClickRegestrationLabel, which queries only when the cache is
    ''' empty.
    ''' </summary>
    Public Sub ResetList()
        GlDataView = GetListClickRegestrationLabel()
    End Sub
    Public Property DvwClickRegestrationLabel() As DataView
        Get
            If GlDataView Is Nothing Then
                GlDataView = GetListClickRegestrationLabel()
            End If
            Return GlDataView
        End Get
        Set(ByVal Value As DataView)
            ' Assigning shows a message box and leaves the cached view unchanged.
            MsgBox("Unexpected")
        End Set
    End Property

    Private _noNewguid As Boolean
    ''' <summary>
    ''' This class only stores and returns the flag.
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
