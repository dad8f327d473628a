' Partial code of the main window that carries out its menu and tool actions: opening, creating,
' copying, compacting, exporting and importing the database, logging users on, and opening stored
' items (favourites, clouds, maps, search robots, multiple links, programs, feed URLs) as tabs.
' Most openers fetch a record through a Crm class, set MultiViewType and MultiViewGuid on the
' shared ColTabItems collection, call AddAndLoad, then select the new last tab and pass its index
' to setPriority. Because MultiViewType and MultiViewGuid live on the collection and not on the
' TabItem, they must be set before each AddAndLoad. Actions that replace the database or the user
' first require ColTabItems.clearAll(True) to succeed, and stop if it does not.
Imports System
Imports System.Data
Imports System.ComponentModel
Imports System.IO
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports NorviTia

Partial Public Class Main
    Inherits System.Windows.Window


#Region "Selections "


    ''' <summary>
    ''' Hiding the panel alone would leave its layout slot reserved, since Hidden keeps space in
    ''' WPF; setting the column width to 0 lets the rest of the grid take that room.
    ''' </summary>
    Public Function HidePaneles()
        DpSelection.Visibility = Visibility.Hidden
        ColSelection.Width = New GridLength(0)
    End Function


#Region "Contacts"
    ''' <summary>
    ''' A new tab is appended at the end, so index Count - 1 is the one just added; it is selected
    ''' and its priority set.
    ''' </summary>
    Public Sub openContactsSelection(ByVal ContactsID As Guid)
        If AddToTabContact(ContactsID) Then
            ColTabItems.BasicTabControl.SelectedIndex = ColTabItems.Count - 1
            setPriority(ColTabItems.Count - 1)
        End If
    End Sub
#End Region

#End Region


