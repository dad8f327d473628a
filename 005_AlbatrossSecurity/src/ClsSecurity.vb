''' <summary>
''' Gates use of one of four applications behind a per-machine registration key, with a usage-count
''' trial when no key is stored. The constructor picks the application name and a one-letter prefix.
''' Both feed every stored-value name and every hash, so they must be set before any other call.
''' GetComputerID hashes the machine name with the prefix and shortens it, and the expected key is
''' that ID hashed again with the prefix, kept through SaveSetting. HandleRegistration accepts a
''' matching stored key; otherwise it raises a stored counter until it passes MaxTimeuse, and then
''' DoTheRegistration shows RegistrationForm.
''' </summary>
Public Class ClsSecurity

    Private _ShowScreen As Boolean
    Public Property ShowScreen() As Boolean
        Get
            Return _ShowScreen
        End Get
        Set(ByVal value As Boolean)
            _ShowScreen = value
        End Set
    End Property

    ''' <summary>
    ''' Trial limit for HandleRegistration, tested as Counter &gt; MaxTimeuse: starting from 0, the
    ''' calls that read 0 through 75 are allowed and the one reading 76 goes to registration, so 76
    ''' calls pass.
    ''' </summary>
    Public MaxTimeuse As Integer = 75

    Public Enum EnumApplicationType
        Snippets = 1
        SmartSnippets = 2
        CodeGeneration = 3
        MicroSoftAccess = 4
    End Enum

    ''' <summary>
    ''' ANSI kernel32 calls behind GetINIString and WriteINIString, which keep an ini copy of values
    ''' beside the GetSetting/SaveSetting store.
    ''' </summary>
    Declare Function OSGetPrivateProfileString Lib "kernel32" Alias "GetPrivateProfileStringA" (ByVal AppName As String, ByVal KeyName As String, ByVal keydefault As String, ByVal ReturnString As String, ByVal NumBytes As Integer, ByVal Filename As String) As Integer

    Declare Function GetComputerName Lib "kernel32" Alias "GetComputerNameA" (ByVal lpBuffer As String, ByVal nSize As Long) As Long

    Declare Function OSWritePrivateProfileString Lib "kernel32" Alias "WritePrivateProfileStringA" (ByVal AppName As String, ByVal KeyName As String, ByVal keydefault As String, ByVal Filename As String) As Integer

    ''' <summary>
    ''' ApplicationType should be one of the four enum values; any other value leaves Application
    ''' and ApplicationPrefix as Nothing, and that then flows into every key name and hash.
    ''' </summary>
    Public Sub New(ByVal ApplicationType As EnumApplicationType, ByVal ShowScreen As Boolean)

        _ShowScreen = ShowScreen

        Select Case ApplicationType
            Case EnumApplicationType.Snippets : Application = "Snippets" : ApplicationPrefix = "A"
            Case EnumApplicationType.SmartSnippets : Application = "SmartSnippets" : ApplicationPrefix = "B"
            Case EnumApplicationType.CodeGeneration : Application = "CodeGeneration" : ApplicationPrefix = "C"
            Case EnumApplicationType.MicroSoftAccess : Application = "MicroSoftAccess" : ApplicationPrefix = "D"
        End Select

    End Sub

    ''' <summary>
    ''' Performs the same check as the start of HandleRegistration but with no trial counting and no
    ''' dialog: true only when a key is stored and it equals the hash of this machine's ID.
    ''' </summary>
    Public Function CheckIFRegisteredVersion() As Boolean

        If IsRegistered() AndAlso IsRegistrationOK() Then
            Return True
        End If

        Return False
    End Function

    ''' <summary>
    ''' A stored matching key wins at once; a stored but wrong key goes straight to the dialog
    ''' without touching the trial; only when no key is stored does the trial run.
    ''' </summary>
    Public Function HandleRegistration() As Boolean
        If IsRegistered() Then
            If IsRegistrationOK() Then
                Return True

            Else

                Return DoTheRegistration()

            End If
        End If

        ' Assigning False here means the counter-based trial below is the branch that runs,
        ' whatever the property held before.
        IsDateRegistration = False

        If IsDateRegistration Then
            ' In the date trial the first call, with the counter still 0, stamps today's date into
            ' both stores; calls are refused once those copies differ or more than 30 days have
            ' passed.
            If Counter = 0 Then
                AddCurrentDate()
            End If

            If IsEqualNumbersDate() Then
                If Today.Subtract(StartDate).Days > 30 Then
                    Return DoTheRegistration()
                Else
                    AddOne()
                    Return True
                End If

            Else
                Return DoTheRegistration()
            End If

        ElseIf IsEqualNumbers() Then
            ' Each allowed call raises the stored count by one through AddOne, so the limit counts
            ' calls to this method, not elapsed time.
            If Counter > MaxTimeuse Then
                Return DoTheRegistration()
            Else
                AddOne()
                Return True
            End If
        Else

            Return DoTheRegistration()

        End If
    End Function

    ''' <summary>
    ''' Fills the form with this machine's ID and any key already stored; when ShowScreen is False
    ''' it returns False without showing anything.
    ''' </summary>
    Public Function DoTheRegistration() As Boolean
        Dim br As New Albatross.Security.RegistrationForm
        br.Prepare(GetComputerID(), Me.GetRegister(Application, Section, RegisterKey, ""), Me.ApplicationPrefix)
        If ShowScreen Then

            DoTheRegistration = False
            If br.ShowDialog = System.Windows.Forms.DialogResult.OK Then
                ' The value saved is the freshly computed hash of the machine ID, not the typed
                ' text, so a later IsRegistrationOK compares equal.
                WriteRegister(Application, Section, RegisterKey, algoritme.SecureHashAlgorithm(GetComputerID, ApplicationPrefix))
                DoTheRegistration = True
            Else
                DoTheRegistration = False
            End If


        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Copies the current counter from the settings store into the ini file under the same section
    ''' and key name.
    ''' </summary>
    Public Sub sync()
        WriteINIString(Section, Key, Counter.ToString)
    End Sub

    Public Sub AddCurrentDate()
        Dim c As Long = Counter
        ' Today is turned into text with the current culture, and StartDate parses it back with
        ' Convert.ToDateTime, so both sides depend on the same culture settings.
        WriteRegister(Application, Section, KeyDate, Today)

        WriteINIString(Section, KeyDate, Today)
    End Sub
    Public Sub AddOne()
        Dim c As Long = Counter
        ' Read-modify-write of the counter: a missing value reads as 0, so the first call stores
        ' 1, and a stored 4 becomes 5.
        WriteRegister(Application, Section, Key, (c + 1).ToString)
    End Sub

    Public Function IsRegistrationOK() As Boolean
        ' The expected key is hashed twice: the machine name is hashed with the prefix to give the
        ' ID, and the ID is hashed again with the same prefix.
        If GetRegister(Application, Section, RegisterKey, "") = algoritme.SecureHashAlgorithm(GetComputerID, ApplicationPrefix) Then
            Return True
        Else
            Return False
        End If

    End Function

    Public Function IsRegistered() As Boolean
        ' Only presence is tested; any non-empty stored text counts as registered, and whether it
        ' is correct is left to IsRegistrationOK.
        If GetRegister(Application, Section, RegisterKey, "") = "" Then
            Return False
        Else
            Return True
        End If
    End Function

    Public Function IsEqualNumbers() As Boolean
        ' Returns True, so in HandleRegistration the counter limit alone decides the non-date
        ' trial.
        Return True
    End Function

    Public Function IsEqualNumbersDate() As Boolean
        Dim y As String = GetRegister(Application, Section, KeyDate, "")
        Dim x As String = GetINIString(Section, KeyDate, "")

        ' Leading and trailing spaces are ignored, and a value missing from both stores reads the
        ' same on each side, so it counts as equal.
        If Trim(y) <> Trim(x) Then
            Return False
        Else
            Return True
        End If
    End Function

    Private _RegisterKey As String
    Public Property RegisterKey() As String
        Get
            ' The getter returns a fixed name whatever the setter stored, so assigning this
            ' property does not move where the key is kept.
            Return "Registration"
        End Get
        Set(ByVal value As String)
            _RegisterKey = value
        End Set
    End Property

    Private _IsDateRegistration As Boolean
    Public Property IsDateRegistration() As Boolean
        Get
            Return _IsDateRegistration
        End Get
        Set(ByVal value As Boolean)
            _IsDateRegistration = value
        End Set
    End Property

    Private _KeyDate As String
    Public Property KeyDate() As String
        Get
            ' Built from Application, e.g. "DateSnippets" for the Snippets type; assigning the
            ' property does not change this result.
            Return "Date" & Application
        End Get
        Set(ByVal value As String)
            _Key = value
        End Set
    End Property


    Private _Key As String
    Public Property Key() As String
        Get
            ' Built from Application, e.g. "PointerSnippets" for the Snippets type.
            Return "Pointer" & Application
        End Get
        Set(ByVal value As String)
            _Key = value
        End Set
    End Property


    Private _Section As String
    Public Property Section() As String
        Get
            ' The section name is fixed; assigned values are not returned.
            Return "System"
        End Get
        Set(ByVal value As String)
            _Section = value
        End Set
    End Property

    Private _Application As String
    Public Property Application() As String
        Get

            Return _Application
        End Get
        Set(ByVal value As String)
            _Application = value
        End Set
    End Property

    Private _ApplicationPrefix As String
    Public Property ApplicationPrefix() As String
        Get
            Return _ApplicationPrefix
        End Get
        Set(ByVal value As String)
            _ApplicationPrefix = value
        End Set
    End Property

    Private _StartDate As Date
    Public Property StartDate() As Date
        Get
            Dim s As String = GetRegister(Application, Section, KeyDate, "")
            ' Throws when no date has been stored yet or the text does not parse in the current
            ' culture.
            Return Convert.ToDateTime(s)
        End Get
        Set(ByVal value As Date)
            _StartDate = value
        End Set
    End Property


    Private _Counter As Long
    Public Property Counter() As Long
        Get
            Dim s As String = GetRegister(Application, Section, Key, "0")
            ' A missing counter falls back to "0"; CLng throws if the stored text is not numeric.
            Return CLng(s)
        End Get
        Set(ByVal value As Long)
            _Counter = value
        End Set
    End Property


    Public Function GetRegister(ByVal AppName As String, ByVal section As String, ByVal key As String, ByVal DefaultValue As String) As String
        ' Wraps GetSetting, which reads the per-user VB and VBA Program Settings area of the
        ' registry and returns DefaultValue when the key is absent.
        GetRegister = GetSetting(AppName, section, key, DefaultValue)
    End Function

    'Function to write a register
    Public Function WriteRegister(ByVal AppName As String, ByVal section As String, ByVal key As String, ByVal Value As String) As Boolean
        SaveSetting(AppName, section, key, Value)
    End Function


    'Function to get a string from an INI file
    Public Function GetINIString(ByVal section As String, ByVal key As String, ByVal DefaultValue As String, Optional ByVal StrFile As String = "") As String
        Dim NumChars As Integer
        Dim result As String
        ' An empty StrFile selects ap.ini under options.MapDocuments, joined by plain
        ' concatenation, so the path is right only if that value ends with a separator.
        If StrFile = "" Then
            StrFile = "ap.ini"
            StrFile = options.MapDocuments & StrFile
        End If

        ' The 2048-space buffer caps a read value at 2047 characters; the API returns how many it
        ' copied, and Mid keeps exactly that many.
        Dim Buff As String = StrDup(2048, " ")
        NumChars = OSGetPrivateProfileString(section, key, DefaultValue, Buff, Len(Buff), StrFile)
        result = Mid(Buff, 1, NumChars)
        Return result
    End Function

    'Function to write a String to an INI
    Public Function WriteINIString(ByVal section As String, ByVal key As String, ByVal Value As String, Optional ByVal StrFile As String = "") As Boolean
        Dim result As Integer
        ' Same default file as GetINIString, so reads and writes meet in one ini file.
        If StrFile = "" Then
            StrFile = "ap.ini"
            StrFile = options.MapDocuments & StrFile
        End If

        result = OSWritePrivateProfileString(section, key, Value, StrFile)
    End Function




    Public Function GetComputerID() As String
        Dim p As String = Me.GetComputerName()

        Dim s As String = algoritme.SecureHashAlgorithm(p, ApplicationPrefix)
        ' A hash longer than 10 characters is cut to its first 6 and last 4, e.g. a 40-character
        ' hash gives a 10-character ID; shorter hashes pass through whole.
        If Len(s) > 10 Then
            s = Left(s, 6) & Right(s, 4)
        End If
        Return s
    End Function

    Public Function GetComputerName() As String
        ' Uses the .NET machine name rather than the kernel32 GetComputerName declaration above.
        Return My.Computer.Name
    End Function

End Class
