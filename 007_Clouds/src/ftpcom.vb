''' <summary>
''' Writes the files of a cloud website into options.CloudsMap and uploads them. The favourites
''' XML (FileNameXML) lists the group's favourites; the HTML page (FileNameHtml) hosts the
''' Silverlight package options.PathSilverlightControl, which is copied beside it; the overview
''' page ("Overview" &amp; FileNameHtml) links every favourite of the XML.
''' </summary>
Public Class ftpcom
    ''' <summary>
    ''' The upload window, owner of the error messages. It is created before the window's
    ''' controls exist, so nothing here touches them.
    ''' </summary>
    Private Owner As Object

    Public Website As Crm.ClsWebsite
    Public NameCloudWebiste As String
    Public FileNameHtml As String
    Public FileNameXML As String
    Public GroupID As Guid
    Public FtpServer As String
    Public Password As String
    Public UserName As String

    Public Sub New(ByVal Window As Object)
        Owner = Window
    End Sub

    ''' <summary>
    ''' The path of a website file in the chosen folder.
    ''' </summary>
    Private Function LocalFile(ByVal Name As String) As String
        Return CommonLib.CommonFunctions.plusbar(options.CloudsMap) & Name
    End Function

    Private Sub ShowError(ByVal Title As String, ByVal ex As Exception)
        NorviTia.clsMessageBox.MessageBoxOK(Title & ": " & ex.Message, "Upload", Owner)
    End Sub

    ''' <summary>
    ''' Writes FileNameXML: the site's settings as attributes of the root, then one favorite
    ''' element (name, url, description) per favourite of GroupID. ContactID and ContactName
    ''' belong to the contact upload types; favourites jobs pass 0 and "" and they are not read.
    ''' </summary>
    Public Sub CreateFavoritesOnline(ByVal Type As UploadType, ByVal XmlUrl As String, ByVal ContactID As Integer, ByVal WidthMenu As String, ByVal ContactName As String, ByVal PassWord As String, ByVal WebsiteUrl As String)
        Try
            Dim settings As Xml.XmlWriterSettings = New Xml.XmlWriterSettings()
            settings.Indent = True
            Using writer As Xml.XmlWriter = Xml.XmlWriter.Create(LocalFile(FileNameXML), settings)
                writer.WriteStartElement("favorites")
                writer.WriteAttributeString("title", NameCloudWebiste)
                writer.WriteAttributeString("xml", XmlUrl)
                writer.WriteAttributeString("website", WebsiteUrl)
                writer.WriteAttributeString("widthmenu", WidthMenu)
                writer.WriteAttributeString("password", PassWord)
                If Type = UploadType.favorites Then
                    Dim favor As New Crm.ClsFavorites
                    Dim Resultfavor As DataView = favor.GetListFavorites("Groups.GroupID = {guid {" & GroupID.ToString & "}}")
                    For i As Integer = 0 To Resultfavor.Count - 1
                        writer.WriteStartElement("favorite")
                        writer.WriteElementString("name", Convert.ToString(Resultfavor(i)("Name")))
                        writer.WriteElementString("url", Convert.ToString(Resultfavor(i)("Url")))
                        writer.WriteElementString("description", Convert.ToString(Resultfavor(i)("Description")))
                        writer.WriteEndElement()
                    Next
                End If
                writer.WriteEndElement()
            End Using
        Catch ex As Exception
            ShowError("Error creating " & FileNameXML, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Copies the Silverlight package into the folder under its own file name. A relative
    ''' options.PathSilverlightControl is taken from the program's folder.
    ''' </summary>
    Public Sub CopyWebsiteFiles()
        Try
            Dim Package As String = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, options.PathSilverlightControl)
            IO.File.Copy(Package, LocalFile(IO.Path.GetFileName(Package)), True)
        Catch ex As Exception
            ShowError("Error copying " & options.PathSilverlightControl, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Writes FileNameHtml: a page that fills the window with the Silverlight package and hands it
    ''' the favourites XML address, the start page, the menu width and the title as initParams.
    ''' </summary>
    Public Sub TransformHTMLFile(ByVal XmlUrl As String, ByVal StartPage As String, ByVal WidthMenu As String, ByVal Title As String)
        Try
            Dim InitParams As String = "xml=" & XmlUrl & ",startpage=" & StartPage & ",widthmenu=" & WidthMenu & ",title=" & Title
            Dim Html As New Text.StringBuilder
            Html.AppendLine("<html>")
            Html.AppendLine("<head><title>" & Net.WebUtility.HtmlEncode(Title) & "</title></head>")
            Html.AppendLine("<body style=""margin:0"">")
            Html.AppendLine("<object data=""data:application/x-silverlight-2,"" type=""application/x-silverlight-2"" width=""100%"" height=""100%"">")
            Html.AppendLine("<param name=""source"" value=""" & Net.WebUtility.HtmlEncode(IO.Path.GetFileName(options.PathSilverlightControl)) & """/>")
            Html.AppendLine("<param name=""initParams"" value=""" & Net.WebUtility.HtmlEncode(InitParams) & """/>")
            Html.AppendLine("</object>")
            Html.AppendLine("</body>")
            Html.AppendLine("</html>")
            IO.File.WriteAllText(LocalFile(FileNameHtml), Html.ToString)
        Catch ex As Exception
            ShowError("Error creating " & FileNameHtml, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Writes "Overview" &amp; FileNameHtml: a plain page with the title and a link to every
    ''' favourite in the XML that CreateFavoritesOnline wrote.
    ''' </summary>
    Public Sub TransformHTMLFileOverview(ByVal Title As String)
        Try
            Dim Favorites As New Xml.XmlDocument
            Favorites.Load(LocalFile(FileNameXML))
            Dim Html As New Text.StringBuilder
            Html.AppendLine("<html>")
            Html.AppendLine("<head><title>" & Net.WebUtility.HtmlEncode(Title) & "</title></head>")
            Html.AppendLine("<body>")
            Html.AppendLine("<h1>" & Net.WebUtility.HtmlEncode(Title) & "</h1>")
            Html.AppendLine("<ul>")
            For Each Favorite As Xml.XmlNode In Favorites.SelectNodes("/favorites/favorite")
                Html.AppendLine("<li><a href=""" & Net.WebUtility.HtmlEncode(Favorite("url").InnerText) & """>" & Net.WebUtility.HtmlEncode(Favorite("name").InnerText) & "</a> " & Net.WebUtility.HtmlEncode(Favorite("description").InnerText) & "</li>")
            Next
            Html.AppendLine("</ul>")
            Html.AppendLine("</body>")
            Html.AppendLine("</html>")
            IO.File.WriteAllText(LocalFile("Overview" & FileNameHtml), Html.ToString)
        Catch ex As Exception
            ShowError("Error creating Overview" & FileNameHtml, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Uploads FileNameXML and, with WithWebsite, the HTML page, the overview page and the
    ''' package, each under its own name, to FtpServer, or to options.CloudUrl with ToCloudUrl.
    ''' ShowProgress shows the upload dialog. A failure is shown and gives False.
    ''' </summary>
    Public Function SendFile(ByVal ToCloudUrl As Boolean, ByVal ShowProgress As Boolean, ByVal WithWebsite As Boolean) As Boolean
        Dim Server As String = FtpServer
        If ToCloudUrl Then
            Server = options.CloudUrl
        End If
        Try
            Dim Files As New List(Of String)
            Files.Add(FileNameXML)
            If WithWebsite Then
                Files.Add(FileNameHtml)
                Files.Add("Overview" & FileNameHtml)
                Files.Add(IO.Path.GetFileName(options.PathSilverlightControl))
            End If
            For Each Name As String In Files
                My.Computer.Network.UploadFile(LocalFile(Name), CommonLib.CommonFunctions.plusbarWeb(Server) & Name, UserName, Password, ShowProgress, 1000000000)
            Next
            Return True
        Catch ex As Exception
            ShowError("Error uploading to " & Server, ex)
            Return False
        End Try
    End Function
End Class