#Region "read funtions"
    ''' <summary>
    ''' Gate for administrative actions: a non-administrator is told why and the caller gets False
    ''' and should stop.
    ''' </summary>
    Public Function HasUserRights() As Boolean
        If user.Administrator = False Then
            clsMessageBox.MessageBoxOK("You are no administrator. You don't have the user right to use this function ", "No Access", Me)
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Goes through AddUserControl, so a second call brings the open category editor forward
    ''' instead of opening another.
    ''' </summary>
    Public Sub MaintenanceCategories()
        AddUserControl(EnmEditType.Groups, "Categories", "cat")
    End Sub

    ''' <summary>
    ''' The dialog helper keeps the chosen path in CommonLib.Dialog.FileName, which is read after it
    ''' returns True.
    ''' </summary>
    Public Sub ImportXMLFile()
        Dim import As New Crm.Import

        If CommonLib.Dialog.OpenFileDialog("Xml", "Albatross XML file", options.MapDocuments) Then
            Try
                If import.ImportXml(CommonLib.Dialog.FileName) Then
                    clsMessageBox.MessageBoxOK("Import " & CommonLib.Dialog.FileName & " succesfull", "Albatross Rss", Me)
                Else
                    clsMessageBox.MessageBoxOK("Error Import " & CommonLib.Dialog.FileName, "Albatross Rss", Me)
                End If
                ' All views are refreshed whether the import reported success or failure;
                ' exceptions from the import are swallowed with no message.
                Refresh.AllRefresh()
            Catch
            End Try

        End If
    End Sub
    ''' <summary>
    ''' Writes every group with its favourites, clouds, feeds, maps, programs and favourite groups,
    ''' and every search robot, translation and search feed, to one XML file, the kind
    ''' ImportXMLFile reads back. The file is written once, at the end.
    ''' </summary>
    Public Sub ExportDatabase()
        ' Each Export call only gathers data; nothing reaches disk until writeToFile at the end.
        Dim Export As New Crm.ExportBuisiness
        Dim Dvw As DataView = New Crm.ClsGroups().GetListGroups("")
        For i As Integer = 0 To Dvw.Count - 1
            Export.ExportGroups(Dvw(i)("GroupID"), False)
        Next
        Dvw = New Crm.ClsSearchRobots().GetListSearchRobots("")
        For i As Integer = 0 To Dvw.Count - 1
            Export.ExportSearchRobots(Dvw(i)("SearchRobotsID"), False)
        Next
        Dvw = New Crm.ClsTranslations().GetListTranslations("")
        For i As Integer = 0 To Dvw.Count - 1
            Export.ExportTranslations(Dvw(i)("TranslationsID"), False)
        Next
        Dvw = New Crm.ClsSearchFeed().GetListSearchFeed("")
        For i As Integer = 0 To Dvw.Count - 1
            Export.ExportSearchFeed(Dvw(i)("SearchFeedID"), False)
        Next
        Export.writeToFile()
    End Sub

    ''' <summary>
    ''' Keeps a copy of the open database for the day: beside the file, its name followed by the
    ''' date (clouds.alb gives clouds_20240131.alb). A copy of the same day is replaced.
    ''' </summary>
    Public Sub DayDatabase()
        Try
            Dim File As String = Crm.ClsGlobal.MSAccesFile
            ' For example C:\Data\clouds.alb gives C:\Data\clouds_ plus today's yyyyMMdd plus
            ' .alb, in the same folder as the open file.
            Dim DayFile As String = Path.Combine(Path.GetDirectoryName(File), Path.GetFileNameWithoutExtension(File) & "_" & Date.Today.ToString("yyyyMMdd") & Path.GetExtension(File))
            ' The True argument overwrites a copy made earlier the same day.
            System.IO.File.Copy(File, DayFile, True)
            clsMessageBox.MessageBoxOK("Copy " & DayFile & " succesfull", "Albatross Rss", Me)
        Catch ex As Exception
            clsMessageBox.MessageBoxOK(ex.Message, "Error", Me)
        End Try
    End Sub

    ''' <summary>
    ''' Compacts the open database: its shared connections close, the Access engine writes a
    ''' compacted copy, and the copy takes the file's place.
    ''' </summary>
    Public Sub CompactDatabase()
        Try
            Dim File As String = Crm.ClsGlobal.MSAccesFile
            ' The compacted copy is written beside the original as name.alb.compact, because the
            ' engine writes to a separate destination file.
            Dim Compacted As String = File & ".compact"
            ' Both the class's own connection and pooled OLE DB connections are released so no
            ' open handle keeps the file locked during compaction and deletion.
            Crm.ClsGlobal.CloseConnection()
            System.Data.OleDb.OleDbConnection.ReleaseObjectPool()
            ' Late binding through CreateObject loads the DAO engine at run time; if it is not
            ' registered the exception is caught and its message is shown.
            Dim Engine As Object = CreateObject("DAO.DBEngine.120")
            Engine.CompactDatabase(File, Compacted)
            ' The original is deleted only after CompactDatabase returned without an exception, so
            ' a failed compaction leaves the original file in place.
            System.IO.File.Delete(File)
            System.IO.File.Move(Compacted, File)
            clsMessageBox.MessageBoxOK("Compact " & File & " succesfull", "Albatross Rss", Me)
        Catch ex As Exception
            clsMessageBox.MessageBoxOK(ex.Message, "Error", Me)
        End Try
    End Sub

    ''' <summary>
    ''' Tabs must close first; if that is refused or the file dialog is cancelled, nothing changes
    ''' and Nothing is returned.
    ''' </summary>
    Public Function Opendatabase()
        If Not ColTabItems.clearAll(True) Then
            Return Nothing
        End If
        If Not CommonLib.Dialog.OpenFileDialog("Alb", "Albatross Database", options.MapDocuments) Then
            Return Nothing
        End If

        options.Database = CommonLib.Dialog.FileName
        ' An opened file is always treated as unencrypted and passed to setDatabase with an empty
        ' name.
        options.Encryption = False
        setDatabase(False, "")

    End Function

    ''' <summary>
    ''' Returns the folder of the running assembly, passed through plusbar, so files shipped with
    ''' the program can be located.
    ''' </summary>
    Public Function GetMapExecutable() As String
        Dim Pad As String = System.Reflection.Assembly.GetExecutingAssembly.Location
        Pad = System.IO.Path.GetDirectoryName(Pad)
        Pad = CommonLib.CommonFunctions.plusbar(Pad)

        Return Pad
    End Function


    ''' <summary>
    ''' Requires administrator rights and closed tabs, then creates a database by copying the
    ''' template new.alb from the program folder to the chosen path.
    ''' </summary>
    Public Function newdatabase()
        If Not HasUserRights() Then
            Return Nothing
        End If
        If Not ColTabItems.clearAll(True) Then
            Return Nothing
        End If
        Dim Pad As String
        If CommonLib.Dialog.saveFileDialog("Alb", "Albatross Database", options.MapDocuments) Then
            Pad = GetMapExecutable()
            Try
                ' LastUser is cleared because the new database does not have the users of the
                ' previous one.
                options.LastUser = ""
                FileCopy(CommonLib.CommonFunctions.plusbar(Pad) & "new.alb", CommonLib.Dialog.FileName)
                Dim conn As New Crm.ClsConnections(Crm.ClsGlobal.ConnectionDatabase)
                ' The connection entry is named after the file, for example D:\Docs\work.alb gives
                ' work, and the same name goes to setDatabase.
                conn.Name = System.IO.Path.GetFileNameWithoutExtension(CommonLib.Dialog.FileName)
                conn.AccesDatabase = CommonLib.Dialog.FileName
                conn.AddNew()
                options.Database = CommonLib.Dialog.FileName
                options.Encryption = False
                setDatabase(False, System.IO.Path.GetFileNameWithoutExtension(CommonLib.Dialog.FileName))
            Catch ex As Exception
                clsMessageBox.MessageBoxOK(ex.Message, "Error", Me)
            End Try
        End If
    End Function
    ''' <summary>
    ''' Prefers the user marked as default; failing that, takes the first user of the first user
    ''' group flagged Administrator. Returns Guid.Empty when neither exists.
    ''' </summary>
    Public Function logonGetFirstAdministrator() As Guid
        Dim ClsUsers As Crm.ClsUsers
        Dim FirstAdminUser As Guid
        Dim viewUserGroups As DataView
        Dim ClsUserGroups As Crm.ClsUserGroups
        Dim viewUsers As DataView

        ClsUsers = New Crm.ClsUsers
        FirstAdminUser = ClsUsers.GetDefaultID

        If FirstAdminUser <> Guid.Empty Then
            Return FirstAdminUser
        End If
        ClsUserGroups = New Crm.ClsUserGroups
        viewUserGroups = ClsUserGroups.GetListUserGroups("Administrator = True")

        If viewUserGroups.Count > 0 Then
            viewUsers = ClsUsers.GetListUsers("Users.UserGroupID = '" & viewUserGroups.Item(0)("UserGroupId").ToString & "'")
            If viewUsers.Count > 0 Then
                ' Fetch confirms the record loads; the returned ID comes from the fetched object.
                If ClsUsers.Fetch(viewUsers.Item(0)("UserId")) = True Then
                    Return ClsUsers.UserID
                End If
            End If

        End If
        Return Guid.Empty

    End Function
    Public Sub LogonUser()
        logon("")
    End Sub
    ''' <summary>
    ''' An unparsable ID string is swallowed and treated like an empty one, which then goes to the
    ''' simple user switch when that option is on.
    ''' </summary>
    Function logon(ByVal StrUserID As String) As Boolean
        Dim UserID As Guid = Guid.Empty
        If StrUserID <> "" Then
            Try
                UserID = New Guid(StrUserID)
            Catch
            End Try
        End If
        If UserID = Guid.Empty AndAlso options.SimpleUserSwitch Then
            UserID = logonSimple()
            If UserID = Guid.Empty Then
                Return False
            End If
        End If
        ' The password is checked before tabs are closed, so a cancelled or wrong password leaves
        ' the open tabs untouched.
        If LogonUserNeedsPasword(UserID) Then
            If Not LogonAskPassword(UserID) Then
                Return False
            End If
        End If

        If Not ColTabItems.clearAll(True) Then
            clsMessageBox.MessageBoxOK("You must first close all tabs before you can logon to a different user", "Albatross Rss", Me)
            Return False
        End If
        ' setUser runs only after every check passed; each failure path returns False before it.
        setUser(UserID)
        Return True

    End Function


    ''' <summary>
    ''' Window size, position, panel width and maximised state are stored first; a failure there is
    ''' ignored so it cannot block closing.
    ''' </summary>
    Function closeApplication() As Boolean

        Try
            options.PanelWidth = MenuWidth.Value
            options.ScreenHeight = Me.ActualHeight
            options.ScreenWidth = Me.ActualWidth
            options.ScreenLeft = Left
            options.ScreenTop = Top
            If Me.WindowState = System.Windows.WindowState.Maximized Then
                options.ScreenMax = True
            Else
                options.ScreenMax = False
            End If

        Catch
        End Try

        ' The application may close only when clearAll(True) reports True.
        If ColTabItems.clearAll(True) Then
            Return True
        End If
        Return False


    End Function

    Public Sub PrivacyReport()
        BrwModule.ShowPrivacyReport()
    End Sub
    ''' <summary>
    ''' Tabs are cleared before the collection is disposed; ColTabItems is not usable after this
    ''' call.
    ''' </summary>
    Public Sub clearAll()

        Me.ColTabItems.clearAll(False)

        Me.ColTabItems.Dispose()


    End Sub
#End Region

    Public Sub InternetOptions()
        BrwModule.ShowInternetOptions()
    End Sub
    Public Sub AdminUsers()
        AddUserControl(EnmEditType.GroupsSecurity, "Admin Users", "user")
    End Sub


    ''' <summary>
    ''' Opens the settings window modally; the call returns when it closes.
    ''' </summary>
    Public Sub Settings()

        Dim win As New UserControls.ScrScreenSettingsDetail
        win.ShowDialog()
    End Sub

    ''' <summary>
    ''' Rewrites each search-robot entry (TypeLinkId 3) of the default multiple link so it points to
    ''' the browser start page stored under the current user's registry key. Any error ends the
    ''' method silently.
    ''' </summary>
    Public Sub DefaultSearchSetHomePage()

        Try
            Dim ClsMultipleLink As New Crm.ClsMultipleLink
            Dim Guid As Guid = ClsMultipleLink.GetDefaultID

            If Guid <> Guid.Empty Then
                Dim ClsMultipleLink1 As New Crm.ClsMultipleLink

                If ClsMultipleLink1.Fetch(Guid) Then


                    Dim Query As String = ""
                    Dim Viewtable As DataView
                    Dim ClsMultipleLink_To_Link As Crm.ClsMultipleLink_To_Link
                    Dim ClsSearchRobot As Crm.ClsSearchRobots
                    Dim iCount As Integer

                    ' The ID is a Guid, so building the filter by concatenation keeps it to hex
                    ' digits and dashes; Sequence gives the user's order.
                    Query = Query & "SELECT *  From  MultipleLink_To_Link  where MultipleLinkID ='" & Guid.ToString & "' Order by Sequence"
                    Viewtable = Crm.ClsGlobal.Query(Query)
                    For iCount = 0 To Viewtable.Count - 1
                        ClsMultipleLink_To_Link = New Crm.ClsMultipleLink_To_Link


                        If ClsMultipleLink_To_Link.Fetch(Viewtable.Item(iCount)("MultipleToLinkID")) Then

                            If ClsMultipleLink_To_Link.TypeLinkId = 3 Then 'search robots
                                ClsSearchRobot = New Crm.ClsSearchRobots
                                If ClsSearchRobot.Fetch(ClsMultipleLink_To_Link.ReferenceID) Then

                                    Dim Home As String = ""
                                    Home = ClsRegistry.RegValue(Microsoft.Win32.RegistryHive.CurrentUser, "Software\Microsoft\Internet Explorer\Main", "Start Page", "")
                                    ' Without a start page the method leaves at once, so no later
                                    ' row is changed either.
                                    If Home = "" Then
                                        Exit Sub
                                    End If
                                    Dim Url As New CommonLib.ClsUrl(Home, "")
                                    ' The name is "Start " followed by what LeftNormal returns for
                                    ' the first character and the rest of the domain lowercased
                                    ' from the second character on.
                                    ClsSearchRobot.Name = "Start " & CommonLib.CommonFunctions.LeftNormal(Url.DomainNameNaked, 1) & Mid(Url.DomainNameNaked, 2).ToLower
                                    ' Entries whose domain matches a known search site are set to
                                    ' open links in a new screen; every other domain sets it
                                    ' False.
                                    If SearchStandaard(Url.DomainNameNaked) Then
                                        ClsSearchRobot.OpenLinksNewScreen = True
                                    Else
                                        ClsSearchRobot.OpenLinksNewScreen = False
                                    End If

                                    ClsSearchRobot.Description = "Start Page Url"
                                    ClsSearchRobot.Url = Home
                                    ClsSearchRobot.Update()
                                    Viewtable = Viewtable
                                End If
                            End If
                        End If
                    Next
                End If
            End If


        Catch ex As Exception
        End Try


    End Sub

    Public Function SearchStandaard(ByVal url As String) As Boolean

        Dim groups As New List(Of String)
        groups.Add("Google")
        groups.Add("Yahoo")
        groups.Add("bing")
        groups.Add("Symbaloo")
        groups.Add("cuil")
        groups.Add("altavista")
        groups.Add("ask")
        groups.Add("lycos")
        groups.Add("lycos")
        groups.Add("mama")
        For iCount As Integer = 0 To groups.Count() - 1
            If InStr(1, url.ToUpper, groups(iCount).ToUpper) <> 0 Then
                Return True
            End If
        Next iCount

    End Function


    ''' <summary>
    ''' In limited mode a fixed search page opens and nothing else runs.
    ''' </summary>
    Public Sub OpenDefaultSearch()
        If CommonLib.CommonFunctions.Limmited Then
            AddToTabUrl("HTTP://WWW.VENDOR-PORTAL.EXAMPLE/google.html", "Search")
            Exit Sub
        End If


        Dim ClsSearchRobots As New Crm.ClsSearchRobots
        Dim Guid As Guid = ClsSearchRobots.GetDefaultID
        ' The feed action view state is built and loaded before the default robot opens, whichever
        ' branch follows.
        MakeViewStateRssFeedAction()
        RssFeedActionSelection.Load()
        If Guid <> Guid.Empty Then
            openSearchRobotsSelection(Guid)
        Else
            AddToTabUrl("HTTP://WWW.VENDOR-PORTAL.EXAMPLE/google.html", "Search")
        End If
    End Sub

    ''' <summary>
    ''' Unlike OpenDefaultSearch, limited mode opens the licence page and then still goes on to open
    ''' the default multiple link.
    ''' </summary>
    Public Sub OpenDefaultGroup()
        Dim ClsMultipleLink As New Crm.ClsMultipleLink

        If CommonLib.CommonFunctions.Limmited Then
            AddToTabUrl("HTTP://WWW.VENDOR-PORTAL.EXAMPLE/licence.html", "Search")
        End If

        Dim Guid As Guid = ClsMultipleLink.GetDefaultID

        If Guid <> Guid.Empty Then
            openMultipleLinkSelection(Guid, False)
        End If
        MakeViewStateRssFeedAction()
    End Sub

    Public Function openMultipleSearchSelection(ByVal MultipeSearchID As Guid) As Integer


    End Function

    ''' <summary>
    ''' Makevisible swaps the placeholder panel for the tab control before any tab is added.
    ''' </summary>
    Public Function openCloudsSelection(ByVal CloudID As Guid) As Boolean


        Makevisible()

        If AddCloudsToTab(CloudID) Then
            ColTabItems.BasicTabControl.SelectedIndex = ColTabItems.Count - 1
            setPriority(ColTabItems.Count - 1)
        End If

    End Function


    Public Sub openFavoritesSelection(ByVal FavoriteID As Guid)

        If AddToTabLink(FavoriteID) Then
            ColTabItems.BasicTabControl.SelectedIndex = ColTabItems.Count - 1
            setPriority(ColTabItems.Count - 1)
        End If
    End Sub


#Region "Tools"
    ''' <summary>
    ''' Starts a stored program; when its file is missing it offers installation (from a local
    ''' installer, or from a download page opened in a tab) and returns without starting the
    ''' program.
    ''' </summary>
    Public Sub openWindowsProgramSelection(ByVal WindowsProgramID As Guid)

        Dim Programs As New Crm.ClsWindowsProgram
        If Programs.Fetch(WindowsProgramID) Then
            Try
                Dim p1 As New Process
                ' A file name starting with "$" skips the existence check, so names resolved at
                ' start time, not found on disk here, can still be launched.
                If Not System.IO.File.Exists(Programs.FileName) And Strings.Left(Programs.FileName, 1) <> "$" Then
                    If Programs.InstallationFile <> "" Then

                        If System.IO.File.Exists(Programs.InstallationFile) Then

                            If MsgBox("The Program is not installated on your computer. Do you want to install it now?", vbYesNo) = vbYes Then
                                ' The installation key goes to the clipboard before the installer
                                ' starts, ready to paste.
                                CopyInstallationKey(Programs.InstallationKey)
                                p1.StartInfo.FileName = Programs.InstallationFile
                                p1.Start()
                            End If
                        Else

                            ' An installation path that is not a local file is tried as a URL;
                            ' only a valid URL and a Yes answer open the download page.
                            Dim Url As New CommonLib.ClsUrl(Programs.InstallationFile, options.Mapicons)
                            If Url.isURl AndAlso clsMessageBox.MessageBoxYesNo("The Program is not installated on your computer. Do you want to go to the download page now?", "Installation", Me) Then
                                CopyInstallationKey(Programs.InstallationKey)
                                AddToTabUrl(Programs.InstallationFile, Programs.Name)
                            End If

                        End If
                    Else
                        clsMessageBox.MessageBoxOK("File " & Programs.FileName & " not found", "Albatross Rss", Me)
                    End If
                    Exit Sub
                End If


                If Strings.Left(Programs.FileName, 1) = "$" Then
                    ' The "$" marker is stripped so only the real name reaches Process, for
                    ' example "$notepad.exe" becomes "notepad.exe".
                    Programs.FileName = Mid(Programs.FileName, 2)

                End If
                p1.StartInfo.Arguments = Programs.Arguments 'Parameters
                ' The stored action is used as the shell verb, with the stored arguments and
                ' start-up folder.
                p1.StartInfo.Verb = Programs.Action
                p1.StartInfo.FileName = Programs.FileName
                p1.StartInfo.WorkingDirectory = Programs.StartUpMap ' Map
                p1.Start()
            Catch ex As Exception
                clsMessageBox.MessageBoxOK("Error start program: " & ex.Message, "Error start ", Me)
            End Try


        End If



    End Sub
    ''' <summary>
    ''' The message is shown before copying; an empty key shows nothing and leaves the clipboard
    ''' alone.
    ''' </summary>
    Public Function CopyInstallationKey(ByVal key As String)
        If key <> "" Then
            clsMessageBox.MessageBoxOK("The installation key is copied to the clipboard", "Installation", Me)
            System.Windows.Clipboard.SetData(DataFormats.Text, key)
        End If
    End Function

