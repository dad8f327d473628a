Imports System.Data.OleDb

''' <summary>
''' Property bag for one row of the Browsers table in the local connections database: a web
''' browser a page can be opened in. Executable is its program, RegistryKey a registry key whose
''' default value holds the program's command line, and Download where to get it.
''' </summary>
Public Class ClsBrowsers
    ''' <summary>
    ''' Cached result of the last GetListBrowsers call.
    ''' </summary>
    Private GlDataView As DataView

    Private _BrowserID As Guid
    Private _BrowserName As String = ""
    Private _Executable As String = ""
    Private _Download As String = ""
    Private _RegistryKey As String = ""

    Public SqlConnection As New OleDbConnection
    ''' <summary>
    ''' Holds the message of the last failure. Success never clears it.
    ''' </summary>
    Public ErrorMessage As String

    Private _ConnectionStringDatabase As String = ""
    ''' <summary>
    ''' The connections database; empty means ClsGlobal.ConnectionDatabase.
    ''' </summary>
    Public Property ConnectionStringDatabase() As String
        Get
            Return _ConnectionStringDatabase
        End Get
        Set(ByVal Value As String)
            _ConnectionStringDatabase = Value
        End Set
    End Property

    Sub New(ByVal ConnectionString As String)
        _ConnectionStringDatabase = ConnectionString
    End Sub

    ''' <summary>
    ''' The shared, open connection to the connections database. It is left open.
    ''' </summary>
    Private Sub OpenConnection()
        If ConnectionStringDatabase <> "" Then
            SqlConnection = ClsGlobal.GetConnection(ConnectionStringDatabase)
        Else
            SqlConnection = ClsGlobal.GetConnection(ClsGlobal.ConnectionDatabase)
        End If
    End Sub

    ''' <summary>
    ''' The browsers. Criteria is raw SQL placed after WHERE.
    ''' </summary>
    Public Function GetListBrowsers(Optional ByVal Criteria As String = "") As DataView
        Dim Dvw As DataView = Nothing
        OpenConnection()
        Dim SqlCommand As String = "Select  Browsers.* From Browsers "
        If Criteria <> "" Then
            SqlCommand = SqlCommand & " Where " & Criteria
        End If
        Dim da As New OleDbDataAdapter(New OleDbCommand(SqlCommand, SqlConnection))
        Dim Ds As New DataSet()
        da.Fill(Ds)
        If Ds.Tables.Count > 0 Then
            Dvw = Ds.Tables(0).DefaultView
        End If
        GlDataView = Dvw
        Return Dvw
    End Function

    ''' <summary>
    ''' The cached list, loaded on first use.
    ''' </summary>
    Public ReadOnly Property DvwBrowsers() As DataView
        Get
            If GlDataView Is Nothing Then
                GlDataView = GetListBrowsers()
            End If
            Return GlDataView
        End Get
    End Property

    ''' <summary>
    ''' Loads one browser by key. False when no single row matches (the properties are then
    ''' cleared) or on an OleDbException, with ErrorMessage set.
    ''' </summary>
    Public Function Fetch(ByVal BrowserID As Guid) As Boolean
        Try
            Clear()
            OpenConnection()
            _BrowserID = BrowserID
            Dim cmd As New OleDbCommand("Select * From Browsers where BrowserID = ?", SqlConnection)
            cmd.Parameters.Add(New OleDbParameter("BrowserID", OleDbType.Guid, 8, "BrowserID"))
            cmd.Parameters("BrowserID").Value = BrowserID
            Dim da As New OleDbDataAdapter(cmd)
            Dim ds As New DataSet()
            da.Fill(ds)
            Fetch = False
            If ds.Tables.Count > 0 Then
                Dim dvw As DataView = ds.Tables(0).DefaultView
                If dvw.Count = 1 Then
                    If Not IsDBNull(dvw(0).Item("BrowserName")) Then
                        BrowserName = Convert.ToString(dvw(0).Item("BrowserName"))
                    End If
                    If Not IsDBNull(dvw(0).Item("Executable")) Then
                        Executable = Convert.ToString(dvw(0).Item("Executable"))
                    End If
                    If Not IsDBNull(dvw(0).Item("Download")) Then
                        Download = Convert.ToString(dvw(0).Item("Download"))
                    End If
                    If Not IsDBNull(dvw(0).Item("RegistryKey")) Then
                        RegistryKey = Convert.ToString(dvw(0).Item("RegistryKey"))
                    End If
                    Fetch = True
                End If
            End If
        Catch SQLexc As OleDbException
            ErrorMessage = SQLexc.Message
            Fetch = False
        End Try
    End Function

    ''' <summary>
    ''' Inserts the properties as a new browser under a fresh BrowserID, which is written back. An
    ''' empty text is stored as NULL.
    ''' </summary>
    Public Function AddNew() As Boolean
        OpenConnection()
        Dim myCommand As New OleDbCommand("Insert Into Browsers ( [BrowserID], [BrowserName], [Executable], " & _
            "[Download], [RegistryKey]) Values ( ?, ?, ?, ?, ?)", SqlConnection)
        BrowserID = Guid.NewGuid()
        myCommand.Parameters.Add(New OleDbParameter("BrowserID", OleDbType.Guid, 8, "BrowserID"))
        myCommand.Parameters("BrowserID").Value = BrowserID
        AddText(myCommand, "BrowserName", BrowserName)
        AddText(myCommand, "Executable", Executable)
        AddText(myCommand, "Download", Download)
        AddText(myCommand, "RegistryKey", RegistryKey)
        Try
            myCommand.ExecuteNonQuery()
            AddNew = True
        Catch SQLexc As OleDbException
            AddNew = False
            ErrorMessage = SQLexc.Message
        End Try
    End Function

    ''' <summary>
    ''' Writes the properties to the row of the current BrowserID. An empty text is stored as NULL.
    ''' </summary>
    Public Function Update() As Boolean
        Try
            OpenConnection()
            Dim myCommand As New OleDbCommand("Update Browsers Set [BrowserName] = ?, [Executable] = ?, " & _
                "[Download] = ?, [RegistryKey] = ? Where [BrowserID] = ?", SqlConnection)
            AddText(myCommand, "BrowserName", BrowserName)
            AddText(myCommand, "Executable", Executable)
            AddText(myCommand, "Download", Download)
            AddText(myCommand, "RegistryKey", RegistryKey)
            myCommand.Parameters.Add(New OleDbParameter("BrowserID", OleDbType.Guid, 8, "BrowserID"))
            myCommand.Parameters("BrowserID").Value = BrowserID
            myCommand.ExecuteNonQuery()
            Update = True
        Catch SQLexc As OleDbException
            Update = False
            ErrorMessage = SQLexc.Message
        End Try
    End Function

    ''' <summary>
    ''' Removes the row of the current BrowserID.
    ''' </summary>
    Public Function Delete() As Boolean
        Try
            OpenConnection()
            Dim myCommand As New OleDbCommand("Delete From Browsers Where [BrowserID] = ?", SqlConnection)
            myCommand.Parameters.Add(New OleDbParameter("BrowserID", OleDbType.Guid, 8, "BrowserID"))
            myCommand.Parameters("BrowserID").Value = BrowserID
            myCommand.ExecuteNonQuery()
            Delete = True
        Catch SQLexc As OleDbException
            Delete = False
            ErrorMessage = SQLexc.Message
        End Try
    End Function

    Private Sub AddText(ByVal myCommand As OleDbCommand, ByVal ParameterName As String, ByVal Value As String)
        myCommand.Parameters.Add(New OleDbParameter(ParameterName, OleDbType.VarWChar))
        If Value <> "" Then
            myCommand.Parameters(ParameterName).Value = Value
        Else
            myCommand.Parameters(ParameterName).Value = DBNull.Value
        End If
    End Sub

    ''' <summary>
    ''' Resets every field and the key.
    ''' </summary>
    Public Sub Clear()
        _BrowserID = System.Guid.Empty
        BrowserName = ""
        Executable = ""
        Download = ""
        RegistryKey = ""
    End Sub

    Public Property BrowserID() As Guid
        Get
            Return _BrowserID
        End Get
        Set(ByVal Value As Guid)
            _BrowserID = Value
        End Set
    End Property

    Public Property BrowserName() As String
        Get
            If _BrowserName Is Nothing Then _BrowserName = ""
            Return _BrowserName
        End Get
        Set(ByVal Value As String)
            _BrowserName = Value
        End Set
    End Property

    Public Property Executable() As String
        Get
            If _Executable Is Nothing Then _Executable = ""
            Return _Executable
        End Get
        Set(ByVal Value As String)
            _Executable = Value
        End Set
    End Property

    Public Property Download() As String
        Get
            If _Download Is Nothing Then _Download = ""
            Return _Download
        End Get
        Set(ByVal Value As String)
            _Download = Value
        End Set
    End Property

    Public Property RegistryKey() As String
        Get
            If _RegistryKey Is Nothing Then _RegistryKey = ""
            Return _RegistryKey
        End Get
        Set(ByVal Value As String)
            _RegistryKey = Value
        End Set
    End Property

End Class
