Imports System.ComponentModel
Imports System.Data.OleDb

''' <summary>
''' Property bag for one Map row (a folder shown in a tab: the Map path, or a special folder when
''' UseSpecialMap is set), plus the list query. An instance holds one record at a time; Fetch, Clear
''' and ImportDataView overwrite its properties. Most database failures come back as False with
''' ErrorMessage set.
''' </summary>
Public Class ClsMap
    Private _MapID As Guid
    Private _Name As String = ""
    Private _Map As String = ""
    Private _UseSpecialMap As Boolean
    Private _SpecialMapID As Long
    Private _GroupID As Guid
    Private _WidthTab As Long
    Private _Hidden As Boolean
    Private _ImageBlock As String = ""
    Private _UserID As Guid
    Private _PrivateItem As Boolean

    ' Connection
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
    ''' When True, each operation opens its own OleDbConnection and closes it afterwards. When
    ''' False, the connection comes from ClsGlobal.GetConnection and is left open. OpenConnection
    ''' turns it on for a connection string containing "Server=tcp" and never off.
    ''' </summary>
    Private _forcenew As Boolean

    Sub New()
    End Sub

    ''' <summary>
    ''' True when Map has at least one row; no security clause is applied. Any error, including
    ''' a failed open, returns False.
    ''' </summary>
    Public Function HasItems() As Boolean
        Try
            OpenConnection()
            Dim cmd As New OleDbCommand("Select Top 1 MapID from Map", SqlConnection)
            Dim da As New OleDbDataAdapter(cmd)
            Dim ds As New DataSet()
            da.Fill(ds)
            HasItems = ds.Tables.Count > 0 AndAlso ds.Tables(0).DefaultView.Count > 0
        Catch ex As Exception
            HasItems = False
        End Try
        Closeconnection()
    End Function

    ''' <summary>
    ''' Loads the Map rows with the group name joined in as GroupsGroupName. Criteria is raw SQL
    ''' placed after WHERE, so it may name the joined table, e.g. "Groups.GroupID = {guid {...}}",
    ''' and the caller must quote any values in it. For a user who is not an administrator the
    ''' ClsCriteria security clause is added. Database errors close the connection and reach the
    ''' caller.
    ''' </summary>
    Public Function GetListMap(Optional ByVal Criteria As String = "") As DataView
        Dim Dvw As DataView = Nothing
        OpenConnection()

        Dim cmd As New OleDbCommand()
        Dim da As OleDbDataAdapter
        Dim Ds As DataSet
        Dim SqlCommand As String

        cmd.Connection = SqlConnection
        cmd.CommandType = CommandType.Text

        SqlCommand = "Select  Map.* "
        SqlCommand += ", Groups.GroupName as GroupsGroupName "
        SqlCommand += " From Map "
        SqlCommand += " left join  Groups on Map.GroupID = Groups.GroupID "

        If Criteria <> "" Then
            SqlCommand = SqlCommand & " Where " & Criteria
        End If

        'Security Clause
        If user.Administrator = False Then
            Dim SqlCr As New ClsCriteria(SqlCommand)
            SqlCr.AddWhere("Map", "MapID")
            SqlCommand = SqlCr.SqlOutput
        End If

        ' Only the default database gets the statement unchanged; any other database gets it
        ' through ClsGlobal.AdaptSql.
        If ConnectionStringDatabase = ClsGlobal.ConnectionDatabase Then
            cmd.CommandText = SqlCommand
        Else
            cmd.CommandText = ClsGlobal.AdaptSql(SqlCommand)
        End If

        da = New OleDbDataAdapter(cmd)
        Ds = New DataSet()
        Try
            da.Fill(Ds)
        Catch
            Closeconnection()
            Throw
        End Try

        If Ds.Tables.Count > 0 Then
            Dvw = Ds.Tables(0).DefaultView
        End If
        GetListMap = Dvw
        Closeconnection()
    End Function

    ''' <summary>
    ''' Only a connection this instance opened for itself (forced mode) is closed; a connection
    ''' from ClsGlobal.GetConnection is left open.
    ''' </summary>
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
    ''' Adds one parameter per column, in the column order of Update and AddNew: OLE DB binds
    ''' parameters by position, for both placeholder styles. Empty strings are written as NULL,
    ''' which Fetch reads back as "".
    ''' </summary>
    Private Sub AddParameters(ByVal myCommand As OleDbCommand)
        'Name
        myCommand.Parameters.Add(New OleDbParameter("Name", OleDbType.VarWChar))
        myCommand.Parameters("Name").Size = 50
        If Name <> "" Then
            myCommand.Parameters("Name").Value = Name
        Else
            myCommand.Parameters("Name").Value = DBNull.Value
        End If
        'Map
        myCommand.Parameters.Add(New OleDbParameter("Map", OleDbType.VarWChar))
        myCommand.Parameters("Map").Size = 250
        If Map <> "" Then
            myCommand.Parameters("Map").Value = Map
        Else
            myCommand.Parameters("Map").Value = DBNull.Value
        End If
        'UseSpecialMap
        myCommand.Parameters.Add(New OleDbParameter("UseSpecialMap", OleDbType.Boolean))
        myCommand.Parameters("UseSpecialMap").Value = UseSpecialMap
        'SpecialMapID
        myCommand.Parameters.Add(New OleDbParameter("SpecialMapID", OleDbType.Integer))
        myCommand.Parameters("SpecialMapID").Value = SpecialMapID
        'GroupID
        myCommand.Parameters.Add(New OleDbParameter("GroupID", OleDbType.Guid))
        myCommand.Parameters("GroupID").Value = GroupID
        'WidthTab
        myCommand.Parameters.Add(New OleDbParameter("WidthTab", OleDbType.Integer))
        myCommand.Parameters("WidthTab").Value = WidthTab
        'Hidden
        myCommand.Parameters.Add(New OleDbParameter("Hidden", OleDbType.Boolean))
        myCommand.Parameters("Hidden").Value = Hidden
        'ImageBlock
        myCommand.Parameters.Add(New OleDbParameter("ImageBlock", OleDbType.VarWChar))
        myCommand.Parameters("ImageBlock").Size = 255
        If ImageBlock <> "" Then
            myCommand.Parameters("ImageBlock").Value = ImageBlock
        Else
            myCommand.Parameters("ImageBlock").Value = DBNull.Value
        End If
        'UserID
        myCommand.Parameters.Add(New OleDbParameter("UserID", OleDbType.Guid))
        myCommand.Parameters("UserID").Value = UserID
        'PrivateItem
        myCommand.Parameters.Add(New OleDbParameter("PrivateItem", OleDbType.Boolean))
        myCommand.Parameters("PrivateItem").Value = PrivateItem
    End Sub

    ''' <summary>
    ''' Writes every field to the row with the current MapID. True means the statement ran, even
    ''' if no row had that key.
    ''' </summary>
    Public Function Update() As Boolean
        If Not CheckData() Then
            Update = False
            Exit Function
        End If

        Try
            OpenConnection()

            Dim strSQL As String
            strSQL = "Update Map Set "
            If ClsGlobal.IsSqlServer = False Then
                strSQL += "[Name] = @Name,"
                strSQL += "[Map] = @Map,"
                strSQL += "[UseSpecialMap] = @UseSpecialMap,"
                strSQL += "[SpecialMapID] = @SpecialMapID,"
                strSQL += "[GroupID] = @GroupID,"
                strSQL += "[WidthTab] = @WidthTab,"
                strSQL += "[Hidden] = @Hidden,"
                strSQL += "[ImageBlock] = @ImageBlock,"
                strSQL += "[UserID] = @UserID,"
                strSQL += "[PrivateItem] = @PrivateItem"
            Else
                strSQL += "[Name] = ?,"
                strSQL += "[Map] = ?,"
                strSQL += "[UseSpecialMap] = ?,"
                strSQL += "[SpecialMapID] = ?,"
                strSQL += "[GroupID] = ?,"
                strSQL += "[WidthTab] = ?,"
                strSQL += "[Hidden] = ?,"
                strSQL += "[ImageBlock] = ?,"
                strSQL += "[UserID] = ?,"
                strSQL += "[PrivateItem] = ?"
            End If
            If ClsGlobal.IsSqlServer = False Then
                strSQL = strSQL & " Where [MapID] = @MapID"
            Else
                strSQL = strSQL & " Where [MapID] = ?"
            End If

            Dim myCommand As New OleDbCommand(strSQL, SqlConnection)
            AddParameters(myCommand)
            ' The key belongs to the Where clause, so its parameter comes last.
            myCommand.Parameters.Add(New OleDbParameter("MapID", OleDbType.Guid))
            myCommand.Parameters("MapID").Value = MapID
            myCommand.ExecuteNonQuery()
            Update = True
        Catch SQLexc As OleDbException
            Update = False
            ErrorMessage = SQLexc.Message
        End Try
        Closeconnection()
    End Function

    ''' <summary>
    ''' Inserts the fields as a new row. With NoNewGuid False a fresh key is written and copied
    ''' back into MapID, also when the insert fails; with NoNewGuid True the current MapID is
    ''' used as it is.
    ''' </summary>
    Public Function AddNew() As Boolean
        If Not CheckData() Then
            AddNew = False
            Exit Function
        End If

        OpenConnection()

        Dim strSQL As String
        strSQL = "Insert Into Map "
        strSQL += "(  [MapID],"
        strSQL += "  [Name],"
        strSQL += "  [Map],"
        strSQL += "  [UseSpecialMap],"
        strSQL += "  [SpecialMapID],"
        strSQL += "  [GroupID],"
        strSQL += "  [WidthTab],"
        strSQL += "  [Hidden],"
        strSQL += "  [ImageBlock],"
        strSQL += "  [UserID],"
        strSQL += "  [PrivateItem])"
        If ClsGlobal.IsSqlServer = False Then
            strSQL += " Values ( @MapID , "
            strSQL += " @Name , "
            strSQL += " @Map , "
            strSQL += " @UseSpecialMap , "
            strSQL += " @SpecialMapID , "
            strSQL += " @GroupID , "
            strSQL += " @WidthTab , "
            strSQL += " @Hidden , "
            strSQL += " @ImageBlock , "
            strSQL += " @UserID , "
            strSQL += " @PrivateItem )"
        Else
            strSQL += " Values ( ?, "
            strSQL += " ?, " 'Name
            strSQL += " ?, " 'Map
            strSQL += " ?, " 'UseSpecialMap
            strSQL += " ?, " 'SpecialMapID
            strSQL += " ?, " 'GroupID
            strSQL += " ?, " 'WidthTab
            strSQL += " ?, " 'Hidden
            strSQL += " ?, " 'ImageBlock
            strSQL += " ?, " 'UserID
            strSQL += " ?)" 'PrivateItem
        End If

        Dim myCommand As New OleDbCommand(strSQL, SqlConnection)
        myCommand.Parameters.Add(New OleDbParameter("MapID", OleDbType.Guid))
        If NoNewGuid = False Then
            Dim mguid As Guid = Guid.NewGuid()
            myCommand.Parameters("MapID").Value = mguid
            MapID = mguid
        Else
            myCommand.Parameters("MapID").Value = MapID
        End If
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
    ''' Loads one record by key into the property bag. Returns False when no single row matches
    ''' or on an OleDbException, with ErrorMessage set in the latter case.
    ''' </summary>
    Public Function Fetch(ByVal ID As Guid) As Boolean
        Try
            ' Clear runs first, so NULL columns, or a row that is not found, leave blank fields
            ' rather than values of an earlier record.
            Clear()
            OpenConnection()

            Dim dvw As DataView
            Dim da As OleDbDataAdapter
            Dim ds As DataSet
            Dim SqlCommand As String

            ' Set after Clear, so that on a miss the instance still carries the requested key.
            ' ImportDataView depends on this when it inserts a missing row with NoNewGuid set.
            _MapID = ID
            If ClsGlobal.IsSqlServer = False Then
                SqlCommand = "Select * From Map where MapID = @MapID"
            Else
                SqlCommand = "Select * From Map where MapID = ?"
            End If
            Dim cmd As New OleDbCommand(SqlCommand, SqlConnection)
            cmd.Parameters.Add(New OleDbParameter("MapID", OleDbType.Guid))
            cmd.Parameters("MapID").Value = ID

            da = New OleDbDataAdapter(cmd)
            ds = New DataSet()
            da.Fill(ds)

            Fetch = False
            If ds.Tables.Count > 0 Then
                dvw = ds.Tables(0).DefaultView
                If dvw.Count = 1 Then
                    If Not IsDBNull(dvw(0).Item("MapID")) Then
                        Dim myguid As New GuidConverter()
                        MapID = New Guid(myguid.ConvertToString(dvw(0).Item("MapID")))
                    End If
                    If Not IsDBNull(dvw(0).Item("Name")) Then
                        Name = Convert.ToString(dvw(0).Item("Name"))
                    End If
                    If Not IsDBNull(dvw(0).Item("Map")) Then
                        Map = Convert.ToString(dvw(0).Item("Map"))
                    End If
                    If Not IsDBNull(dvw(0).Item("UseSpecialMap")) Then
                        UseSpecialMap = Convert.ToBoolean(dvw(0).Item("UseSpecialMap"))
                    End If
                    If Not IsDBNull(dvw(0).Item("SpecialMapID")) Then
                        SpecialMapID = Convert.ToInt64(dvw(0).Item("SpecialMapID"))
                    End If
                    If Not IsDBNull(dvw(0).Item("GroupID")) Then
                        Dim myguid As New GuidConverter()
                        GroupID = New Guid(myguid.ConvertToString(dvw(0).Item("GroupID")))
                    End If
                    If Not IsDBNull(dvw(0).Item("WidthTab")) Then
                        WidthTab = Convert.ToInt64(dvw(0).Item("WidthTab"))
                    End If
                    If Not IsDBNull(dvw(0).Item("Hidden")) Then
                        Hidden = Convert.ToBoolean(dvw(0).Item("Hidden"))
                    End If
                    If Not IsDBNull(dvw(0).Item("ImageBlock")) Then
                        ImageBlock = Convert.ToString(dvw(0).Item("ImageBlock"))
                    End If
                    If Not IsDBNull(dvw(0).Item("UserID")) Then
                        UserID = New Guid(Convert.ToString(dvw(0).Item("UserID")))
                    End If
                    If Not IsDBNull(dvw(0).Item("PrivateItem")) Then
                        PrivateItem = Convert.ToBoolean(dvw(0).Item("PrivateItem"))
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
    ''' The limits match the parameter sizes in AddParameters. The first field over its limit sets
    ''' ErrorMessage and ends the check, before any database work.
    ''' </summary>
    Private Function CheckData() As Boolean
        If Name.Length > 50 Then
            ErrorMessage = "Name can have maximum 50 characters"
            Return False
        End If
        If Map.Length > 250 Then
            ErrorMessage = "Map can have maximum 250 characters"
            Return False
        End If
        If ImageBlock.Length > 255 Then
            ErrorMessage = "ImageBlock can have maximum 255 characters"
            Return False
        End If
        Return True
    End Function

    Public Property MapID() As Guid
        Get
            Return _MapID
        End Get
        Set(ByVal Value As Guid)
            _MapID = Value
        End Set
    End Property

    Public Property Name() As String
        Get
            If Microsoft.VisualBasic.IsNothing(_Name) Then _Name = ""
            Return _Name
        End Get
        Set(ByVal Value As String)
            _Name = Value
        End Set
    End Property

    Public Property Map() As String
        Get
            If Microsoft.VisualBasic.IsNothing(_Map) Then _Map = ""
            Return _Map
        End Get
        Set(ByVal Value As String)
            _Map = Value
        End Set
    End Property

    Public Property UseSpecialMap() As Boolean
        Get
            Return _UseSpecialMap
        End Get
        Set(ByVal Value As Boolean)
            _UseSpecialMap = Value
        End Set
    End Property

    Public Property SpecialMapID() As Long
        Get
            Return _SpecialMapID
        End Get
        Set(ByVal Value As Long)
            _SpecialMapID = Value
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

    Public Property WidthTab() As Long
        Get
            Return _WidthTab
        End Get
        Set(ByVal Value As Long)
            _WidthTab = Value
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

    Public Property ImageBlock() As String
        Get
            If Microsoft.VisualBasic.IsNothing(_ImageBlock) Then _ImageBlock = ""
            Return _ImageBlock
        End Get
        Set(ByVal Value As String)
            _ImageBlock = Value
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

    ''' <summary>
    ''' Deletes by the current MapID. True means the statement ran, even if no row had that key.
    ''' </summary>
    Public Function Delete() As Boolean
        Try
            OpenConnection()
            Dim strSQL As String
            strSQL = "Delete From Map Where "
            If ClsGlobal.IsSqlServer = False Then
                strSQL += " MapID = @MapID"
            Else
                strSQL += " MapID = ?"
            End If
            Dim myCommand As New OleDbCommand(strSQL, SqlConnection)
            myCommand.Parameters.Add(New OleDbParameter("MapID", OleDbType.Guid))
            myCommand.Parameters("MapID").Value = MapID
            myCommand.ExecuteNonQuery()
            Delete = True
        Catch SQLexc As OleDbException
            Delete = False
            ErrorMessage = SQLexc.Message
        End Try
        Closeconnection()
    End Function

    ''' <summary>
    ''' Resets every field and the key to empty values.
    ''' </summary>
    Public Sub Clear()
        _MapID = System.Guid.Empty
        Name = ""
        Map = ""
        UseSpecialMap = False
        SpecialMapID = 0
        GroupID = System.Guid.Empty
        WidthTab = 0
        Hidden = False
        ImageBlock = ""
        UserID = System.Guid.Empty
        PrivateItem = False
    End Sub

    ''' <summary>
    ''' Adds the source rows whose MapID is not yet in Map, keeping their keys. Rows whose key
    ''' already exists are left as stored. Every row must have a MapID that reads as a Guid.
    ''' </summary>
    Public Function ImportDataView(ByVal Dvw As DataView)
        NoNewGuid = True
        For x As Integer = 0 To Dvw.Count - 1
            ' Even a miss clears the property bag, so columns absent from the source get empty
            ' values instead of those of the previous row.
            If Fetch(New Guid(CStr(Dvw(x).Item("MapID")))) = False Then
                If FieldExist("Name", Dvw) Then
                    If Not IsDBNull(Dvw(x).Item("Name")) Then
                        Name = Dvw(x).Item("Name")
                    End If
                End If
                If FieldExist("Map", Dvw) Then
                    If Not IsDBNull(Dvw(x).Item("Map")) Then
                        Map = Dvw(x).Item("Map")
                    End If
                End If
                If FieldExist("UseSpecialMap", Dvw) Then
                    If Not IsDBNull(Dvw(x).Item("UseSpecialMap")) Then
                        UseSpecialMap = Dvw(x).Item("UseSpecialMap")
                    End If
                End If
                If FieldExist("SpecialMapID", Dvw) Then
                    If Not IsDBNull(Dvw(x).Item("SpecialMapID")) Then
                        SpecialMapID = Dvw(x).Item("SpecialMapID")
                    End If
                End If
                If FieldExist("GroupID", Dvw) Then
                    If Not IsDBNull(Dvw(x).Item("GroupID")) Then
                        GroupID = New Guid(CStr(Dvw(x).Item("GroupID")))
                    End If
                End If
                If FieldExist("WidthTab", Dvw) Then
                    If Not IsDBNull(Dvw(x).Item("WidthTab")) Then
                        WidthTab = Dvw(x).Item("WidthTab")
                    End If
                End If
                If FieldExist("Hidden", Dvw) Then
                    If Not IsDBNull(Dvw(x).Item("Hidden")) Then
                        Hidden = Dvw(x).Item("Hidden")
                    End If
                End If
                If FieldExist("ImageBlock", Dvw) Then
                    If Not IsDBNull(Dvw(x).Item("ImageBlock")) Then
                        ImageBlock = Dvw(x).Item("ImageBlock")
                    End If
                End If
                If FieldExist("UserID", Dvw) Then
                    If Not IsDBNull(Dvw(x).Item("UserID")) Then
                        UserID = New Guid(CStr(Dvw(x).Item("UserID")))
                    End If
                End If
                If FieldExist("PrivateItem", Dvw) Then
                    If Not IsDBNull(Dvw(x).Item("PrivateItem")) Then
                        PrivateItem = Dvw(x).Item("PrivateItem")
                    End If
                End If
                ' The result is not checked; a failed insert leaves only ErrorMessage.
                AddNew()
            End If
        Next
        NoNewGuid = False
    End Function

    ''' <summary>
    ''' Column names are matched without regard to case.
    ''' </summary>
    Private Function FieldExist(ByVal Name As String, ByVal dvw As DataView) As Boolean
        For x As Integer = 0 To dvw.Table.Columns.Count - 1
            If Name.ToUpper = dvw.Table.Columns.Item(x).ColumnName.ToUpper Then
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' While True, AddNew inserts with the current MapID instead of a fresh one.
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
End Class
