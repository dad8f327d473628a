Imports System.Data.OleDb
Imports System.Runtime.CompilerServices

''' <summary>
''' The program's settings, shared by every part. init() loads them from the one row of the
''' ScreenSettings table of the database that setCon names; a setting whose column that table holds
''' is written back there when it is set, the others live for the session only.
''' </summary>
Partial Public Class options

    ''' <summary>
    ''' Holds every setting by name. Keys ignore case, so a column read as "cloudurl" still serves
    ''' the CloudUrl property. A setting absent here makes its getter return the default written in
    ''' that getter.
    ''' </summary>
    Private Shared ReadOnly Values As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
    ''' <summary>
    ''' Column names of ScreenSettings as of the last init. Write updates the database only for
    ''' these, so until init runs every setting lives in memory only.
    ''' </summary>
    Private Shared ReadOnly Columns As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
    ''' <summary>
    ''' Empty until setCon; init, and a Write to a known column, open a connection with this string.
    ''' </summary>
    Private Shared ConnectionString As String = ""

    ''' <summary>The connection string of the database whose ScreenSettings init() reads.</summary>
    Public Shared Sub setCon(ByVal Connection As String)
        ' Only stores the string; nothing is read until init is called, so call setCon first.
        ConnectionString = Connection
    End Sub

    ''' <summary>Loads the settings of the ScreenSettings row; a missing table or row keeps the present values.</summary>
    Public Shared Sub init()
        ' Columns is emptied so a column of an earlier database is not written to the new one.
        ' Values is not emptied: a setting the new row lacks or holds as null keeps the value it
        ' had, from an earlier init or a setter.
        Columns.Clear()
        Using conn As New OleDbConnection(ConnectionString), cmd As New OleDbCommand("SELECT * FROM ScreenSettings", conn)
            conn.Open()
            Using reader As OleDbDataReader = cmd.ExecuteReader()
                ' Only the first row is read. The column names are recorded even when the table
                ' has no row, so setters still run their UPDATE, which then changes nothing, and
                ' the value lives only in Values.
                Dim HasRow As Boolean = reader.Read()
                For i As Integer = 0 To reader.FieldCount - 1
                    Columns.Add(reader.GetName(i))
                    ' Null columns are skipped so the getter falls back on its default or on the
                    ' value held before.
                    If HasRow AndAlso Not reader.IsDBNull(i) Then Values(reader.GetName(i)) = reader.GetValue(i)
                Next
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' CallerMemberName makes Name the name of the calling property, so each getter reads the key
    ''' equal to its own name: CloudType reads Values("CloudType"). Convert.ChangeType turns the
    ''' stored value into the property's type, e.g. an Integer read from the database becomes the
    ''' Long of RssFeedRefreshSeconds, and a text "250" becomes the Double 250. A value that cannot
    ''' convert throws rather than falling back on the default.
    ''' </summary>
    Private Shared Function Read(Of T)(ByVal DefaultValue As T, <CallerMemberName> Optional ByVal Name As String = "") As T
        Dim Value As Object = Nothing
        If Values.TryGetValue(Name, Value) Then Return CType(Convert.ChangeType(Value, GetType(T)), T)
        Return DefaultValue
    End Function

    ''' <summary>
    ''' Name is the calling property's name, as in Read, so renaming a property needs the column
    ''' renamed too or the setting stops reaching the database. Values is set first, so the session
    ''' sees the new value even when the UPDATE throws. The UPDATE has no WHERE and sets the column
    ''' in every row; init reads only the first. Each set opens its own connection, so storing four
    ''' window bounds runs four updates.
    ''' </summary>
    Private Shared Sub Write(ByVal Value As Object, <CallerMemberName> Optional ByVal Name As String = "")
        Values(Name) = Value
        If Not Columns.Contains(Name) Then Exit Sub
        Using conn As New OleDbConnection(ConnectionString), cmd As New OleDbCommand("UPDATE ScreenSettings SET [" & Name & "] = ?", conn)
            ' OleDb matches ? placeholders by position, not by name; the one parameter fills the
            ' one ?.
            cmd.Parameters.AddWithValue(Name, Value)
            conn.Open()
            cmd.ExecuteNonQuery()
        End Using
    End Sub


    ''' <summary>
    ''' Every property below follows one pattern: the getter passes its default to Read, the setter
    ''' passes the value to Write, and both use the property's own name as the key. The text is
    ''' stored exactly as given.
    ''' </summary>
    Public Shared Property CloudPassWord As String
        Get
            Return Read(Of String)("")
        End Get
        Set(ByVal value As String)
            Write(value)
        End Set
    End Property

    ''' <summary>
    ''' 0 when no column or only a null value was read.
    ''' </summary>
    Public Shared Property CloudType As Integer
        Get
            Return Read(Of Integer)(0)
        End Get
        Set(ByVal value As Integer)
            Write(value)
        End Set
    End Property

    Public Shared Property CloudUrl As String
        Get
            Return Read(Of String)("")
        End Get
        Set(ByVal value As String)
            Write(value)
        End Set
    End Property

    Public Shared Property CloudsHTMLFileName As String
        Get
            Return Read(Of String)("")
        End Get
        Set(ByVal value As String)
            Write(value)
        End Set
    End Property

    Public Shared Property CloudsMap As String
        Get
            Return Read(Of String)("")
        End Get
        Set(ByVal value As String)
            Write(value)
        End Set
    End Property

    Public Shared Property CloudsXMLFileName As String
        Get
            Return Read(Of String)("")
        End Get
        Set(ByVal value As String)
            Write(value)
        End Set
    End Property

    Public Shared Property Code As String
        Get
            Return Read(Of String)("")
        End Get
        Set(ByVal value As String)
            Write(value)
        End Set
    End Property

    Public Shared Property CodeText As String
        Get
            Return Read(Of String)("")
        End Get
        Set(ByVal value As String)
            Write(value)
        End Set
    End Property

    ''' <summary>
    ''' Kept per user on this computer, not in a database: the start reads it before any database is open.
    ''' </summary>
    Public Shared Property ConnectionDatabase As String
        Get
            ' GetSetting and SaveSetting keep the value in the current user's Visual Basic program
            ' settings in the registry, under "Clouds" and "Settings", so it needs neither setCon
            ' nor init. The default appends "connections.alb" to MapDocuments, which ends in a
            ' separator; before init that is the Clouds folder under Documents unless MapDocuments
            ' was set.
            Return GetSetting("Clouds", "Settings", "ConnectionDatabase", MapDocuments & "connections.alb")
        End Get
        Set(ByVal value As String)
            SaveSetting("Clouds", "Settings", "ConnectionDatabase", value)
        End Set
    End Property

    Public Shared Property Database As String
        Get
            Return Read(Of String)("")
        End Get
        Set(ByVal value As String)
            Write(value)
        End Set
    End Property

    Public Shared Property DatabaseGuid As String
        Get
            Return Read(Of String)("")
        End Get
        Set(ByVal value As String)
            Write(value)
        End Set
    End Property

    ''' <summary>
    ''' A Yes/No column comes as Boolean; a number converts too, 0 to False and any other value to
    ''' True.
    ''' </summary>
    Public Shared Property Encryption As Boolean
        Get
            Return Read(Of Boolean)(False)
        End Get
        Set(ByVal value As Boolean)
            Write(value)
        End Set
    End Property

    Public Shared Property ExecutablePath As String
        Get
            Return Read(Of String)("")
        End Get
        Set(ByVal value As String)
            Write(value)
        End Set
    End Property

    Public Shared Property FTPAddress As String
        Get
            Return Read(Of String)("")
        End Get
        Set(ByVal value As String)
            Write(value)
        End Set
    End Property

    Public Shared Property FullScreen As Boolean
        Get
            Return Read(Of Boolean)(False)
        End Get
        Set(ByVal value As Boolean)
            Write(value)
        End Set
    End Property

    Public Shared Property HideButtonOtherBrowser As Boolean
        Get
            Return Read(Of Boolean)(False)
        End Get
        Set(ByVal value As Boolean)
            Write(value)
        End Set
    End Property

    Public Shared Property HideEmptyGroups As Boolean
        Get
            Return Read(Of Boolean)(False)
        End Get
        Set(ByVal value As Boolean)
            Write(value)
        End Set
    End Property

    Public Shared Property HidePanels As Boolean
        Get
            Return Read(Of Boolean)(False)
        End Get
        Set(ByVal value As Boolean)
            Write(value)
        End Set
    End Property

    Public Shared Property HistoryKeep As Boolean
        Get
            Return Read(Of Boolean)(False)
        End Get
        Set(ByVal value As Boolean)
            Write(value)
        End Set
    End Property

    Public Shared Property ImageStart As String
        Get
            Return Read(Of String)("")
        End Get
        Set(ByVal value As String)
            Write(value)
        End Set
    End Property

    Public Shared Property LastUser As String
        Get
            Return Read(Of String)("")
        End Get
        Set(ByVal value As String)
            Write(value)
        End Set
    End Property

    Public Shared Property Logon As String
        Get
            Return Read(Of String)("")
        End Get
        Set(ByVal value As String)
            Write(value)
        End Set
    End Property

    Public Shared Property MapDocuments As String
        Get
            ' The default is the Clouds folder under My Documents with a trailing separator.
            ' ConnectionDatabase and Mapicons append names to it directly, so a stored value needs
            ' that trailing separator as well.
            Return Read(Of String)(System.IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments), "Clouds") & System.IO.Path.DirectorySeparatorChar)
        End Get
        Set(ByVal value As String)
            Write(value)
        End Set
    End Property

    Public Shared Property Mapicons As String
        Get
            ' The default is built from MapDocuments each time it is read, so a changed
            ' MapDocuments moves the icon folder unless Mapicons itself holds a value.
            Return Read(Of String)(MapDocuments & "Icons" & System.IO.Path.DirectorySeparatorChar)
        End Get
        Set(ByVal value As String)
            Write(value)
        End Set
    End Property

    Public Shared Property NameDatabase As String
        Get
            Return Read(Of String)("")
        End Get
        Set(ByVal value As String)
            Write(value)
        End Set
    End Property

    Public Shared Property PageNotAllowed As String
        Get
            ' "about:blank" when nothing is stored.
            Return Read(Of String)("about:blank")
        End Get
        Set(ByVal value As String)
            Write(value)
        End Set
    End Property

    Public Shared Property PanelWidth As Double
        Get
            ' 250 when nothing is stored.
            Return Read(Of Double)(250)
        End Get
        Set(ByVal value As Double)
            Write(value)
        End Set
    End Property

    Public Shared Property PathSilverlightControl As String
        Get
            Return Read(Of String)("")
        End Get
        Set(ByVal value As String)
            Write(value)
        End Set
    End Property

    Public Shared Property PreOpen As Boolean
        Get
            ' The one Boolean setting here whose default is True; every other one starts as False.
            Return Read(Of Boolean)(True)
        End Get
        Set(ByVal value As Boolean)
            Write(value)
        End Set
    End Property

    Public Shared Property Pswd As String
        Get
            Return Read(Of String)("")
        End Get
        Set(ByVal value As String)
            Write(value)
        End Set
    End Property

    Public Shared Property RssAlwaysOpen As Boolean
        Get
            Return Read(Of Boolean)(False)
        End Get
        Set(ByVal value As Boolean)
            Write(value)
        End Set
    End Property

    Public Shared Property RssBrowser As Boolean
        Get
            Return Read(Of Boolean)(False)
        End Get
        Set(ByVal value As Boolean)
            Write(value)
        End Set
    End Property

    Public Shared Property RssFeedRefreshSeconds As Long
        Get
            ' 300 seconds, five minutes, when nothing is stored.
            Return Read(Of Long)(300)
        End Get
        Set(ByVal value As Long)
            Write(value)
        End Set
    End Property

    Public Shared Property RssMaxDescription As Long
        Get
            Return Read(Of Long)(500)
        End Get
        Set(ByVal value As Long)
            Write(value)
        End Set
    End Property

    Public Shared Property RssSearchWord As String
        Get
            Return Read(Of String)("")
        End Get
        Set(ByVal value As String)
            Write(value)
        End Set
    End Property

    Public Shared Property RssStopRefresh As Boolean
        Get
            Return Read(Of Boolean)(False)
        End Get
        Set(ByVal value As Boolean)
            Write(value)
        End Set
    End Property

    Public Shared Property RssfeedMaxopen As Long
        Get
            Return Read(Of Long)(5)
        End Get
        Set(ByVal value As Long)
            Write(value)
        End Set
    End Property

    Public Shared Property ScreenHeight As Double
        Get
            ' The window bounds default to 0, so a stored 0 cannot be told apart from a missing
            ' value.
            Return Read(Of Double)(0)
        End Get
        Set(ByVal value As Double)
            Write(value)
        End Set
    End Property

    Public Shared Property ScreenLeft As Double
        Get
            Return Read(Of Double)(0)
        End Get
        Set(ByVal value As Double)
            Write(value)
        End Set
    End Property

    Public Shared Property ScreenMax As Boolean
        Get
            Return Read(Of Boolean)(False)
        End Get
        Set(ByVal value As Boolean)
            Write(value)
        End Set
    End Property

    Public Shared Property ScreenTop As Double
        Get
            Return Read(Of Double)(0)
        End Get
        Set(ByVal value As Double)
            Write(value)
        End Set
    End Property

    Public Shared Property ScreenWidth As Double
        Get
            Return Read(Of Double)(0)
        End Get
        Set(ByVal value As Double)
            Write(value)
        End Set
    End Property

    Public Shared Property SearchTabUrl As String
        Get
            Return Read(Of String)("")
        End Get
        Set(ByVal value As String)
            Write(value)
        End Set
    End Property

    Public Shared Property SimpleUserSwitch As Boolean
        Get
            Return Read(Of Boolean)(False)
        End Get
        Set(ByVal value As Boolean)
            Write(value)
        End Set
    End Property

    Public Shared Property Sound As Boolean
        Get
            Return Read(Of Boolean)(False)
        End Get
        Set(ByVal value As Boolean)
            Write(value)
        End Set
    End Property

    Public Shared Property StartUp As Boolean
        Get
            Return Read(Of Boolean)(False)
        End Get
        Set(ByVal value As Boolean)
            Write(value)
        End Set
    End Property

    Public Shared Property Version As Integer
        Get
            Return Read(Of Integer)(0)
        End Get
        Set(ByVal value As Integer)
            Write(value)
        End Set
    End Property

    Public Shared Property ViewRssFeed As Boolean
        Get
            Return Read(Of Boolean)(False)
        End Get
        Set(ByVal value As Boolean)
            Write(value)
        End Set
    End Property

    Public Shared Property VisibleExtraFunctions As Boolean
        Get
            Return Read(Of Boolean)(False)
        End Get
        Set(ByVal value As Boolean)
            Write(value)
        End Set
    End Property

    Public Shared Property WelcomeMessage As String
        Get
            Return Read(Of String)("")
        End Get
        Set(ByVal value As String)
            Write(value)
        End Set
    End Property

End Class
