Imports System.Data.OleDb

''' <summary>
''' Property bag for one row of the Connections table in the local connections database
''' (ClsGlobal.ConnectionDatabase): a named database the program can open. A connection holds an
''' Access file (AccesDatabase), a plain connection string (ConnectionString) or an encrypted value
''' (Encryption), which the caller decrypts. DefaultValue marks the connection opened by default.
''' </summary>
Public Class ClsConnections
    ''' <summary>
    ''' Cached result of the last GetListConnections call.
    ''' </summary>
    Private GlDataView As DataView

    Private _ConnectionID As Guid
    Private _Name As String = ""
    Private _AccesDatabase As String = ""
    Private _ConnectionString As String = ""
    Private _Encryption As String = ""
    Private _DefaultValue As Boolean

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
    Sub New()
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
    ''' The ID of a connection marked DefaultValue, or Guid.Empty when there is none or the query
    ''' fails.
    ''' </summary>
    Public Function GetDefaultID() As Guid
        GetDefaultID = Guid.Empty
        Try
            OpenConnection()
            Dim cmd As New OleDbCommand("Select Top 1 ConnectionID from Connections where DefaultValue = ?", SqlConnection)
            cmd.Parameters.Add(New OleDbParameter("DefaultValue", OleDbType.Boolean))
            cmd.Parameters("DefaultValue").Value = True
            Dim Result As Object = cmd.ExecuteScalar()
            If Not (Result Is Nothing OrElse IsDBNull(Result)) Then
                GetDefaultID = New Guid(Convert.ToString(Result))
            End If
        Catch ex As Exception
            ErrorMessage = ex.Message
        End Try
    End Function

    ''' <summary>
    ''' The connections. Criteria is raw SQL placed after WHERE, e.g. "[Name]= 'clouds'"; the
    ''' caller quotes and escapes its values.
    ''' </summary>
    Public Function GetListConnections(Optional ByVal Criteria As String = "") As DataView
        Dim Dvw As DataView = Nothing
        OpenConnection()
        Dim SqlCommand As String = "Select  Connections.* From Connections "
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
    Public ReadOnly Property DvwConnections() As DataView
        Get
            If GlDataView Is Nothing Then
                GlDataView = GetListConnections()
            End If
            Return GlDataView
        End Get
    End Property

    ''' <summary>
    ''' Loads one connection by key. False when no single row matches (the properties are then
    ''' cleared) or on an OleDbException, with ErrorMessage set.
    ''' </summary>
    Public Function Fetch(ByVal ConnectionID As Guid) As Boolean
        Try
            Clear()
            OpenConnection()
            _ConnectionID = ConnectionID
            Dim cmd As New OleDbCommand("Select * From Connections where ConnectionID = ?", SqlConnection)
            cmd.Parameters.Add(New OleDbParameter("ConnectionID", OleDbType.Guid, 8, "ConnectionID"))
            cmd.Parameters("ConnectionID").Value = ConnectionID
            Dim da As New OleDbDataAdapter(cmd)
            Dim ds As New DataSet()
            da.Fill(ds)
            Fetch = False
            If ds.Tables.Count > 0 Then
                Dim dvw As DataView = ds.Tables(0).DefaultView
                If dvw.Count = 1 Then
                    If Not IsDBNull(dvw(0).Item("Name")) Then
                        Name = Convert.ToString(dvw(0).Item("Name"))
                    End If
                    If Not IsDBNull(dvw(0).Item("AccesDatabase")) Then
                        AccesDatabase = Convert.ToString(dvw(0).Item("AccesDatabase"))
                    End If
                    If Not IsDBNull(dvw(0).Item("ConnectionString")) Then
                        ConnectionString = Convert.ToString(dvw(0).Item("ConnectionString"))
                    End If
                    If Not IsDBNull(dvw(0).Item("Encryption")) Then
                        Encryption = Convert.ToString(dvw(0).Item("Encryption"))
                    End If
                    If Not IsDBNull(dvw(0).Item("DefaultValue")) Then
                        DefaultValue = Convert.ToBoolean(dvw(0).Item("DefaultValue"))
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
    ''' Inserts the properties as a new connection under a fresh ConnectionID, which is written
    ''' back. An empty text is stored as NULL.
    ''' </summary>
    Public Function AddNew() As Boolean
        OpenConnection()
        Dim myCommand As New OleDbCommand("Insert Into Connections ( [ConnectionID], [Name], [AccesDatabase], " & _
            "[ConnectionString], [Encryption], [DefaultValue]) Values ( ?, ?, ?, ?, ?, ?)", SqlConnection)
        ConnectionID = Guid.NewGuid()
        myCommand.Parameters.Add(New OleDbParameter("ConnectionID", OleDbType.Guid, 8, "ConnectionID"))
        myCommand.Parameters("ConnectionID").Value = ConnectionID
        AddText(myCommand, "Name", Name)
        AddText(myCommand, "AccesDatabase", AccesDatabase)
        AddText(myCommand, "ConnectionString", ConnectionString)
        AddText(myCommand, "Encryption", Encryption)
        myCommand.Parameters.Add(New OleDbParameter("DefaultValue", OleDbType.Boolean))
        myCommand.Parameters("DefaultValue").Value = DefaultValue
        Try
            myCommand.ExecuteNonQuery()
            AddNew = True
        Catch SQLexc As OleDbException
            AddNew = False
            ErrorMessage = SQLexc.Message
        End Try
    End Function

    ''' <summary>
    ''' Writes the properties to the row of the current ConnectionID. An empty text is stored as
    ''' NULL.
    ''' </summary>
    Public Function Update() As Boolean
        Try
            OpenConnection()
            Dim myCommand As New OleDbCommand("Update Connections Set [Name] = ?, [AccesDatabase] = ?, " & _
                "[ConnectionString] = ?, [Encryption] = ?, [DefaultValue] = ? Where [ConnectionID] = ?", SqlConnection)
            AddText(myCommand, "Name", Name)
            AddText(myCommand, "AccesDatabase", AccesDatabase)
            AddText(myCommand, "ConnectionString", ConnectionString)
            AddText(myCommand, "Encryption", Encryption)
            myCommand.Parameters.Add(New OleDbParameter("DefaultValue", OleDbType.Boolean))
            myCommand.Parameters("DefaultValue").Value = DefaultValue
            myCommand.Parameters.Add(New OleDbParameter("ConnectionID", OleDbType.Guid, 8, "ConnectionID"))
            myCommand.Parameters("ConnectionID").Value = ConnectionID
            myCommand.ExecuteNonQuery()
            Update = True
        Catch SQLexc As OleDbException
            Update = False
            ErrorMessage = SQLexc.Message
        End Try
    End Function

    ''' <summary>
    ''' Removes the row of the current ConnectionID.
    ''' </summary>
    Public Function Delete() As Boolean
        Try
            OpenConnection()
            Dim myCommand As New OleDbCommand("Delete From Connections Where [ConnectionID] = ?", SqlConnection)
            myCommand.Parameters.Add(New OleDbParameter("ConnectionID", OleDbType.Guid, 8, "ConnectionID"))
            myCommand.Parameters("ConnectionID").Value = ConnectionID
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
    ''' Removes every connection.
    ''' </summary>
    Public Function DeleteAll() As Boolean
        Try
            OpenConnection()
            Dim myCommand As New OleDbCommand("Delete From Connections", SqlConnection)
            myCommand.ExecuteNonQuery()
            DeleteAll = True
        Catch SQLexc As OleDbException
            DeleteAll = False
            ErrorMessage = SQLexc.Message
        End Try
    End Function

    ''' <summary>
    ''' Resets every field and the key.
    ''' </summary>
    Public Sub Clear()
        _ConnectionID = System.Guid.Empty
        Name = ""
        AccesDatabase = ""
        ConnectionString = ""
        Encryption = ""
        DefaultValue = False
    End Sub

    Public Property ConnectionID() As Guid
        Get
            Return _ConnectionID
        End Get
        Set(ByVal Value As Guid)
            _ConnectionID = Value
        End Set
    End Property

    Public Property Name() As String
        Get
            If _Name Is Nothing Then _Name = ""
            Return _Name
        End Get
        Set(ByVal Value As String)
            _Name = Value
        End Set
    End Property

    ''' <summary>
    ''' The path of an Access database file (.alb).
    ''' </summary>
    Public Property AccesDatabase() As String
        Get
            If _AccesDatabase Is Nothing Then _AccesDatabase = ""
            Return _AccesDatabase
        End Get
        Set(ByVal Value As String)
            _AccesDatabase = Value
        End Set
    End Property

    ''' <summary>
    ''' A connection string, used when AccesDatabase is empty.
    ''' </summary>
    Public Property ConnectionString() As String
        Get
            If _ConnectionString Is Nothing Then _ConnectionString = ""
            Return _ConnectionString
        End Get
        Set(ByVal Value As String)
            _ConnectionString = Value
        End Set
    End Property

    ''' <summary>
    ''' An encrypted database value, used when AccesDatabase and ConnectionString are both empty.
    ''' It is stored and returned as it is.
    ''' </summary>
    Public Property Encryption() As String
        Get
            If _Encryption Is Nothing Then _Encryption = ""
            Return _Encryption
        End Get
        Set(ByVal Value As String)
            _Encryption = Value
        End Set
    End Property

    Public Property DefaultValue() As Boolean
        Get
            Return _DefaultValue
        End Get
        Set(ByVal Value As Boolean)
            _DefaultValue = Value
        End Set
    End Property

End Class
