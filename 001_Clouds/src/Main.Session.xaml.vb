' Handles session work for the main window: starting another instance for a stored connection,
' picking and checking the logged-on user, loading that user's group rights and block lists,
' license status, opening or reusing tabs, and switching the database. setDatabase is the central
' path. It resolves the database file, tests the connection and upgrades the schema through
' correctionDatabase and addField. It then unloads cached selection panels and logs a user on. The
' shared user object, options, ColTabItems and ClsGlobal's current database file are the state
' these methods read and change. The tab openers follow one order: add a TabItem, select the last
' index, then call setPriority on that index.
Imports System.IO
Imports System.IO.IsolatedStorage
Imports System.Runtime.InteropServices
Imports System.Windows.Threading
Imports CommonLib
Imports Crm
Imports Clouds.UserControls
Imports Interfaces
Imports System.Windows.Forms
Imports System.Data.OleDb
Imports System.Data
Imports System.Web

Imports System.Speech
Imports System.Speech.Synthesis

Partial Public Class Main
    Inherits System.Windows.Window

    ''' <summary>
    ''' Looks up the connection record by conId and, if it is found, launches Clouds.exe with that
    ''' connection as its command line. The source is picked in order: AccesDatabase if non-empty,
    ''' else ConnectionString, else Encryption. Only the last case appends " /ED". Nothing is
    ''' launched when Fetch returns False.
    ''' </summary>
    Public Function startnewsession(ByVal conId As Guid)
        Dim a As New ClsConnections
        Dim Obj As Object
        Dim Connection As String
        Dim Admin As Boolean
        Dim AddAdmin As String

        ' The connection string is set from options.ConnectionDatabase before Fetch runs, so the
        ' lookup reads from that database rather than from the one currently open.
        a.ConnectionStringDatabase = ClsGlobal.buidconnectionStringAccess(options.ConnectionDatabase)
        If a.Fetch(conId) Then
            If a.AccesDatabase <> "" Then
                Connection = a.AccesDatabase
                Admin = False
            ElseIf a.ConnectionString <> "" Then
                Connection = a.ConnectionString
                Admin = False
            Else
                Connection = a.Encryption
                Admin = True
            End If
            ' When Admin is False, AddAdmin stays Nothing, and VB concatenates Nothing as an empty
            ' string, so the arguments are just the connection value.
            If Admin Then
                AddAdmin = " /ED"
            End If
            Dim proc As New Process
            proc.StartInfo.Arguments = Connection & AddAdmin
            proc.StartInfo.Verb = ""
            ' The file name is appended directly to GetMapExecutable's result, so that result must
            ' already end in a path separator.
            proc.StartInfo.FileName = GetMapExecutable() & "Clouds.exe"
            proc.Start()
        End If
        startnewsession = Obj
    End Function
    Public Sub MaintenanceConnection()
        ' Delegates to AddUserControl with the Connections edit type; openPassWordScreen makes the
        ' same call for the PsWds edit type.
        AddUserControl(EnmEditType.Connections, "Connections", "Key")
    End Sub
    ''' <summary>
    ''' Returns True when the user record has a non-empty PassWord, and also when the user cannot be
    ''' fetched, so an unknown id is treated as needing a password.
    ''' </summary>
    Public Function LogonUserNeedsPasword(ByVal UserID As Guid) As Boolean
        Dim ClsUsers As New ClsUsers
        If ClsUsers.Fetch(UserID) Then
            If ClsUsers.PassWord <> "" Then
                LogonUserNeedsPasword = True
            Else
                LogonUserNeedsPasword = False
            End If
        Else
            LogonUserNeedsPasword = True
        End If
    End Function
    ''' <summary>
    ''' True only when ClsUsers.GetDefaultID returns a non-empty Guid. Any exception during the
    ''' lookup yields False instead of propagating. setDatabase uses this result to decide whether
    ''' to drop the remembered last user.
    ''' </summary>
    Public Function HasDefaultUser() As Boolean
        Try
            Dim DefaultID As Guid = Guid.Empty
            Dim ClsUsers As New ClsUsers
            DefaultID = ClsUsers.GetDefaultID
            If DefaultID <> Guid.Empty Then
                HasDefaultUser = True
            Else
                HasDefaultUser = False
            End If
        Catch ex As Exception
            HasDefaultUser = False
        End Try
    End Function
    ''' <summary>
    ''' StrUser must be a Guid string. An empty string returns False without a lookup. A malformed
    ''' string, e.g. "abc", makes the Guid constructor throw, and the Catch turns that into False.
    ''' </summary>
    Public Function logonUserExist(ByVal StrUser As String) As Boolean
        Try
            Dim UserID As Guid = Guid.Empty
            If StrUser <> "" Then
                UserID = New Guid(StrUser)
                Dim TmpUser As New ClsUsers
                If TmpUser.Fetch(UserID) Then
                    logonUserExist = True
                Else
                    logonUserExist = False
                End If
            Else
                logonUserExist = False
            End If
        Catch ex As Exception
            logonUserExist = False
        End Try
    End Function
    Public Function logonSimple() As System.Guid
        ' Before the selection dialog is shown, users whose usergroupID matches no row in
        ' usergroups are deleted, so the dialog cannot offer a user whose group fetch in setUser
        ' would fail.
        ClsGlobal.QueryNoView("delete * from users where  usergroupID not in  (select usergroupID from usergroups)", "")

        Dim ClsUsers As New ClsUsers
        Dim TmpScrUsersSelection As New ScrUsersSelection
        ' In WPF a window can only be set as Owner after it has been shown, so during startup the
        ' dialog opens without an owner.
        If Me.IsLoaded Then
            TmpScrUsersSelection.Owner = Me
        End If

        TmpScrUsersSelection.ShowDialog()
        ' Guid.Empty tells the caller that the dialog was cancelled.
        If TmpScrUsersSelection.ReturnOk Then
            Dim UserID As Guid = TmpScrUsersSelection.UserID
            logonSimple = UserID
        Else
            logonSimple = Guid.Empty
        End If
    End Function
    ''' <summary>
    ''' UserID is ByRef. On entry it preselects the logon name shown in the dialog, which stays
    ''' empty if the user is not found. On success it is overwritten with the UserID the dialog
    ''' reports, which can be a different user from the one passed in.
    ''' </summary>
    Public Function LogonAskPassword(ByRef UserID As Guid) As Boolean
        'return true is password is true. Otherwise false
        Dim Logon As String = ""
        Dim TmpUsers As New ClsUsers
        If TmpUsers.Fetch(UserID) Then
            Logon = TmpUsers.Logon
        End If
        Dim TmpScreenLogon As New ScreenLogon
        If Me.IsLoaded Then
            TmpScreenLogon.Owner = Me
        End If
        TmpScreenLogon.SetLogon(Logon)
        TmpScreenLogon.ShowDialog()
        ' The dialog signals success only by its Tag being the string "OK". Any other Tag,
        ' including Nothing when the window is simply closed, counts as failure.
        If TmpScreenLogon.Tag = "OK" Then
            UserID = TmpScreenLogon.UserID
            LogonAskPassword = True
        Else
            LogonAskPassword = False
        End If
    End Function
    ''' <summary>
    ''' Copies the user and their group into the shared user object and returns True, or returns
    ''' False when the user id cannot be fetched. Non-administrator groups copy their rights flags
    ''' and rebuild the forbidden website and word lists from the group's join tables. Administrator
    ''' groups clear both lists and get full rights. If the group record cannot be fetched, the
    ''' group fields keep their previous values.
    ''' </summary>
    Public Function setUser(ByVal TmpUserID As Guid)
        Dim AllowedForbidden As Boolean
        Dim AllowedWords As Boolean
        Dim Forbidden As String
        Dim ForbiddenWord As String
        Dim ClsUsers As New ClsUsers
        If ClsUsers.Fetch(TmpUserID) Then
            user.UserID = ClsUsers.UserID
            user.UserName = ClsUsers.FirstName & " " & ClsUsers.Name
            user.UserGroupID = ClsUsers.UserGroupID

            ' The status text shows FirstName and Name joined by a single space.
            TxtUser.Text = user.UserName
        Else
            Return False
        End If
        Dim ClserUserGroups As New ClsUserGroups
        If ClserUserGroups.Fetch(ClsUsers.UserGroupID) Then
            user.Administrator = ClserUserGroups.Administrator
            If user.Administrator = False Then
                user.ForbiddenIsAllowed = ClserUserGroups.ForbiddenIsAllowed
                user.EveryThingExceptThis = ClserUserGroups.EveryThingExceptThis
                user.CanAddFavorites = (ClserUserGroups.UserCanAddPrivateLinks)
                ' For non-administrators, PrivateItem simply mirrors CanAddFavorites.
                If user.CanAddFavorites Then
                    user.PrivateItem = True
                Else
                    user.PrivateItem = False
                End If

                'The Forbidden sites
                Forbidden = " SELECT Forbidden.Url, GroupToForbidden.UserGroupID "
                Forbidden = Forbidden & " FROM Forbidden INNER JOIN GroupToForbidden ON Forbidden.ForBiddenID = GroupToForbidden.ForbiddenID "
                ' The group id is embedded as an Access Guid literal in the form {guid {...}},
                ' which is how the Jet SQL dialect compares a Guid column in a WHERE clause.
                Forbidden = Forbidden & " WHERE (((GroupToForbidden.UserGroupID)={guid {" & user.UserGroupID.ToString & "}}))"
                Dim ClsForbidden As New ClsForbidden
                ClsForbidden.SqlSpecial = Forbidden
                Dim sqlForbidden As DataView = ClsForbidden.GetListForbidden("")
                ' The lists are cleared before filling, so a previous user's entries do not carry
                ' over when setUser runs again, for example after registration or a database
                ' switch.
                user.ForBiddenWebsites.Clear()

                For i As Integer = 0 To sqlForbidden.Count - 1
                    ' Each stored Url is wrapped in ClsUrl with options.Mapicons, and only its
                    ' NameNaked value is added. The list therefore holds ClsUrl's form of each
                    ' address, not the raw column text.
                    Dim TmpUrl As New ClsUrl(CStr(sqlForbidden(i)("Url")), options.Mapicons)
                    user.ForBiddenWebsites.Add(TmpUrl.NameNaked)
                Next
                'the forbidden words
                ForbiddenWord = " SELECT ForbiddenWords.Word, GroupToForbiddenWords.UserGroupID "
                ForbiddenWord = ForbiddenWord & " FROM ForbiddenWords INNER JOIN GroupToForbiddenWords ON ForbiddenWords.ForbiddenWordID = GroupToForbiddenWords.ForbiddenWordID "
                ForbiddenWord = ForbiddenWord & " WHERE (((GroupToForbiddenWords.UserGroupID)={guid {" & user.UserGroupID.ToString & "}}))"
                Dim ClsForbiddenWords As New ClsForbiddenWords
                ClsForbiddenWords.SqlSpecial = ForbiddenWord
                ' sqlForbidden is reused to hold the word query result.
                sqlForbidden = ClsForbiddenWords.GetListForbiddenWords("")
                user.ForBiddenWords.Clear()
                For i As Integer = 0 To sqlForbidden.Count - 1
                    ' Rows whose Word is DBNull are skipped, so the word list can be shorter than
                    ' the row count.
                    If IsDBNull(sqlForbidden(i)("Word")) = False Then
                        user.ForBiddenWords.Add(CStr(sqlForbidden(i)("Word")))
                    End If
                Next
            Else
                user.ForBiddenWebsites.Clear()
                user.ForBiddenWords.Clear()
                ' Administrator groups end with empty block lists, favorites allowed and
                ' PrivateItem False. ForbiddenIsAllowed and EveryThingExceptThis keep whatever
                ' values they had before.
                user.Administrator = True
                user.CanAddFavorites = True
                user.PrivateItem = False
            End If
        End If

        ' The refresh and panel hiding run for every fetched user, including when the group fetch
        ' fails.
        Refresh.AllRefresh()
        HidePaneles()
        ' The license check runs after the group rights are copied, so it overrides them. A
        ' limited installation never grants administrator or favorites rights, even to an
        ' administrator group.
        If CommonFunctions.Limmited Then
            user.CanAddFavorites = False
            user.Administrator = False
            user.EveryThingExceptThis = True
        End If
        setUser = True
    End Function
    ''' <summary>
    ''' Runs registration with its screen shown, then reapplies the current user, so the Limmited
    ''' value set by the registration check takes effect on the user's rights.
    ''' </summary>
    Public Sub registration()
        RegistrationAlbatross(True)
        setUser(user.UserID)
    End Sub
    ''' <summary>
    ''' Resets Limmited to False, then sets the license state by platform. On Win32NT a ClsSecurity
    ''' is created, and its registration dialog runs only when ShowScreen is True. A registered copy
    ''' hides the registration menu. An unregistered copy shows the menu, increments the use counter
    ''' through AddOne, and becomes limited once Counter exceeds MaxTimeuse. On other platforms the
    ''' menu is hidden and Limmited stays False.
    ''' </summary>
    Public Sub RegistrationAlbatross(ByVal ShowScreen As Boolean)

        Dim ClsSecurity As Albatross.Security.ClsSecurity
        CommonFunctions.Limmited = False
        Dim ENV As System.OperatingSystem = System.Environment.OSVersion
        Select Case ENV.Platform
            Case PlatformID.Win32NT

                ClsSecurity = New Albatross.Security.ClsSecurity(Albatross.Security.ClsSecurity.EnumApplicationType.MicroSoftAccess, ShowScreen)
                If ShowScreen Then
                    ClsSecurity.DoTheRegistration()
                End If

                If ClsSecurity.CheckIFRegisteredVersion = True Then
                    TxtLicence.Text = "Registered Professional Version"
                    MnuRegistration.Visibility = Windows.Visibility.Collapsed
                    CommonFunctions.Limmited = False
                Else
                    TxtLicence.Text = "Professional Edition Windows. Registration Required "
                    ' This test reads the counter before AddOne, so this run's increment only
                    ' counts at the next check. Example: with MaxTimeuse 30, Counter 30 is not
                    ' limited but is raised to 31, and the next run is limited.
                    If ClsSecurity.Counter > ClsSecurity.MaxTimeuse Then
                        CommonFunctions.Limmited = True
                        TxtLicence.Text = "Professional Edition Windows. Registration Required"
                    End If

                    MnuRegistration.Visibility = Windows.Visibility.Visible
                    ClsSecurity.AddOne()
                End If

            Case Else

                MnuRegistration.Visibility = Windows.Visibility.Collapsed
                TxtLicence.Text = "Home Editon Windows Free Version, no limits"
        End Select
    End Sub
    ''' <summary>
    ''' When AddToMapToLink returns True, the last tab in ColTabItems is selected and given
    ''' priority.
    ''' </summary>
    Public Function openMapSelection(ByVal MapID As Guid) As Boolean
        If AddToMapToLink(MapID) Then
            ColTabItems.BasicTabControl.SelectedIndex = ColTabItems.Count - 1
            setPriority(ColTabItems.Count - 1)
        End If
    End Function
    Public Sub Selection_Program()
    End Sub
    Public Sub Selection_SearchPage()

    End Sub

    ''' <summary>
    ''' Reuses the first open History edit tab if there is one, selecting it and returning.
    ''' Otherwise it adds a History tab, selects it as the last tab and gives it priority. Repeated
    ''' calls through this method therefore never open a second History tab.
    ''' </summary>
    Public Sub History()
        For i As Integer = 0 To ColTabItems.Count - 1
            If ColTabItems(i).ControlType = TypeControl.EditControl AndAlso ColTabItems(i).EditType = EnmEditType.Historory Then
                ColTabItems.BasicTabControl.SelectedIndex = i
                Exit Sub
            End If
        Next
        Dim TempTabItem As New TabItem
        TempTabItem.ControlType = TypeControl.EditControl
        TempTabItem.EditType = EnmEditType.Historory
        TempTabItem.Caption = "History"
        ColTabItems.AddAndLoad(TempTabItem)
        ColTabItems.BasicTabControl.SelectedIndex = ColTabItems.Count - 1
        setPriority(ColTabItems.Count - 1)
    End Sub
    ''' <summary>
    ''' Uses the same reuse-or-add pattern as History, matching only on the TabsOverview control
    ''' type. openTabsOverview below always adds a new overview tab without this check.
    ''' </summary>
    Public Sub overview()
        For i As Integer = 0 To ColTabItems.Count - 1
            If ColTabItems(i).ControlType = TypeControl.TabsOverview Then
                ColTabItems.BasicTabControl.SelectedIndex = i
                Exit Sub
            End If
        Next
        Dim TempTabItem As New TabItem
        TempTabItem.ControlType = TypeControl.TabsOverview
        TempTabItem.Caption = "Overview"
        ColTabItems.AddAndLoad(TempTabItem)
        ColTabItems.BasicTabControl.SelectedIndex = ColTabItems.Count - 1
        setPriority(ColTabItems.Count - 1)
    End Sub

    ''' <summary>
    ''' Toggles full screen. A borderless window (WindowStyle None) is taken as full screen being
    ''' on, so the flag is switched off; any other style switches it on. SetScreen then applies
    ''' options.FullScreen to the window.
    ''' </summary>
    Public Sub Full()
        If Me.WindowStyle = Windows.WindowStyle.None Then
            options.FullScreen = False
        Else
            options.FullScreen = True
        End If
        SetScreen()
    End Sub

    ''' <summary>
    ''' Only WindowStyle changes here; WindowState, size and position are left as they are.
    ''' </summary>
    Public Sub SetScreen()
        If options.FullScreen Then
            Me.WindowStyle = Windows.WindowStyle.None
        Else
            Me.WindowStyle = Windows.WindowStyle.ThreeDBorderWindow
        End If
    End Sub
    ''' <summary>
    ''' Fetches the search robot and returns False when it is not found. If RemoveTabs is set, tabs
    ''' are first cleared through clearAll(False). If a WebBrowser tab already shows the robot's
    ''' Url, that tab is selected and False is returned. Otherwise a MultipleView tab named after
    ''' the robot is added, selected and given priority, and True is returned.
    ''' </summary>
    Public Function openSearchRobotsSelection(ByVal searchRobotID As Guid) As Boolean
        Dim TempTest As New ClsSearchRobots
        If TempTest.Fetch(searchRobotID) Then
            If TempTest.RemoveTabs Then
                ColTabItems.clearAll(False)
            End If
            Dim i As Integer = ColTabItems.getLoadIndex(TempTest.Url, TypeControl.WebBrowser)
            If i >= 0 Then
                ColTabItems.BasicTabControl.SelectedIndex = i
                Return False
            End If
            Dim tempTabItem As New TabItem
            tempTabItem.ControlType = TypeControl.MultipleView
            ' MultiViewType and MultiViewGuid are set on the shared ColTabItems, not on the tab,
            ' right before AddAndLoad. They keep these values after the call.
            ColTabItems.MultiViewType = MultiviewType.SearchPage
            ColTabItems.MultiViewGuid = searchRobotID
            tempTabItem.Caption = TempTest.Name
            ColTabItems.AddAndLoad(tempTabItem)
            ColTabItems.BasicTabControl.SelectedIndex = ColTabItems.Count - 1
            setPriority(ColTabItems.Count - 1)
            Return True
        End If
        Return False
    End Function
    Public Sub openTabsOverview()
        Dim tempTabItem As New TabItem
        tempTabItem.ControlType = TypeControl.TabsOverview
        tempTabItem.Caption = "Overview"
        ColTabItems.AddAndLoad(tempTabItem)
        ColTabItems.BasicTabControl.SelectedIndex = ColTabItems.Count - 1
        setPriority(ColTabItems.Count - 1)
    End Sub

    Public Sub openPassWordScreen()
        AddUserControl(EnmEditType.PsWds, "Passwords", "Key")
    End Sub

    ''' <summary>
    ''' Upgrades the database schema in place. The ScreenSettings Version column is added on every
    ''' call. Then, while options.Version is below 10000, each listed column and the Browsers table
    ''' are added, and options.Version is set to 10000 so later opens skip the block. Each statement
    ''' runs on its own and its errors are swallowed. A column that already exists makes Access
    ''' reject the ALTER, so it is skipped and the rest still run.
    ''' </summary>
    Public Sub correctionDatabase()
        addField("ALTER TABLE ScreenSettings  ADD COLUMN Version Number ")
        Dim VersionNr As Integer = 10000
        If options.Version < VersionNr Then
            ' These three statements use inline Try blocks that behave the same as addField.
            Try
                ClsGlobal.QueryNoView(" ALTER TABLE Search  ADD COLUMN Checked Bit ", "")
            Catch
            End Try
            Try
                ClsGlobal.QueryNoView(" ALTER TABLE PsWds  ADD COLUMN Hint TEXT(100) ", "")
            Catch
            End Try
            Try
                ClsGlobal.QueryNoView(" ALTER TABLE History  ADD COLUMN NameUrl TEXT(100) ", "")
            Catch
            End Try
            addField("ALTER TABLE SearchFeed  ADD COLUMN Website TEXT(250) ")
            addField("ALTER TABLE SearchFeed  ADD COLUMN UrlSearchNext TEXT(250) ")
            addField("ALTER TABLE ScreenSettings  ADD COLUMN AlbatrossWebsite Bit ")
            addField("ALTER TABLE ScreenSettings  ADD COLUMN Code TEXT(10) ")
            addField("ALTER TABLE ScreenSettings  ADD COLUMN CodeText TEXT(30) ")
            addField("ALTER TABLE ScreenSettings  ADD COLUMN FTPAddress TEXT(150) ")
            addField("ALTER TABLE ScreenSettings  ADD COLUMN logon TEXT(50) ")
            addField("ALTER TABLE ScreenSettings  ADD COLUMN Pswd TEXT(50) ")
            addField("ALTER TABLE ScreenSettings  ADD COLUMN DatabaseGuid TEXT(40) ")
            addField("ALTER TABLE ScreenSettings  ADD COLUMN ViewWebCloud Number ")
            addField("ALTER TABLE ScreenSettings  ADD COLUMN ViewContacts  Number ")


            addField("ALTER TABLE favorites  ADD COLUMN ExcludeCloudWeb Bit ")

            addField("ALTER TABLE ScreenSettings  ADD COLUMN PhoneExe TEXT(150) ")
            addField("ALTER TABLE ScreenSettings  ADD COLUMN PhoneCommand TEXT(50) ")
            addField("ALTER TABLE ScreenSettings  ADD COLUMN MapDocuments TEXT(150) ")
            addField("ALTER TABLE ScreenSettings  ADD COLUMN CheckCloudWebsite Bit ")
            addField("ALTER TABLE ScreenSettings  ADD COLUMN StartPage TEXT(150) ")

            addField("ALTER TABLE Contacts  ADD COLUMN ExcludeCloudWebsite Bit ")
            addField("ALTER TABLE ContactDetail  ADD COLUMN ExcludeCloudWebsite Bit ")
            addField("ALTER TABLE ContactDetail  ADD COLUMN ImageUrl TEXT(250) ")

            addField("ALTER TABLE ScreenSettings  ADD COLUMN HideButtonOtherBrowser Bit ")
            addField("ALTER TABLE favorites  ADD COLUMN ImageBlock TEXT(255) ")
            addField("ALTER TABLE Contacts  ADD COLUMN ImageBlock TEXT(255) ")
            addField("ALTER TABLE ScreenSettings  ADD COLUMN CloudType Number ")
            addField("ALTER TABLE ScreenSettings  ADD COLUMN ColorClouds TEXT(50)")
            addField("ALTER TABLE ScreenSettings  ADD COLUMN HtmlPage TEXT(100)")

            addField("ALTER TABLE favorites  ADD COLUMN CloudNewWindow Bit  ")
            addField("ALTER TABLE ContactDetail  ADD COLUMN CloudNewWindow  Bit ")

            addField("ALTER TABLE ScreenSettings  ADD COLUMN CloudPassWord  TEXT(50) ")
            addField("ALTER TABLE ScreenSettings  ADD COLUMN CloudUrl   TEXT(250) ")

            addField("ALTER TABLE ScreenSettings  ADD COLUMN CloudsXMLFileName   TEXT(250) ")
            addField("ALTER TABLE ScreenSettings  ADD COLUMN CloudsHTMLFileName   TEXT(250) ")
            addField("ALTER TABLE ScreenSettings  ADD COLUMN SearchTabUrl   TEXT(250) ")
            addField("ALTER TABLE ScreenSettings  ADD COLUMN CloudsMap   TEXT(250) ")

            addField("ALTER TABLE MultipleLink  ADD COLUMN OneTabView  Bit ")
            addField("ALTER TABLE SearchRobots  ADD COLUMN DualView  Bit ")
            addField("ALTER TABLE SearchRobots  ADD COLUMN DualWidth  Number ")


            addField("ALTER TABLE favorites  ADD COLUMN WidthTab  Number ")
            addField("ALTER TABLE SearchRobots  ADD COLUMN WidthTab  Number ")
            addField("ALTER TABLE RssFeed  ADD COLUMN WidthTab  Number ")
            addField("ALTER TABLE Map  ADD COLUMN WidthTab  Number ")
            addField("ALTER TABLE Clouds  ADD COLUMN WidthTab  Number ")
            addField("ALTER TABLE ScreenSettings  ADD COLUMN WidthTabNormal  Number ")
            addField("ALTER TABLE ScreenSettings  ADD COLUMN WidthTabMobile  Number ")
            addField("ALTER TABLE ScreenSettings  ADD COLUMN ScreenMax Bit ")
            addField("ALTER TABLE ScreenSettings  ADD COLUMN Startup Bit ")
            addField("ALTER TABLE ScreenSettings  ADD COLUMN ScreenWidth Number ")
            addField("ALTER TABLE ScreenSettings  ADD COLUMN ScreenHeight Number ")
            addField("ALTER TABLE ScreenSettings  ADD COLUMN ScreenTop Number ")
            addField("ALTER TABLE ScreenSettings  ADD COLUMN ScreenLeft Number ")
            addField("ALTER TABLE RssFeed  ADD COLUMN AutoOpenlinks Bit ")
            addField("ALTER TABLE MultipleLink  ADD COLUMN FitOnePage Bit ")

            addField("ALTER TABLE SearchRobots  ADD COLUMN ImageBlock TEXT(255) ")
            addField("ALTER TABLE Clouds  ADD COLUMN ImageBlock TEXT(255) ")
            addField("ALTER TABLE MultipleLink  ADD COLUMN ImageBlock TEXT(255) ")
            addField("ALTER TABLE WindowsProgram  ADD COLUMN ImageBlock TEXT(255) ")
            addField("ALTER TABLE MultipleSearch  ADD COLUMN ImageBlock TEXT(255) ")
            addField("ALTER TABLE RssFeed  ADD COLUMN ImageBlock TEXT(255) ")
            addField("ALTER TABLE Map  ADD COLUMN ImageBlock TEXT(255) ")

            addField("ALTER TABLE SearchRobots  ADD COLUMN DefaultValue Bit ")
            addField("ALTER TABLE RssFeedItem  ADD COLUMN Speak Bit ")
            addField("ALTER TABLE RssFeedItem  ADD COLUMN RssFeedID Guid ")
            addField("ALTER TABLE MultipleLink  ADD COLUMN LinksSameTab Bit")
            addField("ALTER TABLE MultipleLink  ADD COLUMN OneTabItems Number")
            addField("ALTER TABLE Favorites  ADD COLUMN Hidden Bit")
            addField("ALTER TABLE SearchRobots ADD COLUMN Hidden Bit")
            addField("ALTER TABLE MultipleSearch ADD COLUMN Hidden Bit")
            addField("ALTER TABLE Clouds ADD COLUMN Hidden Bit")
            ' Favorites Hidden is also added a few lines above. Access rejects the second ALTER
            ' for an existing column and addField discards the error, so the repeat has no effect.
            addField("ALTER TABLE Favorites ADD COLUMN Hidden Bit")
            addField("ALTER TABLE RssFeed ADD COLUMN Hidden Bit")
            addField("ALTER TABLE RssFeed ADD COLUMN MaxState Bit")
            addField("ALTER TABLE RssFeed ADD COLUMN heightScreen Number")
            addField("ALTER TABLE Map ADD COLUMN Hidden Bit")

            addField("ALTER TABLE WindowsProgram ADD COLUMN Hidden Bit")
            addField("ALTER TABLE WindowsProgram ADD COLUMN FavoriteID Bit")
            addField("ALTER TABLE MultipleSearch_To_Search ADD COLUMN FavoriteID Guid")


            ' The table is created with its key and its columns are added one by one, each through
            ' addField, so an existing table or column is skipped.
            addField("CREATE TABLE Browsers (BrowserID Guid)")
            addField("ALTER TABLE Browsers ADD COLUMN BrowserName  TEXT(50)")
            addField("ALTER TABLE Browsers ADD COLUMN Executable  TEXT(255)")
            addField("ALTER TABLE Browsers ADD COLUMN Download  TEXT(255)")
            addField("ALTER TABLE Browsers ADD COLUMN RegistryKey  TEXT(255)")

            addField("ALTER TABLE Favorites ADD COLUMN Checked  Bit")
            addField("ALTER TABLE Favorites ADD COLUMN SearchInSite  TEXT(255)")
            addField("ALTER TABLE Favorites ADD COLUMN NewWindowSametab  Bit")
            addField("ALTER TABLE Clouds ADD COLUMN NewWindowSametab  Bit")
            addField("ALTER TABLE Favorites ADD COLUMN ExcludeMultiSearh  Bit")

            addField("ALTER TABLE ScreenSettings ADD COLUMN VisibleSearchPlus  Bit")
            addField("ALTER TABLE ScreenSettings ADD COLUMN VisibleExtraFunctions  Bit")
            addField("ALTER TABLE ScreenSettings ADD COLUMN VisibleMix  Bit")
            addField("ALTER TABLE Usergroups ADD COLUMN Guest  Bit")
            addField("ALTER TABLE Users ADD COLUMN DefaultValue Bit")

            addField("ALTER TABLE RssFeedItem ADD COLUMN Sequence Number")
            addField("ALTER TABLE RssFeedRoot ADD COLUMN Sequence Number")
            addField("ALTER TABLE RssFeedItem ADD COLUMN Keep Bit")

            addField("ALTER TABLE RssFeedItem ADD COLUMN FontColor TEXT(255)")
            addField("ALTER TABLE RssFeedItem ADD COLUMN FontSizeText Number")

            addField("ALTER TABLE RssFeedItem ADD COLUMN ItemVisible Bit")

            addField("ALTER TABLE RssFeedItem ADD COLUMN ItemBorder Number")
            addField("ALTER TABLE RssFeedItem ADD COLUMN ItemBorderColor TEXT(255)")
            addField("ALTER TABLE RssFeedItem ADD COLUMN ItemBorderBackground TEXT(255)")
            addField("ALTER TABLE RssFeedItem ADD COLUMN ItemImage TexT(255)")
            addField("ALTER TABLE RssFeedItem ADD COLUMN TargetLink Text(255)")
            addField("ALTER TABLE RssFeedItem ADD COLUMN ImageSource Text(255)")

            addField("ALTER TABLE RssFeedItem ADD COLUMN FillUniform Bit")


            addField("ALTER TABLE RssFeed ADD COLUMN Encoding Text(50)")
            addField("ALTER TABLE RssFeedRoot ADD COLUMN Encoding Text(50)")

            addField("ALTER TABLE ScreenSettings ADD COLUMN RssFeedRefreshSeconds  Number")
            addField("ALTER TABLE favorites  ADD COLUMN OpenRssFeeds  Bit ")

            addField("ALTER TABLE SearchRobots ADD COLUMN OpenRssFeeds Bit")
            addField("ALTER TABLE RssFeed ADD COLUMN GroupIdentifier Guid")

            addField("ALTER TABLE RssFeed ADD COLUMN HiddenMenu Bit")
            addField("ALTER TABLE RssFeed ADD COLUMN Home Bit")
            addField("ALTER TABLE RssFeed ADD COLUMN SchemaColor Text(50)")
            addField("ALTER TABLE RssFeedItem ADD COLUMN ReadInvisible Bit")

            addField("ALTER TABLE RssFeed  ADD COLUMN Logon  Text(50) ")
            ' Password and ChannelFeed are written in brackets so Access accepts them as column
            ' names; Password is a reserved word in Access SQL.
            addField("ALTER TABLE RssFeed  ADD COLUMN [Password]  Text(50) ")
            addField("ALTER TABLE RssFeed  ADD COLUMN Channel  Text(100) ")
            addField("ALTER TABLE RssFeed  ADD COLUMN [ChannelFeed]  Bit ")

            addField("ALTER TABLE RssFeedItem ADD COLUMN ExpanderFeedUrl Text(255)")
            addField("ALTER TABLE RssFeedItem ADD COLUMN ExpanderTitle Text(100)")
            addField("ALTER TABLE RssFeedItem ADD COLUMN ExpanderExpanded Bit")

            addField("ALTER TABLE RssFeedItem ADD COLUMN ExpanderWebService Bit")

            addField("ALTER TABLE RssFeed ADD COLUMN PictureTop Text(250)")
            addField("ALTER TABLE RssFeed ADD COLUMN PictureBackGround Text(250)")
            addField("ALTER TABLE RssFeed ADD COLUMN Webservice Bit")
            addField("ALTER TABLE RssFeedItem ADD COLUMN ExpandeEncode  Text(50)")

            addField("ALTER TABLE RssFeedRoot ADD COLUMN MergeFeed Text(250)")
            addField("ALTER TABLE RssFeedRoot ADD COLUMN MergeSequence Number")

            addField("ALTER TABLE RssFeed ADD COLUMN SearchUrl Text(250)")
            addField("ALTER TABLE RssFeed ADD COLUMN SearchFeed Bit")
            addField("ALTER TABLE RssFeed ADD COLUMN KeepItem Bit")

            addField("ALTER TABLE Website ADD COLUMN TopBackGround Text(50)")
            addField("ALTER TABLE Website ADD COLUMN TopForeGround Text(50)")
            addField("ALTER TABLE Website ADD COLUMN FrameBackground Text(50)")

            addField("ALTER TABLE Website ADD COLUMN StartPicturue Text(250)")
            addField("ALTER TABLE Website ADD COLUMN StartPicturueUrl Text(250)")

            addField("ALTER TABLE Website ADD COLUMN BorderRssFeedColor Text(50)")

            addField("ALTER TABLE RssFeed ADD COLUMN IconFeed Text(250)")

            addField("ALTER TABLE RssFeed ADD COLUMN TargetLink Text(50)")
            addField("ALTER TABLE RssFeed ADD COLUMN FontSize Number")

            addField("ALTER TABLE RssFeed ADD COLUMN VisibleDate Bit")
            addField("ALTER TABLE RssFeed ADD COLUMN VisibleAuthor Bit")

            addField("ALTER TABLE RssFeed ADD COLUMN AddToReaderButton Bit")

            addField("ALTER TABLE Translations ADD COLUMN TransAddToReader Text(50)")
            addField("ALTER TABLE Translations ADD COLUMN TransNextRss Text(50)")
            addField("ALTER TABLE Translations ADD COLUMN TransPreviousRss Text(50)")
            addField("ALTER TABLE Translations ADD COLUMN TransNextTen Text(50)")
            addField("ALTER TABLE RssFeed ADD COLUMN SearchFeedID Guid")
            Dim Specials As New ClsPageSpecial
            ' The version is stored only after every statement has run. If an exception escapes
            ' before this line, options.Version stays below 10000 and the whole block runs again
            ' on the next open.
            options.Version = VersionNr
        End If
    End Sub
    ''' <summary>
    ''' Runs one statement and discards any exception, so every failing statement is silently
    ''' skipped whatever the cause. This lets correctionDatabase be called on every database open.
    ''' </summary>
    Public Sub addField(ByVal Sql As String)
        Try
            ClsGlobal.QueryNoView(Sql, "")
        Catch

        End Try

    End Sub
    ''' <summary>
    ''' Switches the application to options.Database. If a .ALB file is missing, the user picks
    ''' another file and encryption is turned off; cancelling the dialog closes the application. The
    ''' file path is decrypted when options.Encryption is set and then tested, and on failure the
    ''' previous file is restored and a message shown. On success options are reloaded, the schema
    ''' is upgraded, cached panels are unloaded and a user is logged on.
    ''' </summary>
    Public Sub setDatabase(ByVal Startup As Boolean, Optional ByVal NewDatabaseName As String = "")
        Dim OldDatabase As String
        ' The extension check ignores case through ToUpper, e.g. "data.alb" gives ".ALB". Paths
        ' with other extensions skip the existence check.
        If Path.GetExtension(options.Database.ToUpper) = ".ALB" Then
            If Not File.Exists(options.Database) Then
                If CommonLib.Dialog.OpenFileDialog("Alb", "Albatross Database", options.MapDocuments) Then
                    options.Database = CommonLib.Dialog.FileName
                    options.Encryption = False
                Else
                    closeApplication()
                End If
            End If
        End If

        ' RssFeedActionSelection is unloaded here before the switch, and again after it together
        ' with the other panels.
        If Not RssFeedActionSelection Is Nothing Then
            RssFeedActionSelection.Unload()
        End If

        ' The current file is kept so it can be restored if the new one fails TestConnection,
        ' which leaves the application on the database that worked.
        OldDatabase = ClsGlobal.MSAccesFile
        If options.Encryption Then
            Dim Tmp As New CryptoCore
            ClsGlobal.MSAccesFile = Tmp.DecryptString(options.Database)
        Else
            ClsGlobal.MSAccesFile = options.Database
        End If

        If Not ClsGlobal.TestConnection() Then
            ClsGlobal.MSAccesFile = OldDatabase
            NorviTia.clsMessageBox.MessageBoxOK("Can't open the database. Change the connection data or try it again", "Connection Problem", If(Me.IsLoaded, Me, Nothing))
        Else
            ' The connection is closed before options.setCon and options.init are given the new
            ' connection string. correctionDatabase runs after init, so it compares the
            ' options.Version that init has just set up.
            ClsGlobal.CloseConnection()
            options.setCon(ClsGlobal.GetConnectionString)
            options.init()
            options.RssSearchWord = ""
            correctionDatabase()
            ' An empty NewDatabaseName leaves options.NameDatabase unchanged.
            If Not NewDatabaseName = "" Then
                options.NameDatabase = NewDatabaseName
            End If

            ' Each selection panel that exists is unloaded after the switch; panels that are still
            ' Nothing are skipped.
            If Not FavoritesSelection Is Nothing Then
                FavoritesSelection.Unload()
            End If
            If Not SearchRobotsSelection Is Nothing Then
                SearchRobotsSelection.Unload()
            End If
            If Not MultipleLinkSelection Is Nothing Then
                MultipleLinkSelection.Unload()
            End If
            If Not CloudsSelection Is Nothing Then
                CloudsSelection.Unload()
            End If
            If Not RssFeedActionSelection Is Nothing Then
                RssFeedActionSelection.Unload()
            End If
            If Not MapSelection Is Nothing Then
                MapSelection.Unload()
            End If
            If Not WindowsProgramSelection Is Nothing Then
                WindowsProgramSelection.Unload()
            End If
            Refresh.AllRefresh()

            HidePaneles()
            'open diaolog for choosing a user
            If Not logonUserExist(options.LastUser) Or HasDefaultUser() Then

                options.LastUser = ""
            End If
            ' If logon fails for the remembered user, End stops the application at once, without
            ' going through closeApplication.
            If options.LastUser <> "" Then
                If Not logon(options.LastUser) Then
                    End
                End If
            Else

                ' This branch is reached only when LastUser is empty, so the condition is always
                ' True here. LastUser is then set to the id from logonGetFirstAdministrator, and
                ' that id is also used when a default user exists.
                If options.LastUser = "" Or Not logonUserExist(options.LastUser) Then
                    Dim TmpID As Guid = logonGetFirstAdministrator()
                    options.LastUser = TmpID.ToString
                End If
                If Not logon(options.LastUser) Then
                    End
                End If

            End If
            ' InitStartSettings runs both at startup and on later switches. OpenDefaultGroup is
            ' called only when Startup is False.
            InitStartSettings(True)
            If Not Startup Then
                OpenDefaultGroup()
            End If

        End If
    End Sub

End Class
