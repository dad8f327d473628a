''' <summary>
''' The program's start: Clouds.exe ["database"] [/ED]. The database is an Access file (.alb), a
''' connection string, or with /ED an encrypted value, as startnewsession and scripting.DataBase
''' start a new session; without one the default connection of the connections database opens.
''' </summary>
Module Start

    <STAThread()>
    Public Sub Main()
        ' The window's style and language converter are resources it takes at creation.
        Dim App As New Application
        App.ShutdownMode = ShutdownMode.OnMainWindowClose
        App.Resources.Add("MdiWindow", New Style(GetType(Window)))
        App.Resources.Add("CnvLocalizeTag", New CnvLocalizeTag)

        Dim Win As New Main
        Win.Subnew()
        Win.CreateMapsIfNotExist(CommonLib.CommonFunctions.plusbar(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments)), "Clouds")

        Dim Encrypted As Boolean
        Dim Database As String = StartDatabase(Command(), Encrypted)
        If Database <> "" Then
            options.Database = Database
            options.Encryption = Encrypted
        Else
            Win.LoadConnectionTable()
            Win.SetDefaultDatabase()
        End If

        ' The licence check runs before the log on, which applies its limited mode to the user.
        Win.DoRegistriation(False)
        Win.setDatabase(True, "")
        ' The settings of the open database give the window its place, size and border.
        Win.RestoreWidhtandheight()
        Win.SetScreen()

        options.StartUp = True
        App.Run(Win)
    End Sub

    ''' <summary>
    ''' The database the command line names, "" when it names none. Encrypted tells whether /ED
    ''' follows it. The database may stand in quotes (scripting.DataBase quotes it) or bare, spaces
    ''' and all (startnewsession passes it as it is).
    ''' </summary>
    Public Function StartDatabase(ByVal CommandLine As String, ByRef Encrypted As Boolean) As String
        Dim Database As String = Trim(CommandLine)
        Encrypted = False
        If Database.Equals("/ED", StringComparison.OrdinalIgnoreCase) OrElse Database.EndsWith(" /ED", StringComparison.OrdinalIgnoreCase) Then
            Encrypted = True
            Database = Trim(Left(Database, Database.Length - 3))
        End If
        If Database.Length >= 2 AndAlso Database.StartsWith("""") AndAlso Database.EndsWith("""") Then
            Database = Unquote(Mid(Database, 2, Database.Length - 2))
        End If
        Return Database
    End Function

    ''' <summary>
    ''' Undoes the quoting of a command-line argument: backslashes before a quote were doubled and the
    ''' quote escaped, as were the backslashes at the end.
    ''' </summary>
    Private Function Unquote(ByVal Text As String) As String
        Dim Result As New System.Text.StringBuilder
        Dim Backslashes As Integer = 0
        For Each c As Char In Text
            If c = "\"c Then
                Backslashes += 1
            ElseIf c = """"c Then
                Result.Append("\"c, Backslashes \ 2)
                Result.Append(c)
                Backslashes = 0
            Else
                Result.Append("\"c, Backslashes)
                Result.Append(c)
                Backslashes = 0
            End If
        Next
        Result.Append("\"c, Backslashes \ 2)
        Return Result.ToString
    End Function

End Module