#End Region

    ''' <summary>
    ''' Opens a multiple link either as one combined tab or by opening each of its members as its
    ''' own tab. ForceOnTab forces the combined form, which is how nested multiple links are opened.
    ''' </summary>
    Public Sub openMultipleLinkSelection(ByVal MutipleLinkID As Guid, ByVal ForceOnTab As Boolean)
        Try
            Dim ClsMultipleLink As New Crm.ClsMultipleLink

            If ClsMultipleLink.Fetch(MutipleLinkID) Then
                If ClsMultipleLink.RemoveTabs Then
                    ' clearAll(False) is called without checking its result, so RemoveTabs
                    ' replaces the current tabs before the new ones load.
                    ColTabItems.clearAll(False)
                End If
                If ClsMultipleLink.OneTabView Or ForceOnTab Then 'load in One Tab
                    Dim addItem As New TabItem
                    ' The collection's MultiViewType and MultiViewGuid tell AddAndLoad which
                    ' content to build for this tab, so they are set before it.
                    addItem.ControlType = TypeControl.MultipleView
                    ColTabItems.MultiViewType = MultiviewType.MultipleLink
                    ColTabItems.MultiViewGuid = MutipleLinkID
                    addItem.Caption = ClsMultipleLink.Name
                    ColTabItems.AddAndLoad(addItem)
                    ColTabItems.BasicTabControl.SelectedIndex = ColTabItems.Count - 1
                    setPriority(ColTabItems.Count - 1)
                Else
                    Dim Query As String = ""
                    Dim viewtable As DataView
                    Dim iCount As Integer
                    Dim saveActivatedTab As Integer

                    Query = Query & "SELECT *  From  MultipleLink_To_Link  where MultipleLinkID ='" & MutipleLinkID.ToString & "' Order by Sequence"
                    viewtable = Crm.ClsGlobal.Query(Query)
                    For iCount = 0 To viewtable.Count - 1

                        Dim ClsMultipleLink_To_Link = New Crm.ClsMultipleLink_To_Link
                        If ClsMultipleLink_To_Link.Fetch(viewtable.Item(iCount)("MultipleToLinkID")) Then
                            Dim Opened As Boolean
                            ' Each member is opened by its own type; favourites and nested links
                            ' go through methods that select their own tab.
                            Select Case ClsMultipleLink_To_Link.TypeFavorite

                            Case Crm.TypeControl.Favorites
                                openFavoritesSelection(ClsMultipleLink_To_Link.ReferenceID)
                            Case Crm.TypeControl.SearchRobot
                                Opened = openSearchRobotsSelection(ClsMultipleLink_To_Link.ReferenceID)
                            Case Crm.TypeControl.Map
                                Opened = openMapSelection(ClsMultipleLink_To_Link.ReferenceID)
                            Case Crm.TypeControl.Clouds
                                Opened = AddCloudsToTab(ClsMultipleLink_To_Link.ReferenceID)
                            Case Crm.TypeControl.MultipleLink
                                ' A nested multiple link is opened with ForceOnTab True, so it
                                ' becomes a single tab and its members are not opened one by one
                                ' here.
                                openMultipleLinkSelection(ClsMultipleLink_To_Link.ReferenceID, True)
                            End Select
                            ' The tab made active by the first member is remembered, so after the
                            ' loop the view returns to it rather than to the last tab opened.
                            If iCount = 0 Then
                                saveActivatedTab = ColTabItems.lastActivatedTab
                            End If

                        End If
                    Next
                    If ColTabItems.Count > 0 Then
                        ' lastActivatedTab of -1 means none was recorded; the first tab is used
                        ' instead.
                        If saveActivatedTab = -1 Then
                            saveActivatedTab = 0
                        End If
                        ColTabItems.BasicTabControl.SelectedIndex = saveActivatedTab
                        setPriority(saveActivatedTab)


                    End If

                End If

            End If


        Catch ex As Exception
            ' Any failure while opening is shown in a plain message box and the tabs already
            ' opened stay.
            MsgBox(ex.Message)
        End Try
    End Sub

    Public Sub openRssFeedActionSelection(ByVal RssFeedID As Guid)

    End Sub


    Public Sub Makevisible()
        stpBox.Visibility = Visibility.Hidden
        TblBasic.Visibility = Visibility.Visible
    End Sub

    ''' <summary>
    ''' A cloud marked DefaultBrowser opens in the system browser and returns False; otherwise it is
    ''' loaded as a solo cloud page tab, selected and prioritised. An unknown ID returns False.
    ''' </summary>
    Public Function AddCloudsToTab(ByVal RobotID As Guid) As Boolean


        Dim ClsClouds As New Crm.ClsClouds
        If ClsClouds.Fetch(RobotID) Then
            If ClsClouds.DefaultBrowser Then
                CommonLib.CommonFunctions.NavigateTo(ClsClouds.Url)
                Return False
            Else
                Dim addItem As New TabItem
                addItem.ControlType = TypeControl.MultipleView
                ColTabItems.MultiViewType = MultiviewType.SoloPageCloud
                ColTabItems.MultiViewGuid = ClsClouds.CloudID
                addItem.Caption = ClsClouds.Name
                ColTabItems.AddAndLoad(addItem)
                ColTabItems.BasicTabControl.SelectedIndex = ColTabItems.Count - 1
                setPriority(ColTabItems.Count - 1)
            End If


        Else
            Return False
        End If

    End Function
    ''' <summary>
    ''' Shows a list of feed URLs: with the RssBrowser option each one goes to an external process;
    ''' otherwise a single tab flagged RssFeedContent is reused or created.
    ''' </summary>
    Public Function AddToTabUrlRssFeed(ByVal Url As List(Of String), ByVal caption As String) As Boolean
        Dim iCount As Integer
        If options.RssBrowser Then
            For iCount = 0 To Url.Count - 1
                Process.Start(Url(iCount))
            Next
        Else
            If Url.Count = 0 Then
                ' An empty list returns False before any tab is touched.
                Return Nothing
            End If
            Dim usedTab As Boolean
            Dim activeCount As Integer
            usedTab = False
            For iCount = 0 To ColTabItems.Count - 1
                If ColTabItems.Item(iCount).RssFeedContent = True Then
                    usedTab = True
                    ' Only the first flagged tab is reused; its extra search views are closed so
                    ' it starts again from one view.
                    ColTabItems.Item(iCount).MultiView.CloseChilderenSearch("")
                    activeCount = iCount
                    Exit For
                End If
            Next
            If usedTab = False Then
                Dim addItem As New TabItem
                addItem.ControlType = TypeControl.MultipleView
                ColTabItems.MultiViewType = MultiviewType.pagerUrl
                ColTabItems.MultiViewGuid = Nothing
                addItem.MultiView.Factor = 1
                addItem.MultiView.SetTextFactor("1")
                addItem.MultiView.StartUrl = Url(0)
                addItem.RssFeedContent = True
                addItem.Caption = caption
                ColTabItems.AddAndLoad(addItem)

                ColTabItems.BasicTabControl.SelectedIndex = ColTabItems.Count - 1
                setPriority(ColTabItems.Count - 1)
                ' The first URL was already used as the start page, so the additional views begin
                ' at index 1; with three URLs, items 1 and 2 are added by AdditemOnUrl.
                activeCount = 1
            Else
                ' After Exit For, iCount still holds the index of the reused tab, whose first
                ' child is its browser control.
                CType(ColTabItems.Item(iCount).MultiView.GrdBasic.Children(0), CtrlInternet).UrlStart = Url(0)
                CType(ColTabItems.Item(iCount).MultiView.GrdBasic.Children(0), CtrlInternet).navigateToStartUrl()
                TblBasic.SelectedIndex = iCount
                activeCount = 1
            End If

            For iCount = 0 To ColTabItems.Count - 1
                If ColTabItems.Item(iCount).RssFeedContent = True Then
                    For iCount1 As Integer = activeCount To Url.Count - 1
                        ColTabItems.Item(iCount).MultiView.AdditemOnUrl(Url(iCount1), "")
                    Next
                    TblBasic.SelectedIndex = iCount
                    Exit For
                End If
            Next
        End If

    End Function

    ''' <summary>
    ''' Single-URL variant: the reused feed tab keeps one view, with extra views closed only when
    ''' more than one child exists, and no views are added.
    ''' </summary>
    Public Function AddToTabUrlRssFeed(ByVal Url As String, ByVal caption As String) As Boolean
        If options.RssBrowser Then
            Process.Start(Url)
            Exit Function
        End If
        For iCount As Integer = 0 To ColTabItems.Count - 1
            If ColTabItems.Item(iCount).RssFeedContent = True Then
                If ColTabItems.Item(iCount).MultiView.GrdBasic.Children.Count > 1 Then
                    ColTabItems.Item(iCount).MultiView.CloseChilderenSearch("")
                End If
                CType(ColTabItems.Item(iCount).MultiView.GrdBasic.Children(0), CtrlInternet).UrlStart = Url
                CType(ColTabItems.Item(iCount).MultiView.GrdBasic.Children(0), CtrlInternet).navigateToStartUrl()
                TblBasic.SelectedIndex = iCount
                Exit Function

            End If
        Next
        Dim addItem As New TabItem
        addItem.ControlType = TypeControl.MultipleView
        ColTabItems.MultiViewType = MultiviewType.pagerUrl
        addItem.MultiView.Factor = 1
        addItem.MultiView.SetTextFactor("1")
        ColTabItems.MultiViewGuid = Nothing
        addItem.MultiView.StartUrl = Url
        addItem.RssFeedContent = True
        addItem.Caption = caption
        ColTabItems.AddAndLoad(addItem)

        ColTabItems.BasicTabControl.SelectedIndex = ColTabItems.Count - 1
        setPriority(ColTabItems.Count - 1)


    End Function
    ''' <summary>
    ''' Always adds a new tab, even for a URL already open; it does not look for a tab to reuse.
    ''' </summary>
    Public Function AddToTabUrl(ByVal Url As String, ByVal caption As String) As Boolean

        Dim addItem As New TabItem
        addItem.ControlType = TypeControl.MultipleView
        ColTabItems.MultiViewType = MultiviewType.pagerUrl
        ColTabItems.MultiViewGuid = Nothing
        addItem.MultiView.StartUrl = Url
        addItem.Caption = caption
        ColTabItems.AddAndLoad(addItem)

        ColTabItems.BasicTabControl.SelectedIndex = ColTabItems.Count - 1
        setPriority(ColTabItems.Count - 1)

    End Function


    Public Function AddToTabContact(ByVal ContactID As Guid) As Boolean



    End Function


    ''' <summary>
    ''' getEditScreen gives the index of an open editor of this type, or -1; an existing editor is
    ''' brought forward and the function returns False, while a new tab returns True.
    ''' </summary>
    Public Function AddUserControl(ByVal Type As EnmEditType, ByVal Title As String, ByVal Icon As String) As Boolean
        Dim IntBasicTabControl As Integer = ColTabItems.getEditScreen(Type)

        If IntBasicTabControl <> -1 Then
            ColTabItems.BasicTabControl.SelectedIndex = IntBasicTabControl
            Exit Function
        End If

        Dim addItem As New TabItem

        addItem.ControlType = TypeControl.EditControl
        addItem.EditType = Type
        addItem.Caption = "Edit " & Title
        ' The icon key and the caption "Edit " plus title are stored on the item before AddAndLoad
        ' builds it.
        addItem.EditIcon = Icon
        ColTabItems.AddAndLoad(addItem)
        ColTabItems.BasicTabControl.SelectedIndex = ColTabItems.Count - 1
        setPriority(ColTabItems.Count - 1)


        Return True
    End Function


#Region " Add to tab"

    ''' <summary>
    ''' Opens a map as a tab only when its record loads; an unknown ID adds nothing.
    ''' </summary>
    Public Function AddToMapToLink(ByVal MapID As Guid) As Boolean
        Dim addItem As New TabItem


        Dim ClsMap As New Crm.ClsMap
        If ClsMap.Fetch(MapID) Then

            addItem.ControlType = TypeControl.MultipleView
            ColTabItems.MultiViewType = MultiviewType.Map
            ColTabItems.MultiViewGuid = MapID
            addItem.Caption = ClsMap.Name
            ColTabItems.AddAndLoad(addItem)
            ColTabItems.BasicTabControl.SelectedIndex = ColTabItems.Count - 1
            setPriority(ColTabItems.Count - 1)
        End If

    End Function

    Public Function AddToTabLink(ByVal FavoriteID As Guid) As Boolean
        Dim addItem As New TabItem


        Dim ClsFavorites As New Crm.ClsFavorites
        If ClsFavorites.Fetch(FavoriteID) Then

            ' When EvaluateUrlString reports True the favourite's URL was handled there and no tab
            ' is opened.
            If GlobalInternet.EvaluateUrlString(ClsFavorites.Url, ClsFavorites.Description) Then
                Exit Function
            End If
            ' A favourite marked DefaultBrowser opens in the system browser and returns False
            ' instead of getting a tab.
            If ClsFavorites.DefaultBrowser Then
                CommonLib.CommonFunctions.NavigateTo(ClsFavorites.Url)
                Return False
            End If
            addItem.ControlType = TypeControl.MultipleView
            ' Solo page tabs take the favourite's own ID, which the tab collection uses to load
            ' that favourite.
            ColTabItems.MultiViewType = MultiviewType.SoloPage
            ColTabItems.MultiViewGuid = FavoriteID
            addItem.Caption = ClsFavorites.Name

            ColTabItems.AddAndLoad(addItem)
            ColTabItems.BasicTabControl.SelectedIndex = ColTabItems.Count - 1
            setPriority(ColTabItems.Count - 1)
        End If

    End Function

#End Region


#Region " Add to tabcontrol"

#End Region

End Class
