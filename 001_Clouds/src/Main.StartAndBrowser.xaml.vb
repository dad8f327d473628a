' Imports the user's Windows Favorites folder into groups, favorites and multiple-link records,
' and sets up the main window at start from the stored options. It also routes the browser menu
' commands to ColTabItems.BrowserAction and enables those menus by the kind of tab selected.
' InitStartSettings chooses the start image, calls FirstTime and then IconVisibility, and loads
' ScreenControls and CtrlNavHistory. Main_IsVisibleChanged opens the default group only while
' options.StartUp is True, and Main_Loaded sets it to False, so later visibility changes skip that
' step. Other members build an HTML page from a saved link group, copy the program folder and the
' clouds.alb database to a chosen folder, and open maintenance controls, most of them behind
' HasUserRights.
Imports System.Data.OleDb
Imports LorsaVex
Imports CommonLib
Imports System.Windows
Imports System.Windows.Automation
Imports System.Threading
Imports CommonLib.CommonFunctions
Imports Crm
Imports System.IO
Imports System.Windows.Forms
Imports NorviTia
Imports System.Linq
Imports System.Text
Imports UserControls

Partial Public Class Main
    Inherits System.Windows.Window

    ''' <summary>
    ''' Runs only after the user answers Yes. Each folder under the Favorites special folder becomes
    ''' a group named after the folder, and each .url file in it becomes a favorite in that group. A
    ''' folder that yields 2 to 6 favorites also gets a multiple-link record pointing at them.
    ''' Groups and favorites whose names already exist are fetched and reused, so they are not added
    ''' again.
    ''' </summary>
    Public Sub Loadfavorites()
        Try
            Dim AnsVal As Boolean
            AnsVal = clsMessageBox.MessageBoxYesNo("Do you want to import the favorite links from the Microsoft Internet Explorer in Albatross?", "Albatross Rss", Window.GetWindow(Me))
            If AnsVal = True Then

                ' The cursor goes back to Arrow after the outer Try, so it is restored both after
                ' a finished import and after an error.
                Cursor = System.Windows.Input.Cursors.Wait

                Dim FrmGroups As New ClsGroups
                Dim FrmFavorites As New ClsFavorites

                ' The user's Favorites special folder, as reported by Environment.GetFolderPath.
                Dim favoriteDir As String = Environment.GetFolderPath(Environment.SpecialFolder.Favorites)

                Dim di As New DirectoryInfo(favoriteDir)

                Dim Map As String
                Dim LstMapsFavorites As New List(Of String)

                ' The root goes into the list first, so .url files placed directly in Favorites
                ' are imported as well, under a group named after the root folder itself.
                LstMapsFavorites.Add(favoriteDir)

                '***** Subfolders
                For Each MapSub In di.GetDirectories("*.*", SearchOption.AllDirectories)

                    ' AllDirectories lists every nested folder, and each one becomes its own
                    ' group. The nesting is flattened: Favorites\News\Local becomes a group
                    ' "Local" beside a group "News".
                    LstMapsFavorites.Add(MapSub.FullName)

                Next

                For Each Map In LstMapsFavorites

                    ' Top level only, because every subfolder is visited on its own. Only Internet
                    ' shortcut files are taken.
                    Dim RS As System.Collections.ObjectModel.ReadOnlyCollection(Of String) = My.Computer.FileSystem.GetFiles(Map, FileIO.SearchOption.SearchTopLevelOnly, "*.url")

                    ' GetFileName on a folder path returns its last segment, for example
                    ' "...\Favorites\News" gives "News". Groups are matched on this name alone, so
                    ' two folders with the same name in different places share one group.
                    Dim favoritename As String = IO.Path.GetFileName(Map)

                    ' test adding the name in a group

                    If FrmGroups.ExistsGroupName(favoritename) = False Then
                        ' Clear runs before the new name is set, so values left from the previous
                        ' folder's group are not carried into the new record.
                        FrmGroups.Clear()
                        FrmGroups.GroupName = favoritename
                        FrmGroups.AddNew()

                    Else
                        Dim dv As DataView
                        ' Single quotes are doubled so that a folder name such as "Kid's links"
                        ' still forms a valid filter: GroupName ='Kid''s links'.
                        dv = FrmGroups.GetListGroups("GroupName ='" & favoritename.Replace("'", "''") & "'")
                        If dv.Count > 0 Then
                            ' After Fetch, FrmGroups.GroupID belongs to the existing group, and
                            ' the favorites and the multiple link below are attached to that
                            ' group.
                            FrmGroups.Fetch(CType(dv(0)("GroupId"), Guid))
                        End If
                    End If

                    ' Counts the favorites added or reused in this folder. A shortcut that throws
                    ' in the inner Try is not counted.
                    Dim i As Integer = 0

                    Dim firstFavorite As String

                    ' Holds the FavoriteID of each favorite in this folder, in file order, so that
                    ' they can be linked to a multiple link afterwards.
                    Dim LstguidFavorites As New List(Of Guid)

                    'folder
                    For v = 0 To RS.Count - 1

                        ' An error on one shortcut is caught here, so the remaining files of the
                        ' folder are still imported. The failing file is neither counted nor
                        ' linked.
                        Try

                            ' The favorite's name is the file name without its extension, for
                            ' example "Weather.url" gives "Weather". Names are checked across all
                            ' groups, so a same-named favorite from another folder is reused and
                            ' keeps its first group.
                            firstFavorite = IO.Path.GetFileNameWithoutExtension(RS(v))
                            If FrmFavorites.ExistsName(firstFavorite) = False Then
                                FrmFavorites.Clear()
                                ' Clear, then GetDefaulValues, reset the object before the name,
                                ' URL, user and group are filled in for the new record.
                                FrmFavorites.GetDefaulValues()
                                FrmFavorites.Name = firstFavorite

                                Dim convert As New tlxIni(RS(v))

                                ' Reads key URL from the INTERNETSHORTCUT section of the .url
                                ' file. An empty string is stored when the key is absent.
                                FrmFavorites.Url = convert.GetString("INTERNETSHORTCUT", "URL", String.Empty)
                                FrmFavorites.UserID = user.UserID
                                FrmFavorites.GroupID = FrmGroups.GroupID
                                FrmFavorites.AddNew()
                            Else
                                Dim dv As DataView
                                dv = FrmFavorites.GetListFavorites("Name ='" & firstFavorite.Replace("'", "''") & "'")
                                If dv.Count > 0 Then
                                    FrmFavorites.Fetch(CType(dv(0)("FavoriteID"), Guid))
                                End If
                            End If

                            ' FavoriteID holds either the new record's ID after AddNew or the
                            ' existing one's after Fetch.
                            LstguidFavorites.Add(FrmFavorites.FavoriteID)
                            i = i + 1

                        Catch ex As Exception

                            firstFavorite = firstFavorite

                        End Try

                    Next

                    ' Create grouping then more than 1 favorites
                    If i < 7 And i > 1 Then
                        ' Put the favorites in a group
                        Dim FrmMultipleLink As New ClsMultipleLink
                        Dim FrmMultipleLink_To_Link As New ClsMultipleLink_To_Link
                        ' A multiple link is created and filled only when no record has its name
                        ' yet. When the name already exists nothing is linked, so running the
                        ' import again does not duplicate the link rows.
                        If FrmMultipleLink.ExistsName(favoritename) = False Then
                            FrmMultipleLink.GetDefaulValues()
                            FrmMultipleLink.Name = favoritename
                            FrmMultipleLink.RemoveTabs = True
                            FrmMultipleLink.UserID = user.UserID
                            FrmMultipleLink.GroupID = FrmGroups.GroupID
                            FrmMultipleLink.AddNew()

                            For ii = 0 To LstguidFavorites.Count - 1

                                ' Clear on each pass, so every favorite gets its own
                                ' MultipleLink_To_Link row pointing at the new multiple link.
                                FrmMultipleLink_To_Link.Clear()
                                FrmMultipleLink_To_Link.MultipleLinkID = FrmMultipleLink.MutipleLinkID
                                FrmMultipleLink_To_Link.ReferenceID = LstguidFavorites.Item(ii)
                                FrmMultipleLink_To_Link.TypeLinkId = 1
                                FrmMultipleLink_To_Link.AddNew()
                            Next
                        End If

                    End If

                Next

                ' Reached only when the whole import ran. A failure elsewhere ends in the outer
                ' Catch, which shows it.
                clsMessageBox.MessageBoxOK("The favorite links from the Microsoft Internet Explorer are imported in Albatross?", "Albatross Rss", Me)

            End If
        Catch ex As Exception
            ' Shows the message of any error that escaped the inner handler. The cursor reset and
            ' refresh still follow.
            clsMessageBox.MessageBoxOK(ex.Message, "Error", Me)
        End Try
        Cursor = System.Windows.Input.Cursors.Arrow
        ' Refresh.AllRefresh also runs when the user answered No or an error occurred.
        Refresh.AllRefresh()
    End Sub

    ''' <summary>
    ''' Start is True only when the welcome message should be spoken. Any exception is swallowed at
    ''' the end, so a failure partway skips all the later steps, including FirstTime, IconVisibility
    ''' and the control loads.
    ''' </summary>
    Public Sub InitStartSettings(ByVal Start As Boolean)
        Try

            ' An empty SearchTabUrl gets a default value, which is then kept in options.
            If options.SearchTabUrl = "" Then
                options.SearchTabUrl = "HTTP://WWW.VENDORSITE.EXAMPLE/DefaultSearch.htm"
            End If

            Dim RS As String

            ' The start image is chosen in this order. An empty setting gives Clouds.png beside
            ' the executable, and an existing file is used as it is. A path without "HTTP" is
            ' tried in the database's folder under the same file name, and if it is not there
            ' Clouds.png is used. Anything else is treated as a web address.
            If options.ImageStart = "" Then
                RS = GetMapExecutable() & "Clouds.png"
            ElseIf System.IO.File.Exists(options.ImageStart) Then
                RS = options.ImageStart
            ElseIf InStr(1, options.ImageStart.ToUpper, "HTTP") = 0 Then
                Dim newmap As String = plusbar(IO.Path.GetDirectoryName(options.Database)) & IO.Path.GetFileName(options.ImageStart)

                If System.IO.File.Exists(newmap) Then
                    RS = newmap
                Else
                    RS = GetMapExecutable() & "Clouds.png"
                End If
            Else
                RS = options.ImageStart
            End If

            ' A bad path or an unreadable image is ignored here, so imgStart keeps its earlier
            ' source and the remaining start steps still run.
            Try

                Dim logo As New System.Windows.Media.Imaging.BitmapImage(New Uri(RS, UriKind.RelativeOrAbsolute))
                imgStart.Source = logo

            Catch
            End Try

            ' The window title changes only when a database name is set, but TxtDatabase is always
            ' set, to an empty string if need be.
            If options.NameDatabase <> "" Then
                Title = options.NameDatabase
            End If

            TxtDatabase.Text = options.NameDatabase
            TxtUser.Text = user.UserName

            If Start Then
                speaker.Speak(options.WelcomeMessage)
            End If

            ' FirstTime fills in DatabaseGuid and Code before the menus and saved controls are
            ' loaded.
            FirstTime()

            IconVisibility()
            ScreenControls.load()
            CtrlNavHistory.load()

        Catch ex As Exception
            ex = ex
        End Try
    End Sub

    ''' <summary>
    ''' The history menu follows HistoryKeep. With HideEmptyGroups on, each menu pair (the
    ''' StackPanel and its image) is shown only when the HasItems of its data class returns True.
    ''' With it off, the pairs set in the Else branch are all made visible.
    ''' </summary>
    Public Sub IconVisibility()

        If options.HistoryKeep = True Then
            ImgmnuHistory.Visibility = Windows.Visibility.Visible
            StpmnuHistory.Visibility = Windows.Visibility.Visible
        Else
            ImgmnuHistory.Visibility = Windows.Visibility.Collapsed
            StpmnuHistory.Visibility = Windows.Visibility.Collapsed
        End If

        Dim VisibleGroups As Integer

        If options.HideEmptyGroups = True Then

            ' Each check creates a new data object only to ask HasItems, so each call of this
            ' method queries every list again.
            Dim FrmSearchRobot As New ClsSearchRobots
            If FrmSearchRobot.HasItems = False Then
                StpMnuSearchPage.Visibility = Windows.Visibility.Collapsed
                ImgMnuSearchPage.Visibility = Windows.Visibility.Collapsed
            Else
                StpMnuSearchPage.Visibility = Windows.Visibility.Visible
                ImgMnuSearchPage.Visibility = Windows.Visibility.Visible
                VisibleGroups = VisibleGroups + 1
            End If

            Dim FrmCloud As New ClsClouds
            If FrmCloud.HasItems = False Then
                StpMnuClouds.Visibility = Windows.Visibility.Collapsed
                ImgMnuClouds.Visibility = Windows.Visibility.Collapsed
            Else
                StpMnuClouds.Visibility = Windows.Visibility.Visible
                ImgMnuClouds.Visibility = Windows.Visibility.Visible
                VisibleGroups = VisibleGroups + 1
            End If

            Dim FrmFavorites As New ClsFavorites
            If FrmFavorites.HasItems = False Then
                StpMnuFavorite.Visibility = Windows.Visibility.Collapsed
                ImgMnuFavorite.Visibility = Windows.Visibility.Collapsed
            Else
                StpMnuFavorite.Visibility = Windows.Visibility.Visible
                ImgMnuFavorite.Visibility = Windows.Visibility.Visible
                VisibleGroups = VisibleGroups + 1
            End If

            Dim FrmGroupFavorites As New ClsMultipleLink
            If FrmGroupFavorites.HasItems = False Then
                StpMnuFavoriteGroup.Visibility = Windows.Visibility.Collapsed
                ImgMnuFavoriteGroup.Visibility = Windows.Visibility.Collapsed
            Else
                StpMnuFavoriteGroup.Visibility = Windows.Visibility.Visible
                ImgMnuFavoriteGroup.Visibility = Windows.Visibility.Visible
                VisibleGroups = VisibleGroups + 1
            End If

            Dim f As New ClsRssFeed
            If f.HasItems = False Then
                StpMnu_NewsPages.Visibility = Windows.Visibility.Collapsed
                ImgMnu_NewsPages.Visibility = Windows.Visibility.Collapsed
            Else
                StpMnu_NewsPages.Visibility = Windows.Visibility.Visible
                ImgMnu_NewsPages.Visibility = Windows.Visibility.Visible
                VisibleGroups = VisibleGroups + 1
            End If

            Dim FrmMap As New ClsMap
            If FrmMap.HasItems = False Then
                StpMnuMap.Visibility = Windows.Visibility.Collapsed
                ImgMnuMap.Visibility = Windows.Visibility.Collapsed
            Else
                StpMnuMap.Visibility = Windows.Visibility.Visible
                ImgMnuMap.Visibility = Windows.Visibility.Visible
                VisibleGroups = VisibleGroups + 1
            End If

            Dim FrmProgram As New ClsWindowsProgram
            If FrmProgram.HasItems = False Then
                StpmnuProgram.Visibility = Windows.Visibility.Collapsed
                ImgmnuProgram.Visibility = Windows.Visibility.Collapsed
            Else
                StpmnuProgram.Visibility = Windows.Visibility.Visible
                ImgmnuProgram.Visibility = Windows.Visibility.Visible
                VisibleGroups = VisibleGroups + 1
            End If

            Dim FRSSP As New ClsRssFeedRoot
            If FRSSP.HasItems = False Then
                StpmnuRssFeedBuilder.Visibility = Windows.Visibility.Collapsed
                ImgmnuRssFeedBuilder.Visibility = Windows.Visibility.Collapsed
            Else
                StpmnuRssFeedBuilder.Visibility = Windows.Visibility.Visible
                ImgmnuRssFeedBuilder.Visibility = Windows.Visibility.Visible
                VisibleGroups = VisibleGroups + 1
            End If
        Else

            StpMnuSearchPage.Visibility = Windows.Visibility.Visible
            ImgMnuSearchPage.Visibility = Windows.Visibility.Visible

            StpMnuClouds.Visibility = Windows.Visibility.Visible
            ImgMnuClouds.Visibility = Windows.Visibility.Visible
            StpMnuFavorite.Visibility = Windows.Visibility.Visible
            ImgMnuFavorite.Visibility = Windows.Visibility.Visible

            StpMnuFavoriteGroup.Visibility = Windows.Visibility.Visible
            ImgMnuFavoriteGroup.Visibility = Windows.Visibility.Visible

            StpMnu_NewsPages.Visibility = Windows.Visibility.Visible
            ImgMnu_NewsPages.Visibility = Windows.Visibility.Visible

            StpMnuMap.Visibility = Windows.Visibility.Visible
            ImgMnuMap.Visibility = Windows.Visibility.Visible

            StpmnuProgram.Visibility = Windows.Visibility.Visible
            ImgmnuProgram.Visibility = Windows.Visibility.Visible

        End If

        If options.VisibleExtraFunctions = True Then
        End If
    End Sub

    Public Event loadapp As loadappEventHandler

    Private Sub Main_Activated(sender As Object, e As System.EventArgs) Handles Me.Activated
    End Sub

    ''' <summary>
    ''' While StartUp is True, the default group is opened and the first tab is selected, provided
    ''' any tab exists.
    ''' </summary>
    Private Sub Main_IsVisibleChanged(sender As Object, e As System.Windows.DependencyPropertyChangedEventArgs) Handles Me.IsVisibleChanged

        If options.StartUp Then

            OpenDefaultGroup()

            If ColTabItems.Count > 0 Then
                ColTabItems.BasicTabControl.SelectedIndex = 0
            End If

        End If
    End Sub

    ''' <summary>
    ''' Setting StartUp to False here stops later IsVisibleChanged events from opening the default
    ''' group again. The window is maximized when ScreenMax is set, then pending tab jobs run and
    ''' the timer is started if needed.
    ''' </summary>
    Private Sub Main_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        options.StartUp = False

        If options.ScreenMax Then
            WindowState = Windows.WindowState.Maximized
        End If
        ColTabItems.ExecuteJobs()
        OpenTimerIfNeeded()

    End Sub

    ''' <summary>
    ''' Cleans up the stored window bounds before applying them. A zero width or height sets
    ''' ScreenMax, so Main_Loaded maximizes the window instead. A negative Top or Left, such as -8,
    ''' becomes 1 so the window starts on screen.
    ''' </summary>
    Public Sub RestoreWidhtandheight()
        ' Remove possibly false data 
        If options.ScreenWidth = 0 Or options.ScreenHeight = 0 Then
            options.ScreenMax = True
        End If

        If options.ScreenTop < 0 Then
            options.ScreenTop = 1
        End If

        If options.ScreenLeft < 0 Then
            options.ScreenLeft = 1
        End If
        'override start properties

        If True Then
            Top = options.ScreenTop
            Left = options.ScreenLeft
            Width = options.ScreenWidth
            Height = options.ScreenHeight
        End If
    End Sub

    Public Sub ImgScroll_MouseLeftButtonDown()

    End Sub

    Public Sub HelpScreen()
        AddToTabUrl(urlHelp, "Help")
    End Sub

    ''' <summary>
    ''' Only users for whom HasUserRights returns True can open user administration. The refresh
    ''' afterwards shows any changes made there.
    ''' </summary>
    Public Sub AdministrationUsers()

        If HasUserRights() = True Then
            AdminUsers()
            Refresh.AllRefresh()
        End If
    End Sub

    ''' <summary>
    ''' LastUser is cleared before Opendatabase runs.
    ''' </summary>
    Public Sub OpendatabaseAlbatross()
        options.LastUser = ""
        Opendatabase()

    End Sub

    Public Sub AboutAP()
        AddToTabUrl("http://www.vendorsite.example/?GO=VENDOR", "About Northwind Tools")
    End Sub

    Public Sub BrowerClossTab()

    End Sub

    ''' <summary>
    ''' This method and the Browser methods below each pass one BrowserFunction value to
    ''' ColTabItems.BrowserAction.
    ''' </summary>
    Public Sub BrowerNewTab()
        ColTabItems.BrowserAction(BrowserFunction.NewTab)

    End Sub

    Public Sub BrowserAddToFavorites()
        ColTabItems.BrowserAction(BrowserFunction.AddToFavorites)
    End Sub

    Public Sub BrowserPassWord()
        ColTabItems.BrowserAction(BrowserFunction.PassWord)
    End Sub

    Public Sub BrowserPersonal()
        ColTabItems.BrowserAction(BrowserFunction.Personal)
    End Sub

    Public Sub BrowerCloseTab()
        ColTabItems.BrowserAction(BrowserFunction.ClossTab)
    End Sub

    Public Sub BrowserPrint()
        ColTabItems.BrowserAction(BrowserFunction.Print)
    End Sub

    Public Sub BrowserSaveAs()
        ColTabItems.BrowserAction(BrowserFunction.SaveAs)
    End Sub

    Public Sub BrowserRefresh()

        ColTabItems.BrowserAction(BrowserFunction.Refresh)
    End Sub

    Public Sub BrowserFind()

        ColTabItems.BrowserAction(BrowserFunction.Find)
    End Sub

    Public Sub BrowserPrintPreview()

        ColTabItems.BrowserAction(BrowserFunction.PrintPreview)
    End Sub

    ''' <summary>
    ''' Raised by ColTabItems when the selected tab changes. Browser menus are enabled for
    ''' web-browser tabs, and for multiple-view tabs of the SearchPage, SoloPage, SoloPageCloud and
    ''' pagerUrl kinds. For example, a MultipleView tab of another kind disables them.
    ''' </summary>
    Public Sub TabChanged(ByVal TypeTab As TypeControl, ByVal mtype As MultiviewType) Handles ColTabItems.TabChanged

        Select Case TypeTab

            Case TypeControl.WebBrowser
                BrowserMenus(True)
            Case TypeControl.MultipleView

                Select Case mtype
                    Case MultiviewType.SearchPage, MultiviewType.SoloPage, MultiviewType.SoloPageCloud, MultiviewType.pagerUrl
                        BrowserMenus(True)

                    Case Else
                        BrowserMenus(False)
                End Select

            Case Else
                BrowserMenus(False)
        End Select

    End Sub

    ''' <summary>
    ''' Sets the same enabled state on all eight browser menu items that act on the current page.
    ''' </summary>
    Public Sub BrowserMenus(ByVal valueMnu As Boolean)
        MnuBrowserAddToFavorites.IsEnabled = valueMnu
        MnuBrowserPassWord.IsEnabled = valueMnu
        MnuBrowserPersonal.IsEnabled = valueMnu
        MnuBrowserPrint.IsEnabled = valueMnu
        MnuBrowserSaveAs.IsEnabled = valueMnu
        MnuBrowserRefresh.IsEnabled = valueMnu
        MnuBrowserPrintPreview.IsEnabled = valueMnu
        MnuBrowserFind.IsEnabled = valueMnu

    End Sub

    ''' <summary>
    ''' Fills in identifiers once per database, while their options are still empty. DatabaseGuid
    ''' becomes a new GUID with its dashes removed and upper-cased, which gives 32 hex characters.
    ''' </summary>
    Public Function FirstTime()

        If options.DatabaseGuid = "" Then
            options.DatabaseGuid = System.Guid.NewGuid.ToString.Replace("-", "").ToUpper
        End If

        If options.Code = "" Then
            Dim newRandom As New Random()
            Dim RandomNumber As Integer
            Dim newRandomValue As String = ""

            RandomNumber = newRandom.Next()
            ' Next(1, 9999) returns 1 to 9998, because the upper bound is excluded. The result is
            ' left-padded with zeros to four characters, for example 42 becomes "0042".
            RandomNumber = newRandom.Next(1, 9999)
            newRandomValue = Trim(CStr(RandomNumber))

            If Len(newRandomValue) < 4 Then
                newRandomValue = StrDup(4 - Len(newRandomValue), "0") & newRandomValue
            End If

            options.Code = newRandomValue

            ' CodeText gets its default only in the same run that creates Code.
            If options.CodeText = "" Then
                options.CodeText = "Your Name"
            End If

        End If

    End Function

    ''' <summary>
    ''' First scans the open tabs. If no web-browser tab is open it stops with a message, and if
    ''' other tab types are open too it warns that only browser tabs are saved.
    ''' </summary>
    Public Sub SaveInGroup()
        Dim ValueBrowser As Boolean
        Dim ValueMaintenance As Boolean

        For i As Integer = 0 To ColTabItems.Count - 1
            Select Case ColTabItems.Item(i).ControlType

                Case TypeControl.WebBrowser
                    ValueBrowser = True

                Case Else
                    ValueMaintenance = True
            End Select
        Next

        If ValueBrowser = False Then
            clsMessageBox.MessageBoxOK("No Open Browser Tab Found", "No Browser Found", Me)
            Exit Sub
        End If
        If ValueMaintenance = True Then
            clsMessageBox.MessageBoxOK("Attention Only the open Brower Tabs will be saved", "Warning", Me)

        End If

        ' The detail screen gets a new ClsMultipleLink, is put in add-new mode and is shown
        ' modally with this window as owner.
        Dim FrmML As New ScrMultipleLinkDetail
        Dim FrmMultipleLink As New ClsMultipleLink

        FrmML.MultipleLink = FrmMultipleLink
        FrmML.StatusAddNew()
        FrmML.Owner = Me
        FrmML.ShowDialog()
        If FrmML.Tag = "OK" Then
            Dim FrmGroups As New ClsGroups
            Dim idGroup As System.Guid = FrmGroups.GetDefaultID

            For i As Integer = 0 To ColTabItems.Count - 1
                Select Case ColTabItems.Item(i).ControlType

                    Case TypeControl.WebBrowser

                End Select
            Next i
        End If

    End Sub

    ''' <summary>
    ''' Lets the user pick a saved multiple link, then gathers its linked records in Sequence order
    ''' and turns them into items of an HTML page. The page is saved to a file of the user's choice
    ''' and opened in a tab, and mp.PageSolo is put on the clipboard.
    ''' </summary>
    Public Sub CreateHtmlPageFromGroup()

        Dim FrmShowMultiplesContemporarlySelection As New ScrMultipleLinkSelection
        FrmShowMultiplesContemporarlySelection.setEditInvisible()
        FrmShowMultiplesContemporarlySelection.LoadAlfabet()
        FrmShowMultiplesContemporarlySelection.Owner = Window.GetWindow(Me)
        FrmShowMultiplesContemporarlySelection.ShowDialog()

        If FrmShowMultiplesContemporarlySelection.ReturnOk Then
            Dim frmMultiplelinkToLinks As New ClsMultipleLink_To_Link
            Dim frmMultiplelinks As New ClsMultipleLink
            Dim dv As DataView
            frmMultiplelinks.Fetch(FrmShowMultiplesContemporarlySelection.MutipleLinkID)
            ' The multiple link's GUID is compared as text in the DataView filter.
            dv = frmMultiplelinkToLinks.GetListMultipleLink_To_Link("MultipleLinkID = '" & FrmShowMultiplesContemporarlySelection.MutipleLinkID.ToString & "'")
            ' Sorting on Sequence keeps the page items in the order stored for the group.
            dv.Sort = "Sequence"
            Dim mp As New metadatahtmlpage
            Dim Metaitem As New MetaItem
            mp.Title = frmMultiplelinks.Name
            For i As Integer = 0 To dv.Count - 1
                Dim ID As New Guid(System.Convert.ToString(dv.Item(i).Item("MultipleToLinkID")))
                Dim ReferenceID As New Guid(System.Convert.ToString(dv.Item(i).Item("ReferenceID")))
                ' Only the Favorites, RssFeed and SearchRobot_Rss link types add an item. Rows of
                ' other types, and rows whose referenced record cannot be fetched, are skipped.
                Select Case CType(dv.Item(i).Item("TypeLinkID"), Crm.TypeLink)
                    Case TypeLink.Favorites
                        Dim FrmFavorite As New ClsFavorites
                        If FrmFavorite.Fetch(ReferenceID) Then

                            Metaitem = New MetaItem
                            Metaitem.Name = FrmFavorite.Name
                            Metaitem.Url = FrmFavorite.Url
                            mp.MetaItem.Add(Metaitem)
                        End If
                    Case TypeLink.RssFeed
                        Dim FrmRssFeed As New ClsRssFeed
                        If FrmRssFeed.Fetch(ReferenceID) Then
                            Metaitem = New MetaItem
                            Metaitem.Name = FrmRssFeed.Name
                            Metaitem.Caption = FrmRssFeed.Name
                            Metaitem.MetaType = MetaType.RssFeed
                            Metaitem.Url = FrmRssFeed.Url
                            mp.MetaItem.Add(Metaitem)
                        End If
                    Case TypeLink.SearchRobot_Rss
                        Metaitem = New MetaItem
                        Dim FrmRssFeed As New ClsSearchRobots
                        If FrmRssFeed.Fetch(ReferenceID) Then
                            Metaitem = New MetaItem
                            Metaitem.Name = FrmRssFeed.Name
                            Metaitem.Url = FrmRssFeed.Url
                            mp.MetaItem.Add(Metaitem)
                        End If
                End Select

            Next
            ' OneTabItems is passed to BuildPage as an Integer. The built text is what is written
            ' to the file, and PageSolo is read from mp only after BuildPage has run.
            Dim Textpage As String = mp.BuildPage(CInt(frmMultiplelinks.OneTabItems))
            System.Windows.Clipboard.Clear()

            System.Windows.Clipboard.SetText(mp.PageSolo)
            Try

                ' When the save dialog returns True, the file is written, replacing any existing
                ' content because append is False, and then opened in a new tab. A write error is
                ' shown in a message box.
                If CommonLib.Dialog.saveFileDialog("HTML", "Htlm Page", options.MapDocuments) = True Then
                    My.Computer.FileSystem.WriteAllText(CommonLib.Dialog.FileName, Textpage, False)
                    AddToTabUrl(CommonLib.Dialog.FileName, CommonLib.Dialog.FileName)
                End If

            Catch ex As Exception
                clsMessageBox.MessageBoxOK(ex.Message, "Error", Me)
            End Try

        End If

    End Sub

    Public Sub ShowBrowserList()
        If HasUserRights() = True Then
            AddUserControl(EnmEditType.Browsers, "Browsers", "Key")
        End If
    End Sub

    Public Sub Rssfeedbuilder()
        If HasUserRights() = True Then
            AddUserControl(EnmEditType.RssFeedBuilder, "Rss Feed Builder", "feedbuilder")
        End If
    End Sub

    ''' <summary>
    ''' Deletes every RSS feed item and every feed root stored through ClsGlobal.ConnectionDatabase.
    ''' </summary>
    Public Sub DeleteHistoryRssFeeds()
        Dim FrmE As New ClsRssFeedItem(ClsGlobal.ConnectionDatabase)
        FrmE.DeleteAll()
        Dim frmRssFeed As New ClsRssFeed
        Dim FrmG As New ClsRssFeedRoot(ClsGlobal.ConnectionDatabase)
        FrmG.DeleteAll()

    End Sub

    ''' <summary>
    ''' Copies the files at the top level of the program folder, without subfolders, into a folder
    ''' the user picks, then copies clouds.alb from MapDocuments. A program file that fails to copy,
    ''' for example because it already exists at the target, is skipped silently, since File.Copy
    ''' does not overwrite here.
    ''' </summary>
    Public Sub USBStickVersion()
        If HasUserRights() = True Then
            Try
                ' Create open screen to select folder
                Dim myBrowse As New FolderBrowserDialog()
                myBrowse.SelectedPath = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments)

                If myBrowse.ShowDialog() = Windows.Forms.DialogResult.OK Then

                    If myBrowse.SelectedPath <> String.Empty Then

                        Dim ProgramInfo As New DirectoryInfo(GetMapExecutable)
                        ' copy files

                        Dim files() As FileInfo = ProgramInfo.GetFiles("*.*")
                        For Each file As FileInfo In files
                            Try
                                System.IO.File.Copy(file.FullName, plusbar(myBrowse.SelectedPath) & Path.GetFileName(file.FullName))
                            Catch
                            End Try

                        Next

                        ' The database is copied only if clouds.alb exists in MapDocuments. If it
                        ' already exists at the target, it is overwritten only when the user
                        ' answers Yes.
                        If System.IO.File.Exists(plusbar(options.MapDocuments) & "clouds.alb") Then

                            Try
                                Dim issue As Boolean = True
                                If System.IO.File.Exists(plusbar(myBrowse.SelectedPath) & "clouds.alb") Then
                                    issue = False
                                    Dim AnsVal As Boolean
                                    AnsVal = clsMessageBox.MessageBoxYesNo(" File " & plusbar(myBrowse.SelectedPath) & "clouds.alb already exists. Do you want to overwrite it?", "Overwrite", Me)
                                    If AnsVal = True Then
                                        issue = True
                                    End If
                                End If

                                If issue = True Then
                                    System.IO.File.Copy(plusbar(options.MapDocuments) & "clouds.alb", plusbar(myBrowse.SelectedPath) & "clouds.alb", True)
                                End If
                            Catch
                                ' The error is rethrown so that the outer handler reports it with
                                ' MsgBox and the completion message is not shown.
                                Throw
                            End Try
                        Else

                            clsMessageBox.MessageBoxOK("You must put a database with the name clouds.alb in the folder " & myBrowse.SelectedPath, "Information", Me)

                        End If

                    End If

                End If
                ' Shown whenever no exception occurred, including after a cancelled folder dialog. A
                ' failed database copy goes to the Catch below instead.
                clsMessageBox.MessageBoxOK("USB installation finisched on " & myBrowse.SelectedPath, "Information")
            Catch ex As Exception
                MsgBox(ex.Message, MsgBoxStyle.Exclamation)

            End Try

        End If

    End Sub

    Public Sub GoWebsiteBuilder()
        WebsiteBuilder()
    End Sub

    Public Sub ShowRssFeedBuilder()
        Rssfeedbuilder()
    End Sub

    Public Sub RssFeedsMaintenance()
        AddUserControl(EnmEditType.RssFeed, "News Pages", "news")

    End Sub

    ''' <summary>
    ''' Creates and navigates 1000 WebBrowser controls, one every 20 ms. After each one a full
    ''' garbage collection runs.
    ''' </summary>
    Public Sub memorytest()
        Dim bb As System.Windows.Controls.WebBrowser

        For i As Integer = 1 To 1000
            bb = New System.Windows.Controls.WebBrowser
            bb.Navigate(New Uri("http://www.hln.be"))
            System.Threading.Thread.Sleep(20)
            bb = Nothing
            System.GC.Collect()
            System.GC.WaitForPendingFinalizers()
            System.GC.Collect()
        Next
    End Sub

    ''' <summary>
    ''' Collect, wait for finalizers, then collect again, so that objects freed by finalizers are
    ''' reclaimed too, all before the connections control opens.
    ''' </summary>
    Public Sub MaintenanceSearchFeed()
        System.GC.Collect()
        System.GC.WaitForPendingFinalizers()
        System.GC.Collect()
        AddUserControl(EnmEditType.SearchFeedsDefinition, "Connections", "Key")
    End Sub

End Class
