Imports System.Data.OleDb

''' <summary>
''' Property bag for one MultipleLink_To_Link row: one link of a MultipleLink collection.
''' ReferenceID is the ID of the linked record and TypeLinkID tells its table: 1 favourite, 2 RSS
''' feed, 3 search robot, 4 map, 5 cloud. The links of a collection are shown in Sequence order.
''' </summary>
Public Class ClsMultipleLink_To_Link
    Private _MultipleToLinkID As Guid
    Private _MultipleLinkID As Guid
    Private _ReferenceID As Guid
    Private _TypeLinkID As Integer
    Private _Sequence As Long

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
    ''' The link rows. Criteria is raw SQL placed after WHERE, e.g. "MultipleLinkID = '...'".
    ''' </summary>
    Public Function GetListMultipleLink_To_Link(Optional ByVal Criteria As String = "") As DataView
        Dim Dvw As DataView = Nothing
        OpenConnection()

        Dim SqlCommand As String
        SqlCommand = "Select  MultipleLink_To_Link.* "
        SqlCommand += "From MultipleLink_To_Link "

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
        GetListMultipleLink_To_Link = Dvw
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
    ''' Writes the properties to the row with the current MultipleToLinkID. True means the
    ''' statement ran, also when no row has that key.
    ''' </summary>
    Public Function Update() As Boolean
        Try
            OpenConnection()
            Dim strSQL As String
            strSQL = "Update MultipleLink_To_Link Set [MultipleLinkID] = ?, [ReferenceID] = ?, [TypeLinkID] = ?, " & _
                     "[Sequence] = ? Where [MultipleToLinkID] = ?"
            Dim myCommand As New OleDbCommand(strSQL, SqlConnection)
            AddParameters(myCommand)
            myCommand.Parameters.Add(New OleDbParameter("MultipleToLinkID", OleDbType.Guid, 8, "MultipleToLinkID"))
            myCommand.Parameters("MultipleToLinkID").Value = MultipleToLinkID
            myCommand.ExecuteNonQuery()
            Update = True
        Catch SQLexc As OleDbException
            Update = False
            ErrorMessage = SQLexc.Message
        End Try
        Closeconnection()
    End Function

    ''' <summary>
    ''' Inserts the properties as a new row. A Sequence of 0 becomes the next one after the
    ''' collection's highest, so a new link goes to the end; a Sequence already set (an imported or
    ''' copied link) is kept. With NoNewGuid False a fresh key is written back to MultipleToLinkID;
    ''' with NoNewGuid True the current MultipleToLinkID is kept.
    ''' </summary>
    Public Function AddNew() As Boolean
        If Sequence = 0 Then
            Sequence = GetNewSequence()
        End If
        OpenConnection()
        Dim strSQL As String
        strSQL = "Insert Into MultipleLink_To_Link ( [MultipleToLinkID], [MultipleLinkID], [ReferenceID], " & _
                 "[TypeLinkID], [Sequence]) Values ( ?, ?, ?, ?, ?)"
        Dim myCommand As New OleDbCommand(strSQL, SqlConnection)
        myCommand.Parameters.Add(New OleDbParameter("MultipleToLinkID", OleDbType.Guid, 8, "MultipleToLinkID"))
        If NoNewGuid = False Then
            MultipleToLinkID = Guid.NewGuid()
        End If
        myCommand.Parameters("MultipleToLinkID").Value = MultipleToLinkID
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
    ''' AddNew (OLE DB binds them by position).
    ''' </summary>
    Private Sub AddParameters(ByVal myCommand As OleDbCommand)
        myCommand.Parameters.Add(New OleDbParameter("MultipleLinkID", OleDbType.Guid, 8, "MultipleLinkID"))
        myCommand.Parameters("MultipleLinkID").Value = MultipleLinkID
        myCommand.Parameters.Add(New OleDbParameter("ReferenceID", OleDbType.Guid, 8, "ReferenceID"))
        myCommand.Parameters("ReferenceID").Value = ReferenceID
        myCommand.Parameters.Add(New OleDbParameter("TypeLinkID", OleDbType.Integer))
        myCommand.Parameters("TypeLinkID").Value = TypeLinkID
        myCommand.Parameters.Add(New OleDbParameter("Sequence", OleDbType.Integer))
        myCommand.Parameters("Sequence").Value = Sequence
    End Sub

    ''' <summary>
    ''' The highest Sequence among the links of MultipleLinkID plus 1; 1 for a collection without
    ''' links.
    ''' </summary>
    Private Function GetNewSequence() As Long
        OpenConnection()
        Dim cmd As New OleDbCommand("Select Max(Sequence) as MaxSequence From MultipleLink_To_Link where MultipleLinkID = ?", SqlConnection)
        cmd.Parameters.Add(New OleDbParameter("MultipleLinkID", OleDbType.Guid, 8, "MultipleLinkID"))
        cmd.Parameters("MultipleLinkID").Value = MultipleLinkID
        Dim Result As Object = cmd.ExecuteScalar()
        Closeconnection()
        If Result Is Nothing OrElse IsDBNull(Result) Then
            Return 1
        End If
        Return Convert.ToInt64(Result) + 1
    End Function

    ''' <summary>
    ''' Loads one record by key. False when no single row matches (the properties are then
    ''' cleared) or on an OleDbException, with ErrorMessage set.
    ''' </summary>
    Public Function Fetch(ByVal MultipleToLinkID As Guid) As Boolean
        Try
            Clear()
            OpenConnection()
            ' Kept even when no row matches, so ImportDataView can insert the missing row under it.
            _MultipleToLinkID = MultipleToLinkID
            Dim cmd As New OleDbCommand("Select * From MultipleLink_To_Link where MultipleToLinkID = ?", SqlConnection)
            cmd.Parameters.Add(New OleDbParameter("MultipleToLinkID", OleDbType.Guid, 8, "MultipleToLinkID"))
            cmd.Parameters("MultipleToLinkID").Value = MultipleToLinkID
            Dim da As New OleDbDataAdapter(cmd)
            Dim ds As New DataSet()
            da.Fill(ds)
            Fetch = False
            If ds.Tables.Count > 0 Then
                Dim dvw As DataView = ds.Tables(0).DefaultView
                If dvw.Count = 1 Then
                    If Not IsDBNull(dvw(0).Item("MultipleToLinkID")) Then
                        Me.MultipleToLinkID = New Guid(Convert.ToString(dvw(0).Item("MultipleToLinkID")))
                    End If
                    If Not IsDBNull(dvw(0).Item("MultipleLinkID")) Then
                        MultipleLinkID = New Guid(Convert.ToString(dvw(0).Item("MultipleLinkID")))
                    End If
                    If Not IsDBNull(dvw(0).Item("ReferenceID")) Then
                        ReferenceID = New Guid(Convert.ToString(dvw(0).Item("ReferenceID")))
                    End If
                    If Not IsDBNull(dvw(0).Item("TypeLinkID")) Then
                        TypeLinkID = Convert.ToInt32(dvw(0).Item("TypeLinkID"))
                    End If
                    If Not IsDBNull(dvw(0).Item("Sequence")) Then
                        Sequence = Convert.ToInt64(dvw(0).Item("Sequence"))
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
    ''' Deletes the row with the current MultipleToLinkID.
    ''' </summary>
    Public Function Delete() As Boolean
        Try
            OpenConnection()
            Dim myCommand As New OleDbCommand("Delete From MultipleLink_To_Link Where MultipleToLinkID = ?", SqlConnection)
            myCommand.Parameters.Add(New OleDbParameter("MultipleToLinkID", OleDbType.Guid, 8, "MultipleToLinkID"))
            myCommand.Parameters("MultipleToLinkID").Value = MultipleToLinkID
            myCommand.ExecuteNonQuery()
            Delete = True
        Catch SQLexc As OleDbException
            Delete = False
            ErrorMessage = SQLexc.Message
        End Try
        Closeconnection()
    End Function

    ''' <summary>
    ''' Resets every field and the key.
    ''' </summary>
    Public Sub Clear()
        _MultipleToLinkID = System.Guid.Empty
        _MultipleLinkID = System.Guid.Empty
        _ReferenceID = System.Guid.Empty
        TypeLinkID = 0
        Sequence = 0
    End Sub

    ''' <summary>
    ''' Adds source rows whose MultipleToLinkID is not yet in MultipleLink_To_Link, under their own
    ''' keys and with their own Sequence. Rows whose key already exists are left as stored.
    ''' </summary>
    Public Function ImportDataView(ByVal Dvw As DataView)
        _noNewguid = True
        For x As Integer = 0 To Dvw.Count - 1
            MultipleToLinkID = New Guid(CStr(Dvw.Item(x).Item("MultipleToLinkID")))
            If Fetch(MultipleToLinkID) = False Then
                If FieldExist("MultipleLinkID", Dvw) AndAlso Not IsDBNull(Dvw(x).Item("MultipleLinkID")) Then
                    MultipleLinkID = New Guid(CStr(Dvw.Item(x).Item("MultipleLinkID")))
                End If
                If FieldExist("ReferenceID", Dvw) AndAlso Not IsDBNull(Dvw(x).Item("ReferenceID")) Then
                    ReferenceID = New Guid(CStr(Dvw.Item(x).Item("ReferenceID")))
                End If
                If FieldExist("TypeLinkID", Dvw) AndAlso Not IsDBNull(Dvw(x).Item("TypeLinkID")) Then
                    TypeLinkID = Dvw.Item(x).Item("TypeLinkID")
                End If
                If FieldExist("Sequence", Dvw) AndAlso Not IsDBNull(Dvw(x).Item("Sequence")) Then
                    Sequence = Dvw.Item(x).Item("Sequence")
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
    ''' While True, AddNew inserts with the current MultipleToLinkID instead of a fresh one.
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

    Public Property MultipleToLinkID() As Guid
        Get
            Return _MultipleToLinkID
        End Get
        Set(ByVal Value As Guid)
            _MultipleToLinkID = Value
        End Set
    End Property

    ''' <summary>
    ''' The collection (MultipleLink.MutipleLinkID) this link belongs to.
    ''' </summary>
    Public Property MultipleLinkID() As Guid
        Get
            Return _MultipleLinkID
        End Get
        Set(ByVal Value As Guid)
            _MultipleLinkID = Value
        End Set
    End Property

    ''' <summary>
    ''' The ID of the linked record, in the table TypeLinkID names.
    ''' </summary>
    Public Property ReferenceID() As Guid
        Get
            Return _ReferenceID
        End Get
        Set(ByVal Value As Guid)
            _ReferenceID = Value
        End Set
    End Property

    ''' <summary>
    ''' 1 favourite, 2 RSS feed, 3 search robot, 4 map, 5 cloud.
    ''' </summary>
    Public Property TypeLinkID() As Integer
        Get
            Return _TypeLinkID
        End Get
        Set(ByVal Value As Integer)
            _TypeLinkID = Value
        End Set
    End Property

    ''' <summary>
    ''' The same value as TypeLinkID, under the name the multiple view reads.
    ''' </summary>
    Public Property TypeFavorite() As Integer
        Get
            Return _TypeLinkID
        End Get
        Set(ByVal Value As Integer)
            _TypeLinkID = Value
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

End Class
