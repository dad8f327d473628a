' Drives a window where the user picks a cloud job type and then builds, and optionally uploads,
' the cloud website or its XML through an ftpcom object. The constructor runs Init, which fills
' defaults into the shared options object and checks the option button for the job type saved last
' time. OK copies the folder text into options and calls doAction. doAction turns the checked
' button into TypeJob, asks for confirmation, and saves TypeJob. It then copies Website fields and
' FTP settings into Ftp, creates the favorites online, and rewrites HTML for website jobs. For
' upload jobs it sends the files, and uploadok records the outcome before the window may close.
Imports CommonLib
Imports System.Windows
Imports System.Windows.Documents
Imports Crm
Imports NorviTia


''' <summary>
''' These values are stored in options.CloudType and read back by Init; Init checks a button only
''' for the first four and sends any other value to the local website choice.
''' </summary>
Public Enum EnumTypeJob
    Xmlfile = 1
    Website = 2
    XmlfileAndUpload = 3
    WebsiteAndUpload = 4
    AlbatrossServer = 5
End Enum
Public Enum JobToDo
    favorites = 1
    ContactPerson = 2
    AllContacts = 3
End Enum
Public Enum UploadType
    favorites = 1
    ContactPerson = 2
    AllContacts = 3
End Enum
Public Class upload2
    Private StepCurrent As Integer
    Private _TypeJob As EnumTypeJob
    Private _UploadType As UploadType = UploadType.favorites
    ''' <summary>
    ''' Created with this window as its argument when the instance is built; doAction sets its
    ''' properties again before each use.
    ''' </summary>
    Public Ftp As New ftpcom(Me)
    Dim Startup As Boolean = True
    Public Property TypeJob() As EnumTypeJob
        Get
            Return _TypeJob

        End Get
        Set(ByVal value As EnumTypeJob)
            _TypeJob = value
        End Set
    End Property
    Public Sub setView(ByVal view As Integer)

    End Sub

    Public Property Uploadtype() As UploadType
        Get

            Return _UploadType
        End Get
        Set(ByVal value As UploadType)
            Select Case value
                Case Clouds.UploadType.favorites
                Case Clouds.UploadType.ContactPerson
                Case Clouds.UploadType.AllContacts

            End Select

            _UploadType = value

        End Set
    End Property

    ''' <summary>
    ''' InitializeComponent must run before Init, because Init writes into TxtCloudsMap and the
    ''' option buttons.
    ''' </summary>
    Public Sub New()

        ' Deze aanroep is vereist voor de ontwerper.
        InitializeComponent()
        Startup = False
        ' Voeg eventuele initialisaties toe na de aanroep InitializeComponent()
        Init()



    End Sub
    Dim objTxt As New TxtClass
    ''' <summary>
    ''' After doAction, local jobs end with False, while upload jobs end with True only when the
    ''' user answers OK to the final question.
    ''' </summary>
    Public uploadok As Boolean

    Public Sub settitle()
        txtTitleWebsiste.Text = Website.Title
    End Sub

    Private WithEvents TestWorker As System.ComponentModel.BackgroundWorker

    ''' <summary>
    ''' An empty CloudsMap falls back to MapDocuments and is written back to options; either way,
    ''' TxtCloudsMap shows the folder in use.
    ''' </summary>
    Public Sub Init()
        If options.PathSilverlightControl = "" Then
            options.PathSilverlightControl = "RssFeed.xap"
        End If

        If options.CloudsMap = "" Then
            options.CloudsMap = options.MapDocuments
            TxtCloudsMap.Text = options.CloudsMap
        Else
            TxtCloudsMap.Text = options.CloudsMap
        End If

        If options.CloudsHTMLFileName = "" Then
        End If
        If options.CloudsXMLFileName = "" Then
        End If


        ' Case Else also covers AlbatrossServer and an unset value of 0, so both open with the
        ' local website option checked.
        Select Case options.CloudType
            Case Is = EnumTypeJob.Xmlfile
                OptXMLLocal.IsChecked = True
            Case Is = EnumTypeJob.Website
                OptWebisteLocal.IsChecked = True
            Case Is = EnumTypeJob.XmlfileAndUpload
                OptXMLLocalAndUpload.IsChecked = True
            Case Is = EnumTypeJob.WebsiteAndUpload
                OptWebsiteLocalAndUpload.IsChecked = True
            Case Else
                OptWebisteLocal.IsChecked = True
        End Select


        buildhyperlink()
    End Sub

    Private Sub UploadProcess() Handles TestWorker.DoWork

    End Sub

    Private Sub TestWorker_RunWorkerCompleted(ByVal sender As System.Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles TestWorker.RunWorkerCompleted
        clsMessageBox.MessageBoxOK("The cloud website is uploaded to the Albatross Server", "Upload", Me)
    End Sub


    ''' <summary>
    ''' The folder text is copied into options first, so doAction and the saved settings use what
    ''' the user typed.
    ''' </summary>
    Private Sub BtnOK_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnOK.Click
        options.CloudsMap = TxtCloudsMap.Text
        objTxt.MyName = " Start Job "
        Dim e2 As New System.Windows.RoutedEventArgs(System.Windows.Controls.Primitives.TextBoxBase.TextChangedEvent)

        doAction()
    End Sub
    Public Sub doAction()


        ' The four checks run in order, and each one that matches overwrites TypeJob. When none is
        ' checked, TypeJob keeps its previous value.
        If OptWebisteLocal.IsChecked = True Then
            TypeJob = EnumTypeJob.Website
        End If

        If OptWebsiteLocalAndUpload.IsChecked = True Then
            TypeJob = EnumTypeJob.WebsiteAndUpload
        End If


        If OptXMLLocal.IsChecked = True Then
            TypeJob = EnumTypeJob.Xmlfile
        End If


        If OptXMLLocalAndUpload.IsChecked = True Then
            TypeJob = EnumTypeJob.XmlfileAndUpload
        End If


        ' The wait indicator starts before the confirmation prompt, so every early exit below must
        ' call End.
        WaitingCtl.Start()

        Dim webiste As String
        ' Holds the site URL after plusbarWeb; it is passed as the last argument to
        ' CreateFavoritesOnline.
        webiste = CommonFunctions.plusbarWeb(Website.UrlWebsite)
        If clsMessageBox.MessageBoxYesNo("Do you want to start the job? ", "Start Job", Me) = False Then
            WaitingCtl.End()
            Exit Sub
        Else

        End If

        ' Saving before any work means the chosen job type is kept even when an upload fails
        ' later.
        generalsettingsSave()


        Ftp.Website = Website
        Ftp.NameCloudWebiste = Website.Title
        Ftp.FileNameHtml = Website.HtmlPage
        Ftp.FileNameXML = Website.ConfigurationXML

        Ftp.GroupID = Website.GroupID


        ' All four button-selectable types copy the FTP address, logon and password into Ftp;
        ' AlbatrossServer leaves them as they were.
        Select Case TypeJob
            Case EnumTypeJob.Xmlfile, EnumTypeJob.Website, EnumTypeJob.XmlfileAndUpload, EnumTypeJob.WebsiteAndUpload

                options.Pswd = options.Pswd
                options.Logon = options.Logon
                options.FTPAddress = options.FTPAddress

                Ftp.FtpServer = options.FTPAddress
                Ftp.Password = options.Pswd

                Ftp.UserName = options.Logon


        End Select

        ' The result of plusbarWeb on the site URL is joined directly to ConfigurationXML, with no
        ' separator added here.
        HyperlinkName = CommonFunctions.plusbarWeb(Website.UrlWebsite) & Website.ConfigurationXML

        Ftp.CreateFavoritesOnline(Uploadtype, HyperlinkName, 0, Website.WidthMenu.ToString, "", options.CloudPassWord, webiste)


        ' Only website jobs copy the site files and then rewrite the start HTML and the overview
        ' page; XML jobs skip both.
        Select Case TypeJob
            Case EnumTypeJob.Website, EnumTypeJob.WebsiteAndUpload
                Ftp.CopyWebsiteFiles()
                Ftp.TransformHTMLFile(CommonFunctions.plusbarWeb(Website.UrlWebsite) & Website.ConfigurationXML, Website.StartPage, Website.WidthMenu.ToString, Website.Title)
                Ftp.TransformHTMLFileOverview(Website.Title)

        End Select




        ' The three SendFile flags differ for each job type. A False return stops the job before
        ' the final question, leaving uploadok unchanged.
        Select Case TypeJob
            Case EnumTypeJob.WebsiteAndUpload
                If Ftp.SendFile(False, False, True) = False Then
                    Me.WaitingCtl.End()
                    Exit Sub
                End If
            Case EnumTypeJob.XmlfileAndUpload

                If Ftp.SendFile(False, False, False) = False Then
                    Me.WaitingCtl.End()
                    Exit Sub
                End If


            Case EnumTypeJob.AlbatrossServer
                If Ftp.SendFile(True, True, False) = False Then
                    Me.WaitingCtl.End()
                    Exit Sub
                End If
            ' Local jobs pass through here with True, but the next Select sets them back to False.
            Case Else
                uploadok = True

        End Select

        Me.WaitingCtl.End()
        ' For upload jobs, OK sets uploadok and closes the window; Cancel leaves the window open.
        Select Case TypeJob
            Case EnumTypeJob.XmlfileAndUpload, EnumTypeJob.WebsiteAndUpload, EnumTypeJob.AlbatrossServer
                If clsMessageBox.MessageBoxOkCancel("The cloud website is uploaded. Do you want to navigate to the Cloud Websites ( This fom will be closed. ", "Upload") Then
                    uploadok = True

                    CloseForm()
                End If

            Case EnumTypeJob.Website, EnumTypeJob.Xmlfile
                uploadok = False
        End Select


    End Sub

    ''' <summary>
    ''' Init reads this stored value the next time the window opens, to pick the checked option.
    ''' </summary>
    Public Sub generalsettingsSave()

        options.CloudType = Me.TypeJob


    End Sub

    Private Sub TxtCodeText_TextChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.TextChangedEventArgs)
        buildhyperlink()
    End Sub


    ''' <summary>
    ''' The getter always returns the stored value; the TypeJob check does not change it.
    ''' </summary>
    Public Property HyperlinkName() As String
        Get
            Select Case TypeJob
                Case EnumTypeJob.WebsiteAndUpload, EnumTypeJob.XmlfileAndUpload


                    If options.CloudUrl <> "" Then

                    Else

                    End If

                Case Else

            End Select
            Return _HyperlinkName
        End Get
        Set(ByVal value As String)
            _HyperlinkName = value
        End Set
    End Property
    Private _HyperlinkName As String
    Public HyperlinkNameAPToolsOverView As String
    ''' <summary>
    ''' For upload jobs with a non-empty CloudUrl, the getter builds the HTML link and also sets
    ''' HyperlinkNameAPToolsOverView as a side effect.
    ''' </summary>
    Public Property HyperlinkNameAPTools() As String
        Get
            Dim param As String
            Select Case TypeJob
                Case EnumTypeJob.WebsiteAndUpload, EnumTypeJob.XmlfileAndUpload

                    If options.CloudUrl <> "" Then
                        param = CommonFunctions.plusbarWeb(options.CloudUrl) & options.CloudsHTMLFileName

                        ' The word Overview is placed directly before the file name. For example,
                        ' a CloudsHTMLFileName of clouds.html gives a link ending in
                        ' Overviewclouds.html.
                        HyperlinkNameAPToolsOverView = CommonFunctions.plusbarWeb(options.CloudUrl) & "Overview" & options.CloudsHTMLFileName
                    Else
                        param = ""
                    End If

                Case Else

            End Select
            Return param
        End Get
        Set(ByVal value As String)
            _HyperlinkNameAPTools = value
        End Set
    End Property

    Private _HyperlinkNameAPTools As String
    Public hyperlinkwebsite As String
    Public Website As New ClsWebsite

    ''' <summary>
    ''' Called from Init and from both text-changed handlers; it reads HyperlinkName, which doAction
    ''' sets.
    ''' </summary>
    Public Sub buildhyperlink()

        Dim myurl As New Run(HyperlinkName)


    End Sub



    Private Sub hpCopyCode_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)

    End Sub


    ''' <summary>
    ''' Stores the text as plain text on the clipboard, then confirms with a message that repeats
    ''' it.
    ''' </summary>
    Public Sub toClip(ByVal txt As String)
        Clipboard.SetData(DataFormats.Text, txt)
        clsMessageBox.MessageBoxOK(txt & " copied to clipboard", "Copy", Me)
    End Sub

    Private Sub hpnavigateurl_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        toClip(HyperlinkName)
    End Sub

    Private Sub TxtCodeText_TextChanged1(ByVal sender As Object, ByVal e As System.Windows.Controls.TextChangedEventArgs)
        buildhyperlink()
    End Sub

    ''' <summary>
    ''' Reading HyperlinkNameAPTools recomputes the link from the current TypeJob and options before
    ''' copying it.
    ''' </summary>
    Private Sub hpnavigateurlAPTools_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        toClip(HyperlinkNameAPTools)
    End Sub

    Private Sub hpnavigateurl_Click1(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        toClip(HyperlinkName)
    End Sub

    Private Sub BtdCancel_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtdCancel.Click
        CloseForm()
    End Sub
    Public Sub CloseForm()
        ' Closing also saves TypeJob once it is set. If OK was never pressed, it is still zero and
        ' the stored value is kept.
        If TypeJob <> 0 Then
            generalsettingsSave()
        End If
        Me.Close()
    End Sub

    Private Sub BtnOK_Loaded(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnOK.Loaded

    End Sub

    Private Sub OptWebisteLocal_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles OptWebisteLocal.Click

    End Sub
End Class
''' <summary>
''' BtnOK writes " Start Job " into MyName before starting the job.
''' </summary>
Public Class TxtClass
    Public Property MyName() As String
End Class
