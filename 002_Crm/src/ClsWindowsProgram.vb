Imports System.Data.OleDb

''' <summary>
''' Property bag for one WindowsProgram row (a program the menu starts), plus the list query. An
''' instance holds one record at a time; Fetch, Clear and ImportDataView overwrite its properties.
''' The key column is spelled WindowProgramID.
''' </summary>
Public Class ClsWindowsProgram
    ''' <summary>
    ''' Cached result of the last GetListWindowsProgram call.
    ''' </summary>
    Private GlDataView As DataView

    Private _WindowProgramID As Guid
    Private _Name As String = ""
    Private _FileName As String = ""
    Private _Arguments As String = ""
    Private _Action As String = ""
    Private _InstallationFile As String = ""
    Private _InstallationKey As String = ""
    Private _StartUpMap As String = ""
    Private _Sequence As Long
    Private _GroupID As Guid
    Private _ImageBlock As String = ""
    Private _Hidden As Boolean

    Public SqlConnection As New OleDbConnection
    ''' <summary>
    ''' Holds the message of the last failure. Success never clears it.
    ''' </summary>
    Public ErrorMessage As String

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
    ''' True when WindowsProgram has at least one row. Any error returns False.
    ''' </summary>
    Public Function HasItems() As Boolean
        Try
            OpenConnection()
            Dim cmd As New OleDbCommand("Select Top 1 WindowProgramID from WindowsProgram", SqlConnection)
            Dim da As New OleDbDataAdapter(cmd)
            Dim ds As New DataSet()
            da.Fill(ds)
            HasItems = ds.Tables.Count > 0 AndAlso ds.Tables(0).Rows.Count > 0
            Closeconnection()
        Catch ex As Exception
            HasItems = False
            Closeconnection()
        End Try
    End Function

    ''' <summary>
    ''' The programs with their group name (GroupsGroupName) joined in. Criteria is raw SQL placed
    ''' after WHERE, e.g. "Groups.GroupID = {guid {...}}" or "WindowProgramID = '...'".
    ''' </summary>
    Public Function GetListWindowsProgram(Optional ByVal Criteria As String = "") As DataView
        Dim Dvw As DataView = Nothing
        OpenConnection()

        Dim SqlCommand As String
        SqlCommand = "Select  WindowsProgram.* "
        SqlCommand += ", Groups.GroupName as GroupsGroupName "
        SqlCommand += " From WindowsProgram "
        SqlCommand += " left join  Groups on WindowsProgram.GroupID = Groups.GroupID "

        If Criteria <> "" Then
            SqlCommand = SqlCommand & " Where " & Criteria
        End If

        Dim cmd As New OleDbCommand()
        cmd.Connection = SqlConnection
        cmd.CommandType = CommandType.Text
        If ConnectionStringDatabase = ClsGlobal.ConnectionDatabase Then
            cmd.CommandText = SqlCommand
        Else
            cmd.CommandText = ClsGlobal.AdaptSql(SqlCommand)
        End If

        Dim da As New OleDbDataAdapter(cmd)
        Dim Ds As New DataSet()
        Try
            da.Fill(Ds)
        Catch
            Closeconnection()
            Throw
        End Try
        If Ds.Tables.Count > 0 Then
            Dvw = Ds.Tables(0).DefaultView
        End If
        GlDataView = Dvw
        GetListWindowsProgram = Dvw
        Closeconnection()
    End Function

    Public Function Closeconnection()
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
        If InStr(1, ConString.ToUpper, "Server=tcp".ToUpper) Then
            _forcenew = True
        End If
        If _forcenew Then
            If SqlConnection.State <> ConnectionState.Open Then
                SqlConnection = New OleDbConnection()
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
    ''' Writes the properties to the row with the current WindowProgramID. True means the statement
    ''' ran, also when no row has that key.
    ''' </summary>
    Public Function Update() As Boolean
        Try
            OpenConnection()
            Dim strSQL As String
            strSQL = "Update WindowsProgram Set [Name] = ?, [FileName] = ?, [Arguments] = ?, [Action] = ?, " & _
                     "[InstallationFile] = ?, [InstallationKey] = ?, [StartUpMap] = ?, [Sequence] = ?, " & _
                     "[GroupID] = ?, [ImageBlock] = ?, [Hidden] = ? Where [WindowProgramID] = ?"
            Dim myCommand As New OleDbCommand(strSQL, SqlConnection)
            AddParameters(myCommand)
            myCommand.Parameters.Add(New OleDbParameter("WindowProgramID", OleDbType.Guid, 8, "WindowProgramID"))
            myCommand.Parameters("WindowProgramID").Value = WindowProgramID
            myCommand.ExecuteNonQuery()
            Update = True
        Catch SQLexc As OleDbException
            Update = False
            ErrorMessage = SQLexc.Message
        End Try
        Closeconnection()
    End Function

    ''' <summary>
    ''' Inserts the properties as a new row at the end of the list: Sequence becomes the highest
    ''' stored Sequence plus 1. With NoNewGuid False a fresh key is written back to WindowProgramID;
    ''' with NoNewGuid True the current WindowProgramID is kept.
    ''' </summary>
    Public Function AddNew() As Boolean
        Sequence = GetNewSequence()
        OpenConnection()
        Dim strSQL As String
        strSQL = "Insert Into WindowsProgram ( [WindowProgramID], [Name], [FileName], [Arguments], [Action], " & _
                 "[InstallationFile], [InstallationKey], [StartUpMap], [Sequence], [GroupID], [ImageBlock], [Hidden]) " & _
                 "Values ( ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?)"
        Dim myCommand As New OleDbCommand(strSQL, SqlConnection)
        myCommand.Parameters.Add(New OleDbParameter("WindowProgramID", OleDbType.Guid, 8, "WindowProgramID"))
        If NoNewGuid = False Then
            WindowProgramID = Guid.NewGuid()
        End If
        myCommand.Parameters("WindowProgramID").Value = WindowProgramID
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
        AddText(myCommand, "Name", Name)
        AddText(myCommand, "FileName", FileName)
        AddText(myCommand, "Arguments", Arguments)
        AddText(myCommand, "Action", Action)
        AddText(myCommand, "InstallationFile", InstallationFile)
        AddText(myCommand, "InstallationKey", InstallationKey)
        AddText(myCommand, "StartUpMap", StartUpMap)
        myCommand.Parameters.Add(New OleDbParameter("Sequence", OleDbType.Integer))
        myCommand.Parameters("Sequence").Value = Sequence
        myCommand.Parameters.Add(New OleDbParameter("GroupID", OleDbType.Guid, 8, "GroupID"))
        myCommand.Parameters("GroupID").Value = GroupID
        AddText(myCommand, "ImageBlock", ImageBlock)
        myCommand.Parameters.Add(New OleDbParameter("Hidden", OleDbType.Boolean))
        myCommand.Parameters("Hidden").Value = Hidden
    End Sub

    Private Sub AddText(ByVal myCommand As OleDbCommand, ByVal ParameterName As String, ByVal Value As String)
        myCommand.Parameters.Add(New OleDbParameter(ParameterName, OleDbType.VarWChar))
        If Value <> "" Then
            myCommand.Parameters(ParameterName).Value = Value
        Else
            myCommand.Parameters(ParameterName).Value = DBNull.Value
        End If
    End Sub

    ''' <summary>
    ''' Loads one record by key. False when no single row matches (the properties are then
    ''' cleared) or on an OleDbException, with ErrorMessage set.
    ''' </summary>
    Public Function Fetch(ByVal WindowProgramID As Guid) As Boolean
        Try
            Clear()
            OpenConnection()
            ' Kept even when no row matches, so ImportDataView can insert the missing row under it.
            _WindowProgramID = WindowProgramID
            Dim cmd As New OleDbCommand("Select * From WindowsProgram where WindowProgramID = ?", SqlConnection)
            cmd.Parameters.Add(New OleDbParameter("WindowProgramID", OleDbType.Guid, 8, "WindowProgramID"))
            cmd.Parameters("WindowProgramID").Value = WindowProgramID
            Dim da As New OleDbDataAdapter(cmd)
            Dim ds As New DataSet()
            da.Fill(ds)
            Fetch = False
            If ds.Tables.Count > 0 Then
                Dim dvw As DataView = ds.Tables(0).DefaultView
                If dvw.Count = 1 Then
                    If Not IsDBNull(dvw(0).Item("WindowProgramID")) Then
                        Me.WindowProgramID = New Guid(Convert.ToString(dvw(0).Item("WindowProgramID")))
                    End If
                    If Not IsDBNull(dvw(0).Item("Name")) Then
                        Name = Convert.ToString(dvw(0).Item("Name"))
                    End If
                    If Not IsDBNull(dvw(0).Item("FileName")) Then
                        FileName = Convert.ToString(dvw(0).Item("FileName"))
                    End If
                    If Not IsDBNull(dvw(0).Item("Arguments")) Then
                        Arguments = Convert.ToString(dvw(0).Item("Arguments"))
                    End If
                    If Not IsDBNull(dvw(0).Item("Action")) Then
                        Action = Convert.ToString(dvw(0).Item("Action"))
                    End If
                    If Not IsDBNull(dvw(0).Item("InstallationFile")) Then
                        InstallationFile = Convert.ToString(dvw(0).Item("InstallationFile"))
                    End If
                    If Not IsDBNull(dvw(0).Item("InstallationKey")) Then
                        InstallationKey = Convert.ToString(dvw(0).Item("InstallationKey"))
                    End If
                    If Not IsDBNull(dvw(0).Item("StartUpMap")) Then
                        StartUpMap = Convert.ToString(dvw(0).Item("StartUpMap"))
                    End If
                    If Not IsDBNull(dvw(0).Item("Sequence")) Then
                        Sequence = Convert.ToInt64(dvw(0).Item("Sequence"))
                    End If
                    If Not IsDBNull(dvw(0).Item("GroupID")) Then
                        GroupID = New Guid(Convert.ToString(dvw(0).Item("GroupID")))
                    End If
                    If Not IsDBNull(dvw(0).Item("ImageBlock")) Then
                        ImageBlock = Convert.ToString(dvw(0).Item("ImageBlock"))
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
    ''' Deletes the row with the current WindowProgramID.
    ''' </summary>
    Public Function Delete() As Boolean
        Try
            OpenConnection()
            Dim myCommand As New OleDbCommand("Delete From WindowsProgram Where WindowProgramID = ?", SqlConnection)
            myCommand.Parameters.Add(New OleDbParameter("WindowProgramID", OleDbType.Guid, 8, "WindowProgramID"))
            myCommand.Parameters("WindowProgramID").Value = WindowProgramID
            myCommand.ExecuteNonQuery()
            Delete = True
        Catch SQLexc As OleDbException
            Delete = False
            ErrorMessage = SQLexc.Message
        End Try
        Closeconnection()
    End Function

    ''' <summary>
    ''' The highest stored Sequence plus 1; 1 for an empty table.
    ''' </summary>
    Private Function GetNewSequence() As Long
        OpenConnection()
        Dim cmd As New OleDbCommand("Select Max(Sequence) as MaxSequence From WindowsProgram", SqlConnection)
        Dim Result As Object = cmd.ExecuteScalar()
        Closeconnection()
        If Result Is Nothing OrElse IsDBNull(Result) Then
            Return 1
        End If
        Return Convert.ToInt64(Result) + 1
    End Function

    ''' <summary>
    ''' Resets every field and the key.
    ''' </summary>
    Public Sub Clear()
        _WindowProgramID = System.Guid.Empty
        Name = ""
        FileName = ""
        Arguments = ""
        Action = ""
        InstallationFile = ""
        InstallationKey = ""
        StartUpMap = ""
        Sequence = 0
        _GroupID = System.Guid.Empty
        ImageBlock = ""
        Hidden = False
    End Sub

    ''' <summary>
    ''' Every change is written at once, so there is nothing left to save.
    ''' </summary>
    Public Sub SaveAll()
    End Sub

    ''' <summary>
    ''' Rebuilds the cache with no criteria.
    ''' </summary>
    Public Sub ResetList()
        GlDataView = GetListWindowsProgram()
    End Sub

    ''' <summary>
    ''' The cached list, loaded on first use.
    ''' </summary>
    Public ReadOnly Property DvwWindowsProgram() As DataView
        Get
            If GlDataView Is Nothing Then
                GlDataView = GetListWindowsProgram()
            End If
            Return GlDataView
        End Get
    End Property

    ''' <summary>
    ''' Adds source rows whose WindowProgramID is not yet in WindowsProgram, under their own keys.
    ''' Rows whose key already exists are left as stored.
    ''' </summary>
    Public Function ImportDataView(ByVal Dvw As DataView)
        _noNewguid = True
        For x As Integer = 0 To Dvw.Count - 1
            WindowProgramID = New Guid(CStr(Dvw.Item(x).Item("WindowProgramID")))
            If Fetch(WindowProgramID) = False Then
                If FieldExist("Name", Dvw) AndAlso Not IsDBNull(Dvw(x).Item("Name")) Then
                    Name = Dvw.Item(x).Item("Name")
                End If
                If FieldExist("FileName", Dvw) AndAlso Not IsDBNull(Dvw(x).Item("FileName")) Then
                    FileName = Dvw.Item(x).Item("FileName")
                End If
                If FieldExist("Arguments", Dvw) AndAlso Not IsDBNull(Dvw(x).Item("Arguments")) Then
                    Arguments = Dvw.Item(x).Item("Arguments")
                End If
                If FieldExist("Action", Dvw) AndAlso Not IsDBNull(Dvw(x).Item("Action")) Then
                    Action = Dvw.Item(x).Item("Action")
                End If
                If FieldExist("InstallationFile", Dvw) AndAlso Not IsDBNull(Dvw(x).Item("InstallationFile")) Then
                    InstallationFile = Dvw.Item(x).Item("InstallationFile")
                End If
                If FieldExist("InstallationKey", Dvw) AndAlso Not IsDBNull(Dvw(x).Item("InstallationKey")) Then
                    InstallationKey = Dvw.Item(x).Item("InstallationKey")
                End If
                If FieldExist("StartUpMap", Dvw) AndAlso Not IsDBNull(Dvw(x).Item("StartUpMap")) Then
                    StartUpMap = Dvw.Item(x).Item("StartUpMap")
                End If
                If FieldExist("GroupID", Dvw) AndAlso Not IsDBNull(Dvw(x).Item("GroupID")) Then
                    GroupID = New Guid(CStr(Dvw.Item(x).Item("GroupID")))
                End If
                If FieldExist("ImageBlock", Dvw) AndAlso Not IsDBNull(Dvw(x).Item("ImageBlock")) Then
                    ImageBlock = Dvw.Item(x).Item("ImageBlock")
                End If
                If FieldExist("Hidden", Dvw) AndAlso Not IsDBNull(Dvw(x).Item("Hidden")) Then
                    Hidden = Dvw.Item(x).Item("Hidden")
                End If
                AddNew()
            End If
        Next
        _noNewguid = False
    End Function

    ''' <summary>
    ''' Matches column names without regard to case.
    ''' </summary>
    Public Function FieldExist(ByVal Name As String, ByVal dvw As DataView) As Boolean
        For x As Integer = 0 To dvw.Table.Columns.Count - 1
            If Name.ToUpper = dvw.Table.Columns.Item(x).ColumnName.ToUpper Then
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' While True, AddNew inserts with the current WindowProgramID instead of a fresh one.
    ''' </summary>
    Private _noNewguid As Boolean
    Public Property NoNewGuid() As Boolean
        Get
            Return _noNewguid
        End Get
        Set(ByVal Value As Boolean)
            _noNewguid = Value
        End Set
    End Property

    Public Property WindowProgramID() As Guid
        Get
            Return _WindowProgramID
        End Get
        Set(ByVal Value As Guid)
            _WindowProgramID = Value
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
    ''' The program to start. A leading "$" hands the rest to the shell without a file check.
    ''' </summary>
    Public Property FileName() As String
        Get
            If _FileName Is Nothing Then _FileName = ""
            Return _FileName
        End Get
        Set(ByVal Value As String)
            _FileName = Value
        End Set
    End Property

    Public Property Arguments() As String
        Get
            If _Arguments Is Nothing Then _Arguments = ""
            Return _Arguments
        End Get
        Set(ByVal Value As String)
            _Arguments = Value
        End Set
    End Property

    ''' <summary>
    ''' The shell verb the program is started with; empty gives the default action.
    ''' </summary>
    Public Property Action() As String
        Get
            If _Action Is Nothing Then _Action = ""
            Return _Action
        End Get
        Set(ByVal Value As String)
            _Action = Value
        End Set
    End Property

    ''' <summary>
    ''' A local installer or a download address.
    ''' </summary>
    Public Property InstallationFile() As String
        Get
            If _InstallationFile Is Nothing Then _InstallationFile = ""
            Return _InstallationFile
        End Get
        Set(ByVal Value As String)
            _InstallationFile = Value
        End Set
    End Property

    Public Property InstallationKey() As String
        Get
            If _InstallationKey Is Nothing Then _InstallationKey = ""
            Return _InstallationKey
        End Get
        Set(ByVal Value As String)
            _InstallationKey = Value
        End Set
    End Property

    ''' <summary>
    ''' The working folder of the started program.
    ''' </summary>
    Public Property StartUpMap() As String
        Get
            If _StartUpMap Is Nothing Then _StartUpMap = ""
            Return _StartUpMap
        End Get
        Set(ByVal Value As String)
            _StartUpMap = Value
        End Set
    End Property

    Public Property Sequence() As Long
        Get
            Return _Sequence
        End Get
        Set(ByVal Value As Long)
            _Sequence = Value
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

    Public Property ImageBlock() As String
        Get
            If _ImageBlock Is Nothing Then _ImageBlock = ""
            Return _ImageBlock
        End Get
        Set(ByVal Value As String)
            _ImageBlock = Value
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
