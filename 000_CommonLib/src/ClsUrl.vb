Namespace CommonLib

    ''' <summary>
    ''' One web address taken apart, and the site's icon. For "http://www.google.com/search?q=a":
    ''' DomainName "http://www.google.com", DomainNameNaked "GOOGLE" (the host in capitals without
    ''' "www." and without its last part), DomainNameNakedLast "GOOGLE" (the last part of that) and
    ''' NameNaked "google.com/search?q=a" (the address without its scheme and "www."). An address
    ''' without a scheme counts as http. Map is the folder the icons are kept in.
    ''' </summary>
    Public Class ClsUrl

        Private Url As String
        Private Map As String
        Private Scheme As String
        Private Rest As String
        Private Host As String
        Private IconBytes As Byte()

        ''' <summary>
        ''' The address of the icon the page names in its head, relative or absolute; empty for the
        ''' site's /favicon.ico.
        ''' </summary>
        Public Property IconLocation As String = ""

        ''' <summary>
        ''' True once getFavIcon has fetched an image.
        ''' </summary>
        Public Property FavoriteIconExist As Boolean

        Public Sub New(ByVal Url As String, ByVal Map As String)
            Me.Url = Trim(Url)
            Me.Map = Map
            Dim Pos As Integer = InStr(Me.Url, "://")
            If Pos > 0 Then
                Scheme = Left(Me.Url, Pos - 1)
                Rest = Mid(Me.Url, Pos + 3)
            Else
                Scheme = "http"
                Rest = Me.Url
            End If
            Host = Rest
            Dim HostEnd As Integer = Host.IndexOfAny("/\?#".ToCharArray)
            If HostEnd >= 0 Then Host = Host.Substring(0, HostEnd)
        End Sub

        Public ReadOnly Property DomainName As String
            Get
                Return Scheme & "://" & Host
            End Get
        End Property

        Public ReadOnly Property DomainNameNaked As String
            Get
                Dim Naked As String = Host.ToUpper
                If Naked.StartsWith("WWW.") Then Naked = Mid(Naked, 5)
                Dim LastDot As Integer = InStrRev(Naked, ".")
                If LastDot > 0 Then Naked = Left(Naked, LastDot - 1)
                Return Naked
            End Get
        End Property

        Public ReadOnly Property DomainNameNakedLast As String
            Get
                Dim Naked As String = DomainNameNaked
                Return Mid(Naked, InStrRev(Naked, ".") + 1)
            End Get
        End Property

        Public ReadOnly Property NameNaked As String
            Get
                Dim Name As String = Rest
                If Name.ToUpper.StartsWith("WWW.") Then Name = Mid(Name, 5)
                If Name.EndsWith("/") Then Name = Left(Name, Len(Name) - 1)
                Return Name
            End Get
        End Property

        ''' <summary>
        ''' True for a web address: http, https or ftp, or one starting with "www.".
        ''' </summary>
        Public ReadOnly Property isURl As Boolean
            Get
                Dim Upper As String = Url.ToUpper
                Return Upper.StartsWith("HTTP://") Or Upper.StartsWith("HTTPS://") Or Upper.StartsWith("FTP://") Or Upper.StartsWith("WWW.")
            End Get
        End Property

        ''' <summary>
        ''' Where getFavIcon keeps the site's icon: in Map, named after DomainName without ".",
        ''' "/", ":" and "www" ("http://www.google.com" gives "httpgooglecom.jpg").
        ''' </summary>
        Public ReadOnly Property fileNameSave As String
            Get
                Return Map & DomainName.Replace(".", "").Replace("/", "").Replace(":", "").Replace("www", "") & ".jpg"
            End Get
        End Property

        ''' <summary>
        ''' Downloads the site's icon (IconLocation, or /favicon.ico of the site) and, when it is an
        ''' image, stores it as fileNameSave and sets FavoriteIconExist. Runs on a worker thread.
        ''' </summary>
        Public Sub getFavIcon()
            Dim Base As Uri = Nothing
            If Not Uri.TryCreate(Url, UriKind.Absolute, Base) Then Base = New Uri(DomainName & "/")
            Dim IconUrl As Uri
            If IconLocation <> "" Then
                IconUrl = New Uri(Base, IconLocation)
            Else
                IconUrl = New Uri(New Uri(DomainName & "/"), "/favicon.ico")
            End If
            Dim Bytes As Byte()
            Using Client As New Net.WebClient
                Bytes = Client.DownloadData(IconUrl)
            End Using
            If Not IsImage(Bytes) Then Exit Sub
            IconBytes = Bytes
            IO.File.WriteAllBytes(fileNameSave, IconBytes)
            FavoriteIconExist = True
        End Sub

        ''' <summary>
        ''' Icon, PNG, GIF, JPEG or bitmap, by the first bytes: a site without an icon often sends
        ''' an HTML page instead.
        ''' </summary>
        Private Shared Function IsImage(ByVal Bytes As Byte()) As Boolean
            If Bytes Is Nothing OrElse Bytes.Length < 4 Then Return False
            If Bytes(0) = 0 AndAlso Bytes(1) = 0 AndAlso Bytes(2) = 1 AndAlso Bytes(3) = 0 Then Return True
            If Bytes(0) = &H89 AndAlso Bytes(1) = &H50 AndAlso Bytes(2) = &H4E AndAlso Bytes(3) = &H47 Then Return True
            If Bytes(0) = &H47 AndAlso Bytes(1) = &H49 AndAlso Bytes(2) = &H46 Then Return True
            If Bytes(0) = &HFF AndAlso Bytes(1) = &HD8 Then Return True
            If Bytes(0) = &H42 AndAlso Bytes(1) = &H4D Then Return True
            Return False
        End Function

        ''' <summary>
        ''' The icon getFavIcon fetched, for the thread that shows it.
        ''' </summary>
        Public ReadOnly Property FavoriteIconImage As System.Windows.Media.Imaging.BitmapImage
            Get
                Dim Image As New System.Windows.Media.Imaging.BitmapImage
                Image.BeginInit()
                Image.CacheOption = System.Windows.Media.Imaging.BitmapCacheOption.OnLoad
                Image.StreamSource = New IO.MemoryStream(IconBytes)
                Image.EndInit()
                Return Image
            End Get
        End Property

        ''' <summary>
        ''' Stores the icon getFavIcon fetched as FileName too.
        ''' </summary>
        Public Sub save(ByVal FileName As String)
            IO.File.WriteAllBytes(FileName, IconBytes)
        End Sub

    End Class

End Namespace
