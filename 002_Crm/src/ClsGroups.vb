Imports System.ComponentModel
Imports System.Data.OleDb

''' <summary>
''' Reads and writes one Groups row (the category that favorites, clouds, feeds, maps and programs
''' belong to). It also keeps a cached list of all rows in GlDataView.
''' </summary>
Public Class ClsGroups
    ''' <summary>
    ''' Cached result of the last GetListGroups call, with whatever criteria that call used.
    ''' </summary>
    Private GlDataView As DataView

    Private _GroupID As Guid
    Private _GroupName As String = ""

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
    ''' Loads the Groups rows. Criteria is raw SQL placed after WHERE, so the caller must quote any
    ''' values in it. The result also replaces the cached list. Database errors close the connection
    ''' and reach the caller.
    ''' </summary>
    Public Function GetListGroups(Optional ByVal Criteria As String = "") As DataView
        Dim Dvw As DataView = Nothing
        OpenConnection()

        Dim cmd As New OleDbCommand()
        Dim da As OleDbDataAdapter
        Dim Ds As DataSet
        Dim SqlCommand As String

        cmd.Connection = SqlConnection
        cmd.CommandType = CommandType.Text

        SqlCommand = "Select  Groups.* "
        SqlCommand += " From Groups "

        If Criteria <> "" Then
            SqlCommand = SqlCommand & " Where " & Criteria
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
        GlDataView = Dvw
        GetListGroups = Dvw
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
        'GroupName
        myCommand.Parameters.Add(New OleDbParameter("GroupName", OleDbType.VarWChar))
        myCommand.Parameters("GroupName").Size = 50
        If GroupName <> "" Then
            myCommand.Parameters("GroupName").Value = GroupName
        Else
            myCommand.Parameters("GroupName").Value = DBNull.Value
        End If
    End Sub

    ''' <summary>
    ''' Writes every field to the row with the current GroupID. True means the statement ran, even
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
            strSQL = "Update Groups Set "
            If ClsGlobal.IsSqlServer = False Then
                strSQL += "[GroupName] = @GroupName"
            Else
                strSQL += "[GroupName] = ?"
            End If
            If ClsGlobal.IsSqlServer = False Then
                strSQL = strSQL & " Where [GroupID] = @GroupID"
            Else
                strSQL = strSQL & " Where [GroupID] = ?"
            End If

            Dim myCommand As New OleDbCommand(strSQL, SqlConnection)
            AddParameters(myCommand)
            ' The key belongs to the Where clause, so its parameter comes last.
            myCommand.Parameters.Add(New OleDbParameter("GroupID", OleDbType.Guid))
            myCommand.Parameters("GroupID").Value = GroupID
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
    ''' back into GroupID, also when the insert fails; with NoNewGuid True the current GroupID is
    ''' used as it is.
    ''' </summary>
    Public Function AddNew() As Boolean
        If Not CheckData() Then
            AddNew = False
            Exit Function
        End If

        OpenConnection()

        Dim strSQL As String
        strSQL = "Insert Into Groups "
        strSQL += "(  [GroupID],"
        strSQL += "  [GroupName])"
        If ClsGlobal.IsSqlServer = False Then
            strSQL += " Values ( @GroupID , "
            strSQL += " @GroupName )"
        Else
            strSQL += " Values ( ?, "
            strSQL += " ?)" 'GroupName
        End If

        Dim myCommand As New OleDbCommand(strSQL, SqlConnection)
        myCommand.Parameters.Add(New OleDbParameter("GroupID", OleDbType.Guid))
        If NoNewGuid = False Then
            Dim mguid As Guid = Guid.NewGuid()
            myCommand.Parameters("GroupID").Value = mguid
            GroupID = mguid
        Else
            myCommand.Parameters("GroupID").Value = GroupID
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
            _GroupID = ID
            If ClsGlobal.IsSqlServer = False Then
                SqlCommand = "Select * From Groups where GroupID = @GroupID"
            Else
                SqlCommand = "Select * From Groups where GroupID = ?"
            End If
            Dim cmd As New OleDbCommand(SqlCommand, SqlConnection)
            cmd.Parameters.Add(New OleDbParameter("GroupID", OleDbType.Guid))
            cmd.Parameters("GroupID").Value = ID

            da = New OleDbDataAdapter(cmd)
            ds = New DataSet()
            da.Fill(ds)

            Fetch = False
            If ds.Tables.Count > 0 Then
                dvw = ds.Tables(0).DefaultView
                If dvw.Count = 1 Then
                    If Not IsDBNull(dvw(0).Item("GroupID")) Then
                        Dim myguid As New GuidConverter()
                        GroupID = New Guid(myguid.ConvertToString(dvw(0).Item("GroupID")))
                    End If
                    If Not IsDBNull(dvw(0).Item("GroupName")) Then
                        GroupName = Convert.ToString(dvw(0).Item("GroupName"))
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
        If GroupName.Length > 50 Then
            ErrorMessage = "GroupName can have maximum 50 characters"
            Return False
        End If
        Return True
    End Function

    Public Property GroupID() As Guid
        Get
            Return _GroupID
        End Get
        Set(ByVal Value As Guid)
            _GroupID = Value
        End Set
    End Property

    Public Property GroupName() As String
        Get
            If Microsoft.VisualBasic.IsNothing(_GroupName) Then _GroupName = ""
            Return _GroupName
        End Get
        Set(ByVal Value As String)
            _GroupName = Value
        End Set
    End Property

    ''' <summary>
    ''' Deletes by the current GroupID. True means the statement ran, even if no row had that key.
    ''' </summary>
    Public Function Delete() As Boolean
        Try
            OpenConnection()
            Dim strSQL As String
            strSQL = "Delete From Groups Where "
            If ClsGlobal.IsSqlServer = False Then
                strSQL += " GroupID = @GroupID"
            Else
                strSQL += " GroupID = ?"
            End If
            Dim myCommand As New OleDbCommand(strSQL, SqlConnection)
            myCommand.Parameters.Add(New OleDbParameter("GroupID", OleDbType.Guid))
            myCommand.Parameters("GroupID").Value = GroupID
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
        _GroupID = System.Guid.Empty
        GroupName = ""
    End Sub

    ''' <summary>
    ''' The cached list, filled from GetListGroups on first use.
    ''' </summary>
    Public ReadOnly Property DvwGroups() As DataView
        Get
            If GlDataView Is Nothing Then
                GlDataView = GetListGroups()
            End If
            Return GlDataView
        End Get
    End Property

    ''' <summary>
    ''' True when a Groups row with this GroupName exists. An error gives False.
    ''' </summary>
    Public Function ExistsGroupName(ByVal SearchName As String) As Boolean
        Try
            OpenConnection()
            Dim SqlCommand As String
            If ClsGlobal.IsSqlServer = False Then
                SqlCommand = "Select Top 1 GroupID From Groups Where [GroupName] = @GroupName"
            Else
                SqlCommand = "Select Top 1 GroupID From Groups Where [GroupName] = ?"
            End If
            Dim cmd As New OleDbCommand(SqlCommand, SqlConnection)
            cmd.Parameters.Add(New OleDbParameter("GroupName", OleDbType.VarWChar))
            cmd.Parameters("GroupName").Value = SearchName
            Dim da As New OleDbDataAdapter(cmd)
            Dim ds As New DataSet()
            da.Fill(ds)
            ExistsGroupName = ds.Tables.Count > 0 AndAlso ds.Tables(0).DefaultView.Count > 0
        Catch SQLexc As OleDbException
            ErrorMessage = SQLexc.Message
            ExistsGroupName = False
        End Try
        Closeconnection()
    End Function

    ''' <summary>
    ''' The key of the group marked DefaultValue, where new records go when the caller names no
    ''' group. Guid.Empty when no group is marked or the query fails.
    ''' </summary>
    Public Function GetDefaultID() As Guid
        Try
            OpenConnection()
            Dim SqlCommand As String
            If ClsGlobal.IsSqlServer = False Then
                SqlCommand = "Select Top 1 GroupID From Groups Where DefaultValue = @DefaultValue"
            Else
                SqlCommand = "Select Top 1 GroupID From Groups Where DefaultValue = ?"
            End If
            Dim cmd As New OleDbCommand(SqlCommand, SqlConnection)
            cmd.Parameters.Add(New OleDbParameter("DefaultValue", OleDbType.Boolean))
            cmd.Parameters("DefaultValue").Value = True
            Dim da As New OleDbDataAdapter(cmd)
            Dim ds As New DataSet()
            da.Fill(ds)
            If ds.Tables.Count > 0 AndAlso ds.Tables(0).DefaultView.Count > 0 Then
                Dim myguid As New GuidConverter()
                GetDefaultID = New Guid(myguid.ConvertToString(ds.Tables(0).DefaultView(0).Item("GroupID")))
            End If
        Catch SQLexc As OleDbException
            ErrorMessage = SQLexc.Message
        End Try
        Closeconnection()
    End Function

    ''' <summary>
    ''' Adds the source rows whose GroupID is not yet in Groups, keeping their keys. Rows whose key
    ''' already exists are left as stored. Every row must have a GroupID that reads as a Guid.
    ''' </summary>
    Public Function ImportDataView(ByVal Dvw As DataView)
        NoNewGuid = True
        For x As Integer = 0 To Dvw.Count - 1
            ' Even a miss clears the property bag, so columns absent from the source get empty
            ' values instead of those of the previous row.
            If Fetch(New Guid(CStr(Dvw(x).Item("GroupID")))) = False Then
                If FieldExist("GroupName", Dvw) Then
                    If Not IsDBNull(Dvw(x).Item("GroupName")) Then
                        GroupName = Dvw(x).Item("GroupName")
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
    ''' While True, AddNew inserts with the current GroupID instead of a fresh one.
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
