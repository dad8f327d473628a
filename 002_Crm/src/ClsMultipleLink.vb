Imports System.Data.OleDb

''' <summary>
''' Property bag for one MultipleLink row: a named collection of links (favourites, RSS feeds,
''' search robots, maps, clouds) held in MultipleLink_To_Link and opened together. The key column
''' is spelled MutipleLinkID. An instance holds one record at a time; Fetch, Clear and
''' ImportDataView overwrite its properties.
''' </summary>
Public Class ClsMultipleLink
    Private _MutipleLinkID As Guid
    Private _Name As String = ""
    Private _UserID As Guid
    Private _GroupID As Guid
    Private _OneTabItems As Long
    Private _OneTabView As Boolean
    Private _FitOnePage As Boolean
    Private _LinksSameTab As Boolean
    Private _RemoveTabs As Boolean
    Private _ImageBlock As String = ""
    Private _PrivateItem As Boolean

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
    ''' True when MultipleLink has at least one row; no security clause is applied. Any error
    ''' returns False.
    ''' </summary>
    Public Function HasItems() As Boolean
        Try
            OpenConnection()
            Dim cmd As New OleDbCommand("Select Top 1 MutipleLinkID from MultipleLink", SqlConnection)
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
    ''' The ID of a collection marked DefaultValue, or Guid.Empty when there is none or the query
    ''' fails.
    ''' </summary>
    Public Function GetDefaultID() As Guid
        GetDefaultID = Guid.Empty
        Try
            OpenConnection()
            Dim cmd As New OleDbCommand("Select Top 1 MutipleLinkID from MultipleLink where DefaultValue = ?", SqlConnection)
            cmd.Parameters.Add(New OleDbParameter("DefaultValue", OleDbType.Boolean))
            cmd.Parameters("DefaultValue").Value = True
            Dim Result As Object = cmd.ExecuteScalar()
            If Not (Result Is Nothing OrElse IsDBNull(Result)) Then
                GetDefaultID = New Guid(Convert.ToString(Result))
            End If
            Closeconnection()
        Catch ex As Exception
            ErrorMessage = ex.Message
        End Try
    End Function

    ''' <summary>
    ''' True when a collection with this name exists, whoever owns it.
    ''' </summary>
    Public Function ExistsName(ByVal Name As String) As Boolean
        OpenConnection()
        Dim cmd As New OleDbCommand("Select Top 1 MutipleLinkID from MultipleLink where [Name] = ?", SqlConnection)
        cmd.Parameters.Add(New OleDbParameter("Name", OleDbType.VarWChar))
        cmd.Parameters("Name").Value = Name
        Dim Result As Object = cmd.ExecuteScalar()
        Closeconnection()
        Return Not (Result Is Nothing OrElse IsDBNull(Result))
    End Function

    ''' <summary>
    ''' The collections with their group name (GroupsGroupName) joined in. Criteria is raw SQL
    ''' placed after WHERE, e.g. "Groups.GroupID = {guid {...}}" or "MutipleLinkID = '...'". For a
    ''' user who is not an administrator the security clause is added.
    ''' </summary>
    Public Function GetListMultipleLink(Optional ByVal Criteria As String = "") As DataView
        Dim Dvw As DataView = Nothing
        OpenConnection()

        Dim SqlCommand As String
        SqlCommand = "Select  MultipleLink.* "
        SqlCommand += ", Groups.GroupName as GroupsGroupName "
        SqlCommand += " From MultipleLink "
        SqlCommand += " left join  Groups on MultipleLink.GroupID = Groups.GroupID "

        If Criteria <> "" Then
            SqlCommand = SqlCommand & " Where " & Criteria
        End If

        'Security Clause
        If user.Administrator = False Then
            Dim SqlCr As New ClsCriteria(SqlCommand)
            SqlCr.AddWhere("MultipleLink", "MutipleLinkID")
            SqlCommand = SqlCr.SqlOutput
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
        GetListMultipleLink = Dvw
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
    ''' Writes the properties to the row with the current MutipleLinkID. True means the statement
    ''' ran, also when no row has that key.
    ''' </summary>
    Public Function Update() As Boolean
        Try
            OpenConnection()
            Dim strSQL As String
            strSQL = "Update MultipleLink Set [Name] = ?, [UserID] = ?, [GroupID] = ?, [OneTabItems] = ?, " & _
                     "[OneTabView] = ?, [FitOnePage] = ?, [LinksSameTab] = ?, [RemoveTabs] = ?, [ImageBlock] = ?, [PrivateItem] = ? " & _
                     "Where [MutipleLinkID] = ?"
            Dim myCommand As New OleDbCommand(strSQL, SqlConnection)
            AddParameters(myCommand)
            myCommand.Parameters.Add(New OleDbParameter("MutipleLinkID", OleDbType.Guid, 8, "MutipleLinkID"))
            myCommand.Parameters("MutipleLinkID").Value = MutipleLinkID
            myCommand.ExecuteNonQuery()
            Update = True
        Catch SQLexc As OleDbException
            Update = False
            ErrorMessage = SQLexc.Message
        End Try
        Closeconnection()
    End Function

    ''' <summary>
    ''' Inserts the properties as a new row. With NoNewGuid False a fresh key is written back to
    ''' MutipleLinkID, so links can be attached to the new row; with NoNewGuid True the current
    ''' MutipleLinkID is kept.
    ''' </summary>
    Public Function AddNew() As Boolean
        OpenConnection()
        Dim strSQL As String
        strSQL = "Insert Into MultipleLink ( [MutipleLinkID], [Name], [UserID], [GroupID], [OneTabItems], " & _
                 "[OneTabView], [FitOnePage], [LinksSameTab], [RemoveTabs], [ImageBlock], [PrivateItem]) " & _
                 "Values ( ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?)"
        Dim myCommand As New OleDbCommand(strSQL, SqlConnection)
        myCommand.Parameters.Add(New OleDbParameter("MutipleLinkID", OleDbType.Guid, 8, "MutipleLinkID"))
        If NoNewGuid = False Then
            MutipleLinkID = Guid.NewGuid()
        End If
        myCommand.Parameters("MutipleLinkID").Value = MutipleLinkID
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
        myCommand.Parameters.Add(New OleDbParameter("UserID", OleDbType.Guid, 8, "UserID"))
        myCommand.Parameters("UserID").Value = UserID
        myCommand.Parameters.Add(New OleDbParameter("GroupID", OleDbType.Guid, 8, "GroupID"))
        myCommand.Parameters("GroupID").Value = GroupID
        myCommand.Parameters.Add(New OleDbParameter("OneTabItems", OleDbType.Integer))
        myCommand.Parameters("OneTabItems").Value = OneTabItems
        AddBoolean(myCommand, "OneTabView", OneTabView)
        AddBoolean(myCommand, "FitOnePage", FitOnePage)
        AddBoolean(myCommand, "LinksSameTab", LinksSameTab)
        AddBoolean(myCommand, "RemoveTabs", RemoveTabs)
        AddText(myCommand, "ImageBlock", ImageBlock)
        AddBoolean(myCommand, "PrivateItem", PrivateItem)
    End Sub

    Private Sub AddText(ByVal myCommand As OleDbCommand, ByVal ParameterName As String, ByVal Value As String)
        myCommand.Parameters.Add(New OleDbParameter(ParameterName, OleDbType.VarWChar))
        If Value <> "" Then
            myCommand.Parameters(ParameterName).Value = Value
        Else
            myCommand.Parameters(ParameterName).Value = DBNull.Value
        End If
    End Sub

    Private Sub AddBoolean(ByVal myCommand As OleDbCommand, ByVal ParameterName As String, ByVal Value As Boolean)
        myCommand.Parameters.Add(New OleDbParameter(ParameterName, OleDbType.Boolean))
        myCommand.Parameters(ParameterName).Value = Value
    End Sub

    ''' <summary>
    ''' Loads one record by key. False when no single row matches (the properties are then
    ''' cleared) or on an OleDbException, with ErrorMessage set.
    ''' </summary>
    Public Function Fetch(ByVal MutipleLinkID As Guid) As Boolean
        Try
            Clear()
            OpenConnection()
            ' Kept even when no row matches, so ImportDataView can insert the missing row under it.
            _MutipleLinkID = MutipleLinkID
            Dim cmd As New OleDbCommand("Select * From MultipleLink where MutipleLinkID = ?", SqlConnection)
            cmd.Parameters.Add(New OleDbParameter("MutipleLinkID", OleDbType.Guid, 8, "MutipleLinkID"))
            cmd.Parameters("MutipleLinkID").Value = MutipleLinkID
            Dim da As New OleDbDataAdapter(cmd)
            Dim ds As New DataSet()
            da.Fill(ds)
            Fetch = False
            If ds.Tables.Count > 0 Then
                Dim dvw As DataView = ds.Tables(0).DefaultView
                If dvw.Count = 1 Then
                    If Not IsDBNull(dvw(0).Item("MutipleLinkID")) Then
                        Me.MutipleLinkID = New Guid(Convert.ToString(dvw(0).Item("MutipleLinkID")))
                    End If
                    If Not IsDBNull(dvw(0).Item("Name")) Then
                        Name = Convert.ToString(dvw(0).Item("Name"))
                    End If
                    If Not IsDBNull(dvw(0).Item("UserID")) Then
                        UserID = New Guid(Convert.ToString(dvw(0).Item("UserID")))
                    End If
                    If Not IsDBNull(dvw(0).Item("PrivateItem")) Then
                        PrivateItem = Convert.ToBoolean(dvw(0).Item("PrivateItem"))
                    End If
                    If Not IsDBNull(dvw(0).Item("GroupID")) Then
                        GroupID = New Guid(Convert.ToString(dvw(0).Item("GroupID")))
                    End If
                    If Not IsDBNull(dvw(0).Item("OneTabItems")) Then
                        OneTabItems = Convert.ToInt64(dvw(0).Item("OneTabItems"))
                    End If
                    If Not IsDBNull(dvw(0).Item("OneTabView")) Then
                        OneTabView = Convert.ToBoolean(dvw(0).Item("OneTabView"))
                    End If
                    If Not IsDBNull(dvw(0).Item("FitOnePage")) Then
                        FitOnePage = Convert.ToBoolean(dvw(0).Item("FitOnePage"))
                    End If
                    If Not IsDBNull(dvw(0).Item("LinksSameTab")) Then
                        LinksSameTab = Convert.ToBoolean(dvw(0).Item("LinksSameTab"))
                    End If
                    If Not IsDBNull(dvw(0).Item("RemoveTabs")) Then
                        RemoveTabs = Convert.ToBoolean(dvw(0).Item("RemoveTabs"))
                    End If
                    If Not IsDBNull(dvw(0).Item("ImageBlock")) Then
                        ImageBlock = Convert.ToString(dvw(0).Item("ImageBlock"))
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
    ''' Deletes the row with the current MutipleLinkID. Its link rows stay.
    ''' </summary>
    Public Function Delete() As Boolean
        Try
            OpenConnection()
            Dim myCommand As New OleDbCommand("Delete From MultipleLink Where MutipleLinkID = ?", SqlConnection)
            myCommand.Parameters.Add(New OleDbParameter("MutipleLinkID", OleDbType.Guid, 8, "MutipleLinkID"))
            myCommand.Parameters("MutipleLinkID").Value = MutipleLinkID
            myCommand.ExecuteNonQuery()
            Delete = True
        Catch SQLexc As OleDbException
            Delete = False
            ErrorMessage = SQLexc.Message
        End Try
        Closeconnection()
    End Function

    ''' <summary>
    ''' A new collection shows two pages side by side, the number the multiple view also falls
    ''' back to when none is stored.
    ''' </summary>
    Public Sub GetDefaulValues()
        OneTabItems = 2
    End Sub

    ''' <summary>
    ''' Resets every field and the key, then applies GetDefaulValues.
    ''' </summary>
    Public Sub Clear()
        _MutipleLinkID = System.Guid.Empty
        Name = ""
        _UserID = System.Guid.Empty
        _GroupID = System.Guid.Empty
        OneTabItems = 0
        OneTabView = False
        FitOnePage = False
        LinksSameTab = False
        RemoveTabs = False
        ImageBlock = ""
        PrivateItem = False
        GetDefaulValues()
    End Sub

    ''' <summary>
    ''' Adds source rows whose MutipleLinkID is not yet in MultipleLink, under their own keys. Rows
    ''' whose key already exists are left as stored.
    ''' </summary>
    Public Function ImportDataView(ByVal Dvw As DataView)
        _noNewguid = True
        For x As Integer = 0 To Dvw.Count - 1
            MutipleLinkID = New Guid(CStr(Dvw.Item(x).Item("MutipleLinkID")))
            If Fetch(MutipleLinkID) = False Then
                If FieldExist("Name", Dvw) AndAlso Not IsDBNull(Dvw(x).Item("Name")) Then
                    Name = Dvw.Item(x).Item("Name")
                End If
                If FieldExist("UserID", Dvw) AndAlso Not IsDBNull(Dvw(x).Item("UserID")) Then
                    UserID = New Guid(CStr(Dvw.Item(x).Item("UserID")))
                End If
                If FieldExist("PrivateItem", Dvw) AndAlso Not IsDBNull(Dvw(x).Item("PrivateItem")) Then
                    PrivateItem = Dvw.Item(x).Item("PrivateItem")
                End If
                If FieldExist("GroupID", Dvw) AndAlso Not IsDBNull(Dvw(x).Item("GroupID")) Then
                    GroupID = New Guid(CStr(Dvw.Item(x).Item("GroupID")))
                End If
                If FieldExist("OneTabItems", Dvw) AndAlso Not IsDBNull(Dvw(x).Item("OneTabItems")) Then
                    OneTabItems = Dvw.Item(x).Item("OneTabItems")
                End If
                If FieldExist("OneTabView", Dvw) AndAlso Not IsDBNull(Dvw(x).Item("OneTabView")) Then
                    OneTabView = Dvw.Item(x).Item("OneTabView")
                End If
                If FieldExist("FitOnePage", Dvw) AndAlso Not IsDBNull(Dvw(x).Item("FitOnePage")) Then
                    FitOnePage = Dvw.Item(x).Item("FitOnePage")
                End If
                If FieldExist("LinksSameTab", Dvw) AndAlso Not IsDBNull(Dvw(x).Item("LinksSameTab")) Then
                    LinksSameTab = Dvw.Item(x).Item("LinksSameTab")
                End If
                If FieldExist("RemoveTabs", Dvw) AndAlso Not IsDBNull(Dvw(x).Item("RemoveTabs")) Then
                    RemoveTabs = Dvw.Item(x).Item("RemoveTabs")
                End If
                If FieldExist("ImageBlock", Dvw) AndAlso Not IsDBNull(Dvw(x).Item("ImageBlock")) Then
                    ImageBlock = Dvw.Item(x).Item("ImageBlock")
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
    ''' While True, AddNew inserts with the current MutipleLinkID instead of a fresh one.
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

    Public Property MutipleLinkID() As Guid
        Get
            Return _MutipleLinkID
        End Get
        Set(ByVal Value As Guid)
            _MutipleLinkID = Value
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

    Public Property UserID() As Guid
        Get
            Return _UserID
        End Get
        Set(ByVal Value As Guid)
            _UserID = Value
        End Set
    End Property

    Public Property PrivateItem() As Boolean
        Get
            Return _PrivateItem
        End Get
        Set(ByVal Value As Boolean)
            _PrivateItem = Value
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

    ''' <summary>
    ''' How many pages the multiple view shows side by side.
    ''' </summary>
    Public Property OneTabItems() As Long
        Get
            Return _OneTabItems
        End Get
        Set(ByVal Value As Long)
            _OneTabItems = Value
        End Set
    End Property

    ''' <summary>
    ''' The links open together in one tab instead of one tab each.
    ''' </summary>
    Public Property OneTabView() As Boolean
        Get
            Return _OneTabView
        End Get
        Set(ByVal Value As Boolean)
            _OneTabView = Value
        End Set
    End Property

    Public Property FitOnePage() As Boolean
        Get
            Return _FitOnePage
        End Get
        Set(ByVal Value As Boolean)
            _FitOnePage = Value
        End Set
    End Property

    Public Property LinksSameTab() As Boolean
        Get
            Return _LinksSameTab
        End Get
        Set(ByVal Value As Boolean)
            _LinksSameTab = Value
        End Set
    End Property

    ''' <summary>
    ''' Opening the collection first closes every open tab.
    ''' </summary>
    Public Property RemoveTabs() As Boolean
        Get
            Return _RemoveTabs
        End Get
        Set(ByVal Value As Boolean)
            _RemoveTabs = Value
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

End Class
