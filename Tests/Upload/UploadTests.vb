Imports System.IO
Imports Clouds
Imports Xunit

''' <summary>
''' The files an upload job writes into options.CloudsMap and sends to the server. Each test works
''' in its own folder, with a file:// address standing in for the FTP server.
''' </summary>
Public Class UploadTests
    Implements IDisposable

    ''' <summary>
    ''' xUnit builds a new instance for each test, so each test gets its own GUID-named temp folder,
    ''' and tests cannot see each other's files.
    ''' </summary>
    Private ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "upload" & Guid.NewGuid.ToString("N"))
    ''' <summary>
    ''' The trailing separator lets file paths be built by plain concatenation, as in Map &amp;
    ''' Name, both here and wherever options.CloudsMap is used the same way.
    ''' </summary>
    Private ReadOnly Map As String = Path.Combine(Folder, "map") & Path.DirectorySeparatorChar
    Private ReadOnly Server As String = Path.Combine(Folder, "server")
    Private ReadOnly Ftp As New ftpcom(Nothing)

    Public Sub New()
        Directory.CreateDirectory(Map)
        Directory.CreateDirectory(Server)
        File.WriteAllText(Path.Combine(Folder, "RssFeed.xap"), "package")
        ' options is set again in every constructor, so each test points these values at its own
        ' folder rather than a previous test's.
        options.CloudsMap = Map
        options.PathSilverlightControl = Path.Combine(Folder, "RssFeed.xap")
        Ftp.FileNameHtml = "WorldNews.HTML"
        Ftp.FileNameXML = "WorldNews.xml"
        Ftp.FtpServer = New Uri(Server).AbsoluteUri
        Ftp.UserName = ""
        Ftp.Password = ""
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' A recursive delete also removes the map, server and cloud folders and the package
        ' created inside Folder.
        Directory.Delete(Folder, True)
    End Sub

    Private Sub WriteLocal(ByVal ParamArray Names() As String)
        For Each Name As String In Names
            ' Each file holds its own name as content, so a test can tell which local file ended
            ' up on the server.
            File.WriteAllText(Map & Name, Name)
        Next
    End Sub

    Private Function Sent() As String()
        ' Names are sorted so assertions can compare against a fixed array whatever order GetFiles
        ' returns.
        Return Directory.GetFiles(Server).Select(Function(f) Path.GetFileName(f)).OrderBy(Function(f) f).ToArray
    End Function

    <Fact>
    Public Sub HtmlPageHostsThePackageWithTheSiteValues()
        Ftp.TransformHTMLFile("http://site.example/news/WorldNews.xml", "http://start.example/", "350", "World & News")

        Dim Page As String = File.ReadAllText(Map & "WorldNews.HTML")
        Assert.Contains("<param name=""source"" value=""RssFeed.xap""/>", Page)
        ' The four site values are joined as comma-separated key=value pairs, and the ampersand in
        ' the title comes out escaped as &amp; inside the attribute.
        Assert.Contains("value=""xml=http://site.example/news/WorldNews.xml,startpage=http://start.example/,widthmenu=350,title=World &amp; News""", Page)
        Assert.Contains("<title>World &amp; News</title>", Page)
    End Sub

    <Fact>
    Public Sub OverviewLinksEveryFavoriteOfTheXml()
        File.WriteAllText(Map & "WorldNews.xml",
            "<favorites title=""World News""><favorite><name>One</name><url>http://one.example/</url><description>first</description></favorite>" &
            "<favorite><name>Two</name><url>http://two.example/?a=1&amp;b=2</url><description></description></favorite></favorites>")

        Ftp.TransformHTMLFileOverview("World News")

        Dim Page As String = File.ReadAllText(Map & "OverviewWorldNews.HTML")
        Assert.Contains("<li><a href=""http://one.example/"">One</a> first</li>", Page)
        ' The escaped ampersand in the XML url stays escaped in the href, and an empty description
        ' still leaves the space after the link.
        Assert.Contains("<li><a href=""http://two.example/?a=1&amp;b=2"">Two</a> </li>", Page)
        Assert.Contains("<h1>World News</h1>", Page)
    End Sub

    <Fact>
    Public Sub PackageIsCopiedIntoTheMapUnderItsName()
        Ftp.CopyWebsiteFiles()

        Assert.Equal("package", File.ReadAllText(Map & "RssFeed.xap"))
    End Sub

    <Fact>
    Public Sub XmlUploadSendsOnlyTheXml()
        WriteLocal("WorldNews.xml", "WorldNews.HTML", "OverviewWorldNews.HTML", "RssFeed.xap")

        ' With all three flags False, only the XML is sent, even though pages and package sit in
        ' the map beside it.
        Assert.True(Ftp.SendFile(False, False, False))

        Assert.Equal({"WorldNews.xml"}, Sent)
    End Sub

    <Fact>
    Public Sub WebsiteUploadSendsXmlPagesAndPackage()
        WriteLocal("WorldNews.xml", "WorldNews.HTML", "OverviewWorldNews.HTML", "RssFeed.xap")

        Assert.True(Ftp.SendFile(False, False, True))

        Assert.Equal({"OverviewWorldNews.HTML", "RssFeed.xap", "WorldNews.HTML", "WorldNews.xml"}, Sent)
        ' The server copy still holds the text WriteLocal gave it, so it is the map's file that
        ' was sent.
        Assert.Equal("OverviewWorldNews.HTML", File.ReadAllText(Path.Combine(Server, "OverviewWorldNews.HTML")))
    End Sub

    <Fact>
    Public Sub CloudServerTakesTheCloudUrlInsteadOfTheFtpServer()
        WriteLocal("WorldNews.xml")
        Dim Cloud As String = Path.Combine(Folder, "cloud")
        Directory.CreateDirectory(Cloud)
        ' With the first flag True, files go to options.CloudUrl, and the FtpServer folder is
        ' expected to stay empty.
        options.CloudUrl = New Uri(Cloud).AbsoluteUri

        Assert.True(Ftp.SendFile(True, False, False))

        Assert.Empty(Sent)
        Assert.True(File.Exists(Path.Combine(Cloud, "WorldNews.xml")))
    End Sub
End Class
