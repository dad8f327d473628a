' Lays out several embedded browser controls (CtrlInternet) side by side as columns of the grid
' GrdBasic, with a matching strip of 25-pixel icons in stpImages, and pages through them with a
' scroll bar, arrow images and the mouse wheel. load clears everything and, depending on
' MultiViewType, fills the grid from a stored multiple-link set, a single favorite, cloud, map or
' search robot, or a start URL. Each browser gets its handlers from GeneralBrowserEvents and is
' then placed by AddITem. Factor is how many browsers show at once and ViewCurrent is the child
' index of the leftmost one; setview recomputes every column width from these two and each
' browser's preferred width. Browser events are either handled here, for example a new window
' opening as an extra column when LinkSameTab is set, or re-raised with this control's
' UniqueIdentifier for the hosting window. A browser's child index doubles as its column index, so
' Children and ColumnDefinitions are always added and removed together.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Input
Imports CommonLib
Imports Interfaces

Partial Public Class Multiview
    Inherits UserControl
    ''' <summary>
    ''' Record key for this view: OpenMultipleLink, OpenSoloPage, OpenSoloPageCloud, Openmap and
    ''' OpenSearchPage fetch by it, the saved icon file is named after it, and savecount and
    ''' onDragCompleted write settings back under it.
    ''' </summary>
    Friend MultiViewGuid As System.Guid
    ''' <summary>
    ''' Only the pagerUrl and pagerUrl3 cases of load read this; pagerUrl3 passes it to
    ''' AdditemOnUrl3, which hands it to AddITem as the icon file.
    ''' </summary>
    Public StartUrl As String
    ''' <summary>
    ''' While True, Multiview_SizeChanged and GrdSplitter_DragCompleted skip their relayout.
    ''' </summary>
    Public ResizeBusy As Boolean
    ''' <summary>
    ''' Copied from the fetched cloud, favorite or search robot when a solo page or search page
    ''' opens.
    ''' </summary>
    Public ConfirmationBeforeClose As Boolean
    ''' <summary>
    ''' Given as ParentID to the browsers that AdditemOnUrl, AdditemOnUrl3 and RssFeedSelectUrlList
    ''' create.
    ''' </summary>
    Public parentID As String
    ''' <summary>
    ''' True only while load builds the columns; resizeing returns at once while it is set, so no
    ''' layout runs on a half-built grid.
    ''' </summary>
    Private Isloading As Boolean
    ''' <summary>
    ''' Selects the equal-share branch of setviewHorizontal. OpenMultipleLink sets it from the
    ''' stored record, and setFitToOnePage turns it on for a single setview call only.
    ''' </summary>
    Private FitToOnePage As Boolean
    Public neverclose As Boolean
    ''' <summary>
    ''' Start URL of the blank second tab. isDefaultTab treats a second browser whose UrlStart still
    ''' equals this value as free to reuse instead of adding a column.
    ''' </summary>
    Private PageStart As String = options.SearchTabUrl
    ''' <summary>
    ''' When True, links that ask for a new window become extra columns in this view. When False,
    ''' ActivateOrLoad and ActivateOrLoad3 pass the request on to the host as RedirectNavigating or
    ''' RedirectNavigating3.
    ''' </summary>
    Private LinkSameTab As Boolean
    ''' <summary>
    ''' Set by ActivateOrLoad when it receives the marker URL "!!!" instead of a real address.
    ''' </summary>
    Private ExtraSoloPagesLoaded As Boolean
    ''' <summary>
    ''' Raised with this control's UniqueIdentifier by CloseTabBrowser when the last browser has
    ''' been closed.
    ''' </summary>
    Public Event ClosingTabBrowser(ByVal Unique As String)
    Public RsFeedConnection As String
    Public Property MultiViewType As MultiviewType
    ''' <summary>
    ''' Untyped property backed by a string. The events re-raised here carry it, and
    ''' loadRssFeed(feeds) builds a Guid from its text, so it must hold Guid text before RSS feeds
    ''' are loaded.
    ''' </summary>
    Public Property UniqueIdentifier()
        Get
            Return _UniqueIdentifier
        End Get
        Set(ByVal value)
            _UniqueIdentifier = value
        End Set
    End Property
    Private _UniqueIdentifier As String
    Private _RefreshNeeded As Boolean = False
    ''' <summary>
    ''' Reports True when any browser still has its MutliviewItem.RefreshNeeded flag, and otherwise
    ''' the stored value. Setting False therefore does not clear the flags of the individual
    ''' browsers.
    ''' </summary>
    Public Property RefreshNeeded As Boolean
        Get
            For i = 0 To Me.GrdBasic.Children.Count - 1
                If IswebControl(i) AndAlso CType(Me.GrdBasic.Children(i), CtrlInternet).MutliviewItem.RefreshNeeded = True Then
                    Return True
                End If
            Next
            Return _RefreshNeeded
        End Get
        Set(ByVal value As Boolean)
            _RefreshNeeded = value
        End Set
    End Property
    ''' <summary>
    ''' Only ViewHorizontal is laid out: setview does nothing for any other value.
    ''' </summary>
    Private _ViewType As ViewType = ViewType.ViewHorizontal
    Public Property ViewType As ViewType
        Get
            Return _ViewType
        End Get
        Set(ByVal value As ViewType)
            _ViewType = value
        End Set
    End Property
    ''' <summary>
    ''' Set only when LoadWebsites completes its loop without stopping on a browser that is still
    ''' loading.
    ''' </summary>
    Public GeneralLoaded As Boolean


    ''' <summary>
    ''' Rebuilds the view from scratch. It resets the grid, columns, icon strip and width
    ''' bookkeeping, creates the browsers for MultiViewType, marks every browser as needing a load
    ''' and, outside start-up, starts LoadWebsites. The RssFeedReader case creates no browser here.
    ''' </summary>
    Public Sub load()
        ViewType = ViewType.ViewHorizontal
        Isloading = True
        ' The grid takes the scroll bar's width so the columns added next share the visible width.
        Me.GrdBasic.Width = Me.ScrolMulti.ActualWidth
        ColumCurrent = 0
        ' Children and column definitions are cleared together so that child index and column
        ' index stay equal for the items added next.
        Me.GrdBasic.Children.Clear()
        Me.GrdBasic.ColumnDefinitions.Clear()
        Me.GrdBasic.RowDefinitions.Clear()
        stpImages.Children.Clear()
        ' AdjustWidthHorizontal hands out width from GrdBasicWidth minus this running total, so it
        ' must start at zero before the first AddITem.
        GrdBasicUsedWidth = 0
        GrdBasicUsedHeight = 0

        Select Case MultiViewType
            Case Clouds.MultiviewType.pagerUrl3
                AdditemOnUrl3(StartUrl)
                ' AddITem adds every browser with PartialView True; the single page of a pager
                ' view is switched back to the full view. GetWebFirst returns 0 when it finds no
                ' browser, the default value of its Integer result.
                CType(GrdBasic.Children(GetWebFirst), CtrlInternet).PartialView = False
            Case Clouds.MultiviewType.pagerUrl
                AdditemOnUrl(StartUrl)
                CType(GrdBasic.Children(GetWebFirst), CtrlInternet).PartialView = False
            Case Clouds.MultiviewType.Map
                Openmap()
            Case Clouds.MultiviewType.SoloPageCloud
                OpenSoloPageCloud()
            Case Clouds.MultiviewType.SoloPage
                OpenSoloPage()
            Case Clouds.MultiviewType.RssFeedReader

            Case Clouds.MultiviewType.MultipleLink
                OpenMultipleLink()
            Case Clouds.MultiviewType.SearchPage
                OpenSearchPage()
        End Select
        Isloading = False
        ' Every browser is flagged so that LoadWebsites navigates it to its UrlStart. Until then,
        ' the RefreshNeeded property reports the load as pending.
        For i = 0 To Me.GrdBasic.Children.Count - 1
            If IswebControl(i) Then CType(Me.GrdBasic.Children(i), CtrlInternet).MutliviewItem.RefreshNeeded = True
        Next
        ' During start-up, navigation is left for a later LoadWebsites call, for example from
        ' ImgRefreshAll.
        If options.StartUp = False Then
            LoadWebsites()
        End If
    End Sub


    ''' <summary>
    ''' Builds a multiple-link view. It reads the view settings from the ClsMultipleLink record,
    ''' then adds one column for each linked favorite, search robot, map or cloud in Sequence order.
    ''' Rows whose link record cannot be fetched add no column.
    ''' </summary>
    Public Sub OpenMultipleLink()
        GrdBasicUsedWidth = 0
        Dim sql As String = ""
        ' The rows come back ordered by Sequence, and that order becomes the column order from
        ' left to right.
        sql = sql & "SELECT *  From  MultipleLink_To_Link  where MultipleLinkID ='" & MultiViewGuid.ToString & "' Order by Sequence"
        Dim multiple As New Crm.ClsMultipleLink
        If multiple.Fetch(MultiViewGuid) Then
            FitToOnePage = multiple.FitOnePage
            LinkSameTab = multiple.LinksSameTab
            ' A stored OneTabItems of 0 means "not set" and falls back to two browsers visible at
            ' once.
            Factor = multiple.OneTabItems
            If Factor = 0 Then Factor = 2
            ' factorChanged reads the text box and not Factor, so the text is set before it is
            ' called.
            txtFactor.Text = Factor.ToString
            factorChanged()
        End If

        Dim View As DataView = Crm.ClsGlobal.Query(sql)
        For i = 0 To View.Count - 1
            Dim ClsMLink As New Crm.ClsMultipleLink_To_Link
            If ClsMLink.Fetch(View(i).Item("MultipleToLinkID")) Then
                Select Case ClsMLink.TypeFavorite
                    Case Crm.TypeControl.Favorite
                        AddFavorite(ClsMLink.ReferenceID)
                    Case Crm.TypeControl.SearchRobot
                        AddSearchRobot(ClsMLink.ReferenceID)
                    Case Crm.TypeControl.Map
                        AddMap(ClsMLink.ReferenceID)
                    Case Crm.TypeControl.Cloud
                        AddCloud(ClsMLink.ReferenceID)
                End Select
                ScrolMulti.Maximum = i
            End If
        Next
        ' One scroll step moves the view by one browser.
        ScrolMulti.SmallChange = 1
        ScrolMulti.LargeChange = 1

        ' This replaces the value set inside the loop. Scroll values run from 0 to the browser
        ' count minus 1 and map directly onto ViewCurrent in ScrolMulti_ValueChanged.
        ScrolMulti.Maximum = GetWebCount() - 1


    End Sub

    ''' <summary>
    ''' Counts only the children whose runtime type is CtrlInternet, as decided by IswebControl.
    ''' </summary>
    Public Function GetWebCount() As Integer
        Dim NumberOfWebs As Integer
        For i = 0 To Me.GrdBasic.Children.Count - 1
            If IswebControl(i) Then NumberOfWebs = NumberOfWebs + 1
        Next
        Return NumberOfWebs
    End Function

    ''' <summary>
    ''' Scans from the end for the last browser's child index. With no browser it falls through and
    ''' returns 0, the Integer default.
    ''' </summary>
    Public Function GetWebLast() As Integer
        For i = Me.GrdBasic.Children.Count - 1 To 0 Step -1
            If IswebControl(i) Then Return i
        Next
    End Function
    ''' <summary>
    ''' Child index of the first browser, or 0 when there is none.
    ''' </summary>
    Public Function GetWebFirst() As Integer
        For i = 0 To Me.GrdBasic.Children.Count - 1
            If IswebControl(i) Then Return i
        Next
    End Function
    ''' <summary>
    ''' Child index of the second browser. With fewer than two it falls through and returns 0, the
    ''' index of the first.
    ''' </summary>
    Public Function GetWebSecond() As Integer
        Dim Number As Integer
        For i = 0 To Me.GrdBasic.Children.Count - 1
            If IswebControl(i) Then
                Number = Number + 1
                If Number = 2 Then Return i
            End If
        Next
    End Function
    ''' <summary>
    ''' Compares the exact runtime type name with "Clouds.CtrlInternet", so a derived type does not
    ''' match. An index out of range is caught and gives False, and a non-matching child falls
    ''' through to the Boolean default False.
    ''' </summary>
    Public Function IswebControl(ByVal x As Integer) As Boolean
        Try
            Dim t = Me.GrdBasic.Children(x)
            If t.GetType.ToString = "Clouds.CtrlInternet" Then Return True
        Catch
            Return False
        End Try
    End Function
    ''' <summary>
    ''' True as soon as any browser reports IsLoading. LoadWebsites uses this to load pages one at a
    ''' time.
    ''' </summary>
    Public Function IsWebsiteloading() As Boolean

        For i = 0 To Me.GrdBasic.Children.Count - 1
            If IswebControl(i) Then
                If CType(Me.GrdBasic.Children(i), CtrlInternet).IsLoading = True Then Return True
            End If
        Next
        Return False
    End Function
    ''' <summary>
    ''' Navigates each browser flagged RefreshNeeded to its start URL and clears its flag. The whole
    ''' pass stops as soon as a load is in progress, and the rest keep their flags for a later call.
    ''' Example: with browsers 0, 1 and 2 all flagged, browser 0 navigates; if IsWebsiteloading is
    ''' True on reaching browser 1, the function exits and 1 and 2 remain pending.
    ''' </summary>
    Public Function LoadWebsites()
        For i = 0 To Me.GrdBasic.Children.Count - 1
            If IswebControl(i) = True AndAlso CType(Me.GrdBasic.Children(i), CtrlInternet).MutliviewItem.RefreshNeeded = True Then
                If IsWebsiteloading() Then Exit Function
                CType(Me.GrdBasic.Children(i), CtrlInternet).navigateToStartUrl()
                resizeing()
                ' The flag is cleared only after navigation has been started, so a browser skipped
                ' by the early exit is retried next time.
                CType(Me.GrdBasic.Children(i), CtrlInternet).MutliviewItem.RefreshNeeded = False
            End If
        Next
        GeneralLoaded = True

    End Function

    ''' <summary>
    ''' Adds one column for a stored cloud, with its logon and behaviour settings. Nothing is added
    ''' when the cloud record cannot be fetched.
    ''' </summary>
    Public Sub AddCloud(ByVal CloudID As Guid)
        Dim Cloud As New Crm.ClsClouds
        If Cloud.Fetch(CloudID) Then

            Dim ViewItem As New CtrlInternet
            ViewItem.UniqueIdentifier = GetNewGuid()
            ViewItem.UrlStart = Cloud.Url
            ' NaN size lets the browser fill whatever width setview later gives its column.
            ViewItem.Width = Double.NaN
            ViewItem.Height = Double.NaN
            ViewItem.Behavior.OpenLinksNewScreen = False
            ' GettabWidth yields the stored tab width, or 0. With 0, setviewHorizontal gives the
            ' column an equal share of the free space instead of a fixed width.
            ViewItem.MutliviewItem.Width = CInt(GettabWidth(Cloud.WidthTab, Cloud.Url))
            ViewItem.Behavior.HideNavigationBar = Cloud.NavigationHide
            AttachClouds(ViewItem, Cloud)
            GeneralBrowserEvents(ViewItem)
            ' Icon path is options.Mapicons followed by the record's Guid and ".jpg". If that file
            ' does not exist, AddITem shows a built-in icon instead.
            Dim ImageLink = options.Mapicons & Cloud.CloudID.ToString & ".jpg"
            AddITem(True, ViewItem, ImageLink)
        End If
    End Sub


    ''' <summary>
    ''' Closes every browser and detaches the RSS panel. The loop runs backwards because
    ''' closeBrowser removes the child and its column at the given index, and a forward loop would
    ''' skip the item that moves down into the freed index.
    ''' </summary>
    Public Sub CloseMultiview()

        For i = Me.GrdBasic.Children.Count - 1 To 0 Step -1
            If IswebControl(i) = True Then
                RemovePictue(CType(Me.GrdBasic.Children(i), CtrlInternet).UniqueIdentifier)
                RemoveHandleres(Me.GrdBasic.Children(i))
                closeBrowser(i)
            End If
        Next
        ' The RSS panel exists only after loadRssFeed(feeds) has created it. Its three handlers
        ' are removed before it is unloaded.
        If RssFeedActionSelection IsNot Nothing Then
            RemoveHandler RssFeedActionSelection.ClickItemUrl, AddressOf RssFeedSelectUrl
            RemoveHandler RssFeedActionSelection.ClickItemListUrl, AddressOf RssFeedSelectUrlList
            RemoveHandler RssFeedActionSelection.ClickClose, AddressOf RssFeedClose
            RssFeedActionSelection.Unload()
        End If
        ' Clears any remaining non-browser children.
        Me.GrdBasic.Children.Clear()
    End Sub
    ''' <summary>
    ''' Adds one column for a stored search robot, marked as a web search. Nothing is added when the
    ''' record cannot be fetched.
    ''' </summary>
    Public Sub AddSearchRobot(ByVal SearchRobotID As Guid)
        Dim searchRobot As New Crm.ClsSearchRobots
        If searchRobot.Fetch(SearchRobotID) Then

            Dim ViewItem As New CtrlInternet
            ViewItem.UniqueIdentifier = GetNewGuid()
            ViewItem.UrlStart = searchRobot.Url
            ViewItem.MutliviewItem.Width = CInt(GettabWidth(searchRobot.WidthTab, searchRobot.Url))
            AttachSearchRobots(ViewItem, searchRobot)
            ViewItem.Width = Double.NaN
            ViewItem.Height = Double.NaN
            ViewItem.Behavior.OpenLinksNewScreen = False
            GeneralBrowserEvents(ViewItem)
            Dim ImageLink = options.Mapicons & searchRobot.SearchRobotsID.ToString & ".jpg"
            AddITem(True, ViewItem, ImageLink)
        End If
    End Sub

    ''' <summary>
    ''' Adds one column for a stored favorite, with its feed, navigation-bar and close-confirmation
    ''' settings. Nothing is added when the record cannot be fetched.
    ''' </summary>
    Public Sub AddFavorite(ByVal FavoriteId As Guid)

        Dim Favorite As New Crm.ClsFavorites
        If Favorite.Fetch(FavoriteId) Then
            Dim ViewItem As New CtrlInternet
            ViewItem.UniqueIdentifier = GetNewGuid()
            ViewItem.UrlStart = Favorite.Url
            ViewItem.MutliviewItem.Width = CInt(GettabWidth(Favorite.WidthTab, Favorite.Url))
            AttachFavorites(ViewItem, Favorite)
            ViewItem.Width = Double.NaN
            ViewItem.Height = Double.NaN
            ViewItem.Behavior.OpenRssfeeds = Favorite.OpenRssFeeds
            ViewItem.Behavior.OpenLinksNewScreen = False
            ViewItem.Behavior.HideNavigationBar = Favorite.NavigationHide
            GeneralBrowserEvents(ViewItem)
            Dim ImageLink = options.Mapicons & Favorite.FavoriteID.ToString & ".jpg"
            AddITem(True, ViewItem, ImageLink)
        End If
    End Sub
    ''' <summary>
    ''' The result is Prewidth: a nonzero stored width is kept, and 0 stays 0, which
    ''' setviewHorizontal reads as "no preferred width". The result is untyped, so callers convert
    ''' it with CInt.
    ''' </summary>
    Function GettabWidth(ByVal Prewidth As Integer, ByVal url As String)
        If Prewidth <> 0 Then
            Return Prewidth
        Else
            Return 0
        End If
    End Function
    ''' <summary>
    ''' Adds a folder browser for a stored map. The location is either the stored path or a Windows
    ''' special folder resolved by GetSpecialMap. The empty icon makes AddITem fall back to the
    ''' folder icon, because TypePage is Folders.
    ''' </summary>
    Public Sub AddMap(ByVal MapID As Guid)
        Dim Map As New Crm.ClsMap
        If Map.Fetch(MapID) Then
            Dim ViewItem As New CtrlInternet
            ViewItem.UniqueIdentifier = GetNewGuid()
            ViewItem.TypePage = CtrlInternet.ETypeBrowser.Folders
            ViewItem.MutliviewItem.Width = CInt(GettabWidth(Map.WidthTab, ""))
            Dim URl As String
            If Map.UseSpecialMap = True Then
                URl = GetSpecialMap(Map.SpecialMapID)
            Else
                URl = Map.Map
            End If
            ViewItem.UrlStart = URl
            GeneralBrowserEvents(ViewItem)
            AddITem(True, ViewItem, "")
        End If
    End Sub
    ''' <summary>
    ''' A cloud's browser gets the cloud's logon, which it fills into the page's logon fields, and
    ''' the cloud's way with secured pages, pop-ups and closing.
    ''' </summary>
    Public Sub AttachClouds(ByVal ViewItem As CtrlInternet, ByVal Cloud As Crm.ClsClouds)
        ViewItem.Logon.AccountName = Cloud.Name
        ViewItem.Logon.LogonID = Cloud.Logon
        ViewItem.Logon.LogonPassWord = Cloud.PassWord
        ViewItem.Logon.LogonPassHint = Cloud.Hint
        ViewItem.Logon.LogonHTMLFiekd = Cloud.LogonHTMLFiekd
        ViewItem.Logon.PasswordHTMLFiekd = Cloud.PasswordHTMLFiekd
        ViewItem.Logon.ShowLogonBox = Cloud.ShowLogonScreen
        ViewItem.Behavior.SecuredConnection = Cloud.SecuredConnection
        ViewItem.Behavior.Blockpopup = Cloud.PopupBlocker
        ViewItem.Behavior.PopupInNewTab = Cloud.PopupInNewTab
        ViewItem.Behavior.ConfirmationBeforeClose = Cloud.ConfirmationBeforeClose
        ViewItem.Behavior.NeverCloseAuto = Cloud.NeverClose
    End Sub
    ''' <summary>
    ''' A search robot's browser is a web search; it opens the feeds its pages offer when the robot
    ''' says so, and a robot that is never closed asks before its page closes.
    ''' </summary>
    Public Sub AttachSearchRobots(ByVal ViewItem As CtrlInternet, ByVal searchRobot As Crm.ClsSearchRobots)
        ViewItem.websearch = True
        ViewItem.Behavior.OpenRssfeeds = searchRobot.OpenRssFeeds
        ViewItem.Behavior.ConfirmationBeforeClose = searchRobot.NeverClose
    End Sub
    ''' <summary>
    ''' Only the close-confirmation setting of a favorite is copied here; AddFavorite sets the rest.
    ''' </summary>
    Public Sub AttachFavorites(ByVal ViewItem As CtrlInternet, ByVal Favorite As Crm.ClsFavorites)
        ViewItem.Behavior.ConfirmationBeforeClose = Favorite.ConfirmationBeforeClose
    End Sub
    ''' <summary>
    ''' SpecialMapID is a Windows special folder (Environment.SpecialFolder); returns its path.
    ''' </summary>
    Public Function GetSpecialMap(ByVal SpecialMapID As Long) As String
        Return Environment.GetFolderPath(CType(SpecialMapID, Environment.SpecialFolder))
    End Function
    ''' <summary>
    ''' Raised by loadRssFeed with the feed's id, but only when the feed was requested through a
    ''' scripting object.
    ''' </summary>
    Public Event RssFeedOpen(ByVal RssFeedID As System.Guid)
    ''' <summary>
    ''' Handler for a browser's RssFeedActivated event; it reorders the arguments for loadRssFeed.
    ''' </summary>
    Public Sub RssfeedFromPage(ByVal rssfeed As String, ByVal Name As String, scriptingObect As Boolean, ByVal autoOpen As String)
        loadRssFeed(rssfeed, scriptingObect, autoOpen, Name)
    End Sub

    ''' <summary>
    ''' Finds the feed by URL and otherwise creates it. Single quotes are doubled before going into
    ''' the filter text. A new feed refreshes every 600 seconds (10 * 60), shows dates and refreshes
    ''' when opened. autoOpen "1" or "true" in any case turns on automatic link opening. An empty
    ''' caption becomes "RssFeed".
    ''' </summary>
    Public Sub loadRssFeed(url As String, scriptingobject As Boolean, autoOpen As String, caption As String)
        Dim rss As New Crm.ClsRssFeed(Crm.ClsGlobal.ConnectionDatabase)
        Dim view As DataView = rss.GetListRssFeed("url = '" & Replace(url, "'", "''") & "'")
        If view.Count > 0 Then
            rss.Fetch(view(0).Item("RssFeedId"))
        Else
            If (autoOpen = "1" Or autoOpen.ToUpper = "TRUE") Then rss.AutoOpenlinks = True
            If caption = "" Then caption = "RssFeed"
            rss.Name = caption
            rss.Url = url
            rss.Refresh = True
            rss.RefreshSeconds = 10 * 60
            rss.VisibleDate = True
            rss.RefreshByOpen = True
            rss.AddNew()
        End If
        ' For a page-found feed, nothing more happens; only a scripting-object request makes the
        ' host open the feed.
        If scriptingobject = False Then
        Else
            RaiseEvent RssFeedOpen(rss.RssFeedID)
        End If

    End Sub

    ''' <summary>
    ''' Mirror of GeneralBrowserEvents. Each AddHandler there needs its RemoveHandler here, or the
    ''' closed browser keeps calling into this control.
    ''' </summary>
    Public Function RemoveHandleres(V As CtrlInternet)
        RemoveHandler V.FullScreenClick, AddressOf Me.FullScreen
        RemoveHandler V.ClossTab, AddressOf CloseTabBrowser
        RemoveHandler V.RedirectNavigating3, AddressOf ActivateOrLoad3
        RemoveHandler V.RedirectNavigating, AddressOf ActivateOrLoad
        RemoveHandler V.IconIsloaded, AddressOf IconLoaded
        RemoveHandler V.NewTab, AddressOf NewTab
        RemoveHandler V.Forbidden, AddressOf forbidden
        RemoveHandler V.RssFeedActivated, AddressOf RssfeedFromPage
        RemoveHandler V.PageIsloaded, AddressOf PageIsloaded
        RemoveHandler V.MetaDataLoad, AddressOf metaDataLoad
        RemoveHandler V.FeedsFound, AddressOf FeedsFound
        RemoveHandler V.databaseOpen, AddressOf DatabaseOpen
        RemoveHandler V.ClossAllTabsExceptThis, AddressOf ClossAllTabsExceptThis
        RemoveHandler V.CloseAndGoToParent, AddressOf CloseAndGoToParent2
        RemoveHandler V.CloseChilderen, AddressOf CloseChilderen
    End Function

    ''' <summary>
    ''' Wires every browser event used by this control and hides the other-browser button when the
    ''' options ask for it, ignoring errors from that call. Call it once per browser: a second call
    ''' adds each handler again, and the handler would then run twice.
    ''' </summary>
    Public Function GeneralBrowserEvents(V As CtrlInternet)
        Try
            If options.HideButtonOtherBrowser = True Then
                V.HideButtonOtherBrowser()
            End If
        Catch
        End Try
        AddHandler V.FullScreenClick, AddressOf Me.FullScreen
        AddHandler V.ClossTab, AddressOf CloseTabBrowser
        AddHandler V.RedirectNavigating3, AddressOf ActivateOrLoad3
        AddHandler V.RedirectNavigating, AddressOf ActivateOrLoad
        AddHandler V.IconIsloaded, AddressOf IconLoaded
        AddHandler V.NewTab, AddressOf NewTab
        AddHandler V.Forbidden, AddressOf forbidden
        AddHandler V.RssFeedActivated, AddressOf RssfeedFromPage
        AddHandler V.PageIsloaded, AddressOf PageIsloaded
        AddHandler V.MetaDataLoad, AddressOf metaDataLoad
        AddHandler V.FeedsFound, AddressOf FeedsFound
        AddHandler V.databaseOpen, AddressOf DatabaseOpen
        AddHandler V.ClossAllTabsExceptThis, AddressOf ClossAllTabsExceptThis
        AddHandler V.CloseAndGoToParent, AddressOf CloseAndGoToParent2
        AddHandler V.CloseChilderen, AddressOf CloseChilderen
    End Function
    Public Event DoClossAllTabsExceptThis(ByVal Unique As String)
    ''' <summary>
    ''' Re-raised with this control's identifier rather than the browser's, so the host acts on the
    ''' whole multiview tab.
    ''' </summary>
    Public Sub ClossAllTabsExceptThis(ByVal Unique As String)
        RaiseEvent DoClossAllTabsExceptThis(Me.UniqueIdentifier)
    End Sub
    Public Event DoDatabaseOpen(ByVal Database As String, ByVal Encription As Boolean)

    ''' <summary>
    ''' The host receives this control's identifier as the tab to close, together with the parent
    ''' that the browser reported.
    ''' </summary>
    Public Event DoCloseAndGoToParent(ByVal CloseGuid As String, parentID As String)
    Public Sub CloseAndGoToParent2(CloseGuid As String, parentID As String)
        RaiseEvent DoCloseAndGoToParent(Me.UniqueIdentifier, parentID)
    End Sub
    Public Event DoCloseChilderen(ByVal UniqueIdentifier As String)
    ''' <summary>
    ''' Like ClossAllTabsExceptThis, the request goes up with this control's identifier.
    ''' </summary>
    Public Sub CloseChilderen(ByVal BrwUniqueIdentifier As String)
        RaiseEvent DoCloseChilderen(Me.UniqueIdentifier)
    End Sub
    Public Sub DatabaseOpen(ByVal Database As String, ByVal Encription As Boolean)
        RaiseEvent DoDatabaseOpen(Database, Encription)
    End Sub
    Public Event RssFeedsFound(ByVal feeds As RssFeedsFromPage)
    Public RssFeedContent As Boolean
    ''' <summary>
    ''' Handles the feeds a page announces. It first switches to one browser per screen. Then it
    ''' shows the RSS panel, unless the request is automatic and the user closed the panel
    ''' (RssDontShow) or RssFeedContent is set. A manual request clears RssDontShow, so automatic
    ''' requests reopen the panel afterwards.
    ''' </summary>
    Public Sub FeedsFound(feeds As RssFeedsFromPage, auto As Boolean)
        txtFactor.Text = "1"
        factorChanged()
        Factor = 1

        If auto = False Then RssDontShow = False
        If auto = True And RssDontShow = True Then
            Exit Sub
        End If
        If RssFeedContent Then Exit Sub
        loadRssFeed(feeds)
    End Sub
    ''' <summary>
    ''' Applies metadata that a page supplies. More than one item shows the navigation strip and
    ''' scroll row. Web-page items become new columns; every other item is registered as an RSS
    ''' feed. CloseThisPage closes the browser that sent the data. A nonzero CountItems becomes the
    ''' number of browsers visible at once.
    ''' </summary>
    Public Sub metaDataLoad(data As metadatahtmlpage, ByVal uniqueIdentifier As String)
        If data.MetaItem.Count > 1 Then
            StpLeft.Visibility = Windows.Visibility.Visible
            ScrolMulti.Visibility = Windows.Visibility.Visible
            RowScroll.Height = New GridLength(30)
            colLeft.Width = New GridLength(50)
        End If
        For i = 0 To data.MetaItem.Count - 1
            Select Case data.MetaItem(i).MetaType
                Case MetaType.WebPape
                    AdditemOnUrl(data.MetaItem(i).url, data.MetaItem(i).icon)
                Case Else
                    loadRssFeed(data.MetaItem(i).url, False, "", data.MetaItem(i).Caption)
            End Select
        Next
        If data.CloseThisPage = True Then CloseTabBrowser(uniqueIdentifier)
        If data.CountItems <> 0 Then
            Factor = data.CountItems
            txtFactor.Text = Factor.ToString
            factorChanged()
            setview(False)
        End If
    End Sub

    Public Event PageIsLoad(ByVal UniqueIdentifier As String, ByVal Title As String)
    ''' <summary>
    ''' The host gets the title only when the grid holds exactly one child, so the tab title follows
    ''' a single page but not a multi-page view.
    ''' </summary>
    Public Sub PageIsloaded(ByVal BrwUniqueIdentifier As String, ByVal Title As String)
        If GrdBasic.Children.Count = 1 Then
            RaiseEvent PageIsLoad(Me.UniqueIdentifier, Title)
        End If
    End Sub
    Public Event NewTabOpenend(ByVal uniqueIdentifier As String, ByVal url As String)
    ''' <summary>
    ''' Re-raised only when the reporting browser belongs to this view; getitemLoad returns -1
    ''' otherwise.
    ''' </summary>
    Public Sub NewTab(ByVal Unique As String, ByVal url As String)
        Dim Newitem As Integer = getitemLoad(Unique)
        If Newitem <> -1 Then
            RaiseEvent NewTabOpenend(Me.UniqueIdentifier, url)
        End If
    End Sub

    ''' <summary>
    ''' True when there are at least two browsers and the second still has PageStart as its start
    ''' URL. Callers then retarget that blank tab instead of adding a column.
    ''' </summary>
    Function isDefaultTab()
        If GetWebCount() > 1 Then
            If CType(GrdBasic.Children(Me.GetWebSecond), CtrlInternet).UrlStart = PageStart Then
                Return True
            End If
        End If
        Return False
    End Function
    ''' <summary>
    ''' Compares each browser's current Url; with no match it falls through to False.
    ''' </summary>
    Function IsalreadyLoaded(url As String) As Boolean
        For i = 0 To Me.GrdBasic.Children.Count - 1
            If IswebControl(i) AndAlso CType(GrdBasic.Children(i), CtrlInternet).Url = url Then
                Return True
            End If
        Next
    End Function
    ''' <summary>
    ''' Opens unread feed links as columns, skipping links that are already open, while fewer than
    ''' options.RssfeedMaxopen + 1 browsers exist. Example: with RssfeedMaxopen 3, links open only
    ''' while the count is below 4. Only the first link may reuse a blank second tab.
    ''' </summary>
    Sub ListOfReadItems(LstUrlUnread As List(Of Interfaces.RssFeedLink))
        Dim item As Integer
        For i = 0 To LstUrlUnread.Count - 1
            If IsalreadyLoaded(LstUrlUnread(i).Url) = False AndAlso GetWebCount() < options.RssfeedMaxopen + 1 Then
                If i = 0 Then
                    If isDefaultTab() Then
                        ' Reusing the blank tab marks the item read at once. The item = 1 that
                        ' follows takes the second browser to be child 1.
                        CType(GrdBasic.Children(Me.GetWebSecond), CtrlInternet).UrlStart = LstUrlUnread(i).Url
                        CType(GrdBasic.Children(Me.GetWebSecond), CtrlInternet).MutliviewItem.RefreshNeeded = True
                        setAsread(LstUrlUnread(i).RssFeedID)
                        item = 1
                    Else
                        AdditemOnUrl(LstUrlUnread(i).Url)
                        item = GetWebLast()
                    End If
                Else
                    AdditemOnUrl(LstUrlUnread(i).Url)
                    item = GetWebLast()
                End If

                ' These flags make setviewHorizontal mark the item read once its column has a
                ' visible width.
                CType(GrdBasic.Children(item), CtrlInternet).MutliviewItem.RssFeedopen = True
                CType(GrdBasic.Children(item), CtrlInternet).MutliviewItem.RssFeedGuid = LstUrlUnread(i).RssFeedID
            End If
        Next

    End Sub
    ''' <summary>
    ''' Opens a single cloud as one full-width browser. Factor becomes 1, and the close and same-tab
    ''' settings come from the cloud record.
    ''' </summary>
    Public Sub OpenSoloPageCloud()
        Factor = 1
        txtFactor.Text = "1"
        factorChanged()
        Dim Favorite As New Crm.ClsClouds
        If Favorite.Fetch(MultiViewGuid) Then
            ConfirmationBeforeClose = Favorite.ConfirmationBeforeClose
            LinkSameTab = Favorite.NewWindowSametab
            AddCloud(MultiViewGuid)
        End If
        ' The first browser is told to save its downloaded icon under options.Mapicons with this
        ' view's Guid, the same path AddCloud looks for.
        Dim ImageLink = options.Mapicons & MultiViewGuid.ToString & ".jpg"
        CType(GrdBasic.Children(GetWebFirst), CtrlInternet).Icon.SaveNeeded = True
        CType(GrdBasic.Children(GetWebFirst), CtrlInternet).Icon.SaveFileName = ImageLink
        CType(GrdBasic.Children(GetWebFirst), CtrlInternet).Icon.Needed = True
        ButtonStatus()
        CType(GrdBasic.Children(GetWebFirst), CtrlInternet).PartialView = False
        CType(GrdBasic.Children(GetWebFirst), CtrlInternet).SetToolbar()
    End Sub

    ''' <summary>
    ''' Opens a single map or folder as one full-width browser and saves its icon under this view's
    ''' Guid.
    ''' </summary>
    Public Sub Openmap()
        Factor = 1
        txtFactor.Text = "1"
        factorChanged()
        Dim map As New Crm.ClsMap


        If map.Fetch(MultiViewGuid) Then
            AddMap(MultiViewGuid)
        End If

        Dim ImageLink = options.Mapicons & MultiViewGuid.ToString & ".jpg"
        CType(GrdBasic.Children(GetWebFirst), CtrlInternet).Icon.SaveNeeded = True
        CType(GrdBasic.Children(GetWebFirst), CtrlInternet).Icon.SaveFileName = ImageLink
        CType(GrdBasic.Children(GetWebFirst), CtrlInternet).Icon.Needed = True
        CType(GrdBasic.Children(GetWebFirst), CtrlInternet).PartialView = False
        CType(GrdBasic.Children(GetWebFirst), CtrlInternet).SetToolbar()
        ButtonStatus()
    End Sub


    ''' <summary>
    ''' Opens a single favorite as one full-width browser; same-tab and close settings come from the
    ''' favorite record.
    ''' </summary>
    Public Sub OpenSoloPage()
        Factor = 1
        txtFactor.Text = "1"
        factorChanged()
        Dim Favorite As New Crm.ClsFavorites
        If Favorite.Fetch(MultiViewGuid) Then
            LinkSameTab = Favorite.NewWindowSametab
            ConfirmationBeforeClose = Favorite.ConfirmationBeforeClose

            AddFavorite(MultiViewGuid)

        End If
        Dim ImageLink = options.Mapicons & MultiViewGuid.ToString & ".jpg"
        CType(GrdBasic.Children(GetWebFirst), CtrlInternet).Icon.SaveNeeded = True
        CType(GrdBasic.Children(GetWebFirst), CtrlInternet).Icon.SaveFileName = ImageLink
        CType(GrdBasic.Children(GetWebFirst), CtrlInternet).Icon.Needed = True
        CType(GrdBasic.Children(GetWebFirst), CtrlInternet).PartialView = False
        CType(GrdBasic.Children(GetWebFirst), CtrlInternet).SetToolbar()
        ButtonStatus()
    End Sub
    ''' <summary>
    ''' Updates only the text and the double-step arrows through factorChanged; Factor itself is not
    ''' changed here.
    ''' </summary>
    Public Sub SetTextFactor(ByVal tmpFactor As String)
        Me.txtFactor.Text = tmpFactor
        factorChanged()
    End Sub
    ''' <summary>
    ''' Opens a search robot. With DualView or AutoLoad, the first browser is a search page whose
    ''' links open in a second column (see ActivateOrLoad and NavigateinSecondTab). Otherwise the
    ''' view turns into a one-browser SoloPage.
    ''' </summary>
    Public Sub OpenSearchPage()

        Dim SearchRobot As New Crm.ClsSearchRobots
        If SearchRobot.Fetch(MultiViewGuid) Then
            Dim ViewItem As New CtrlInternet
            ViewItem.UniqueIdentifier = GetNewGuid()
            ViewItem.UniqueIdentifier = ViewItem.UniqueIdentifier
            ViewItem.websearch = True
            ViewItem.Behavior.OpenRssfeeds = SearchRobot.OpenRssFeeds
            If SearchRobot.DualView = True Or SearchRobot.AutoLoad = True Then
                ViewItem.Behavior.OpenLinksNewScreen = True
                ViewItem.TypePage = CtrlInternet.ETypeBrowser.SearchPage
            Else
                MultiViewType = Clouds.MultiviewType.SoloPage
                Factor = 1
                txtFactor.Text = "1"
                factorChanged()
            End If
            ViewItem.UrlStart = SearchRobot.Url
            If SearchRobot.WidthTab = 0 Then
                ViewItem.MutliviewItem.Width = 0
            Else
                ViewItem.MutliviewItem.Width = CInt(GettabWidth(SearchRobot.WidthTab, SearchRobot.Url))
            End If


            ConfirmationBeforeClose = SearchRobot.NeverClose
            ' With AutoLoad, the browser's Finisched event delivers the result links to
            ' SearchPageFinisched, which opens them as columns.
            If SearchRobot.AutoLoad = True Then
                txtFactor.Text = "1"
                factorChanged()
                Factor = 1
                ViewItem.Behavior.AutoLoad = True
                AddHandler ViewItem.Finisched, AddressOf SearchPageFinisched
            End If
            GeneralBrowserEvents(ViewItem)

            AddITem(True, ViewItem, (options.Mapicons & SearchRobot.SearchRobotsID.ToString) + ".jpg")
            ' DualView adds a second, blank PageStart column at once, so that the first result
            ' link reuses it.
            If SearchRobot.DualView = True Then
                AdditemOnUrl(PageStart, (options.Mapicons & SearchRobot.SearchRobotsID.ToString) + ".jpg")
            End If

        End If
        CType(GrdBasic.Children(GetWebFirst), CtrlInternet).PartialView = False
        CType(GrdBasic.Children(GetWebFirst), CtrlInternet).SetToolbar()


    End Sub

    Public Function GetNewGuid() As String
        Dim guidText As String = (System.Guid.NewGuid.ToString)
        Return guidText
    End Function
    ''' <summary>
    ''' Fixes the column of the browser whose UniqueIdentifier is in the splitter's Tag at its
    ''' current actual width. For the first column of a search page or RSS reader, it also stores
    ''' that width as WidthTab in the record, so the next open uses it.
    ''' </summary>
    Private Sub onDragCompleted(ByVal sender As Object, ByVal e As DragCompletedEventArgs)
        Dim splitter As GridSplitter = sender
        For i = Me.GrdBasic.Children.Count - 1 To 0 Step -1
            If IswebControl(i) = True Then
                If CType(GrdBasic.Children(i), CtrlInternet).UniqueIdentifier = splitter.Tag.ToString Then
                    GrdBasic.ColumnDefinitions(i).Width = New GridLength(GrdBasic.ColumnDefinitions(i).ActualWidth)
                    If i = 0 Then
                        Select Case MultiViewType
                            Case Clouds.MultiviewType.SearchPage
                                Dim S As New Crm.ClsSearchRobots
                                If S.Fetch(MultiViewGuid) Then
                                    S.WidthTab = GrdBasic.ColumnDefinitions(i).ActualWidth
                                    S.Update()
                                End If
                            Case Clouds.MultiviewType.RssFeedReader
                                Dim S As New Crm.ClsRssFeed
                                If S.Fetch(MultiViewGuid) Then
                                    S.WidthTab = GrdBasic.ColumnDefinitions(i).ActualWidth
                                    S.Update()
                                End If
                        End Select
                    End If
                    Exit For
                End If
            End If
        Next
        setview(False)
    End Sub
    ''' <summary>
    ''' Adds one browser as a new column, plus its icon in the strip, and refreshes the scroll range
    ''' and buttons.
    ''' </summary>
    Public Sub AddITem(ByVal AddSpliter As Boolean, ByVal ViewItem As CtrlInternet, ByVal ImageFile As String)
        Try
            ' AddSpliter is forced to False, so every column takes the remaining free width.
            ' Example: with width 1000 and nothing used, the first column gets 1000 and the used
            ' width becomes 1000; every later column therefore starts at 0 until setview lays it
            ' out.
            AddSpliter = False
            Dim v As New ColumnDefinition
            If AddSpliter Then
                v.Width = New GridLength(AdjustWidthHorizontal(ViewItem.MutliviewItem.Width, False))
            Else
                v.Width = New GridLength(AdjustWidthHorizontal(ViewItem.MutliviewItem.Width, True))
            End If
            GrdBasic.ColumnDefinitions.Add(v)
            ViewItem.UniqueIdentifier = ViewItem.UniqueIdentifier

            ViewItem.Margin = New Thickness(5)
            ViewItem.PartialView = True
            GrdBasic.Children.Add(ViewItem)
            ' Places the browser in the column just added; ColumCurrent then tracks the child
            ' count so that the next item goes one column to the right.
            Grid.SetColumn(ViewItem, ColumCurrent)
            ColumCurrent = ColumCurrent + 1
            ColumCurrent = Me.GrdBasic.Children.Count
            ' A path that is not an existing file, not relative (starting with ".") and not an
            ' "http:" address is replaced by a built-in icon chosen by the page type. An empty
            ' string, as map and plain URL items pass, takes this path too.
            If System.IO.File.Exists(ImageFile) = False And Left(ImageFile, 1) <> "." And InStr(1, ImageFile.ToUpper, "http:".ToUpper, CompareMethod.Text) = 0 Then
                Select Case ViewItem.TypePage
                    Case CtrlInternet.ETypeBrowser.Folders
                        ImageFile = "./Resources/folder.png"
                    Case CtrlInternet.ETypeBrowser.SearchPage
                        ImageFile = "./Resources/search.png"
                    Case Else
                        ImageFile = "./Resources/link.png"
                End Select
            End If
            ' An icon given as an "http:" address needs no favicon download.
            If InStr(1, ImageFile.ToUpper, "http:".ToUpper, CompareMethod.Text) > 0 Then ViewItem.Icon.Needed = False
            Dim img As New Image
            ' If the image cannot be loaded, the border is still added, with no picture, and the
            ' browser stays in place.
            Try
                Dim u As New System.Windows.Media.Imaging.BitmapImage(New System.Uri(ImageFile, UriKind.RelativeOrAbsolute))
                img.Height = 25
                img.Width = 25
                img.Margin = New Thickness(1)
                If ViewItem.UniqueIdentifier Is Nothing Then ViewItem.UniqueIdentifier = GetNewGuid()
                ' The browser's identifier in the Tag is how Imgclick, RemovePictue, IconLoaded
                ' and FullScreen match an icon to its browser. A browser that arrives without one
                ' gets a new Guid here.
                img.Tag = ViewItem.UniqueIdentifier
                AddHandler img.MouseLeftButtonDown, AddressOf Imgclick
                img.Source = u

            Catch
            End Try
            Dim brd As New Border
            brd.Tag = ViewItem.UniqueIdentifier
            brd.Margin = New Thickness(3)
            brd.Background = System.Windows.Media.Brushes.White
            brd.BorderBrush = System.Windows.Media.Brushes.Navy
            brd.CornerRadius = New System.Windows.CornerRadius(5)
            brd.BorderThickness = New Thickness(1)
            brd.Child = img
            stpImages.Children.Add(brd)
            ScrolMulti.Maximum = GetWebCount() - 1
            ScrolMulti.SmallChange = 1
            ScrolMulti.LargeChange = 1
            ButtonStatus()
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    Public Event RedirectNavigating(ByVal url As String, ByVal name As String, ByVal uniqueidentifier As String, ByVal Parent As String, ByVal Confirmation As Boolean)

    Public Event RedirectNavigating3(ByVal e As WebBrowserNewWindow2EventArgs, ByVal name As String, ByVal uniqueidentifier As String, ByVal Parent As String, ByVal Confirmation As Boolean, Url As String)
    ''' <summary>
    ''' Handles a new-window request from a browser. It is ignored when the URL is empty or the
    ''' parent browser is not in this view. With LinkSameTab, a new column is added and its
    ''' browser's Application object is handed back through e.ppDisp, so that the new window opens
    ''' inside it.
    ''' </summary>
    Public Sub ActivateOrLoad3(ByVal e As WebBrowserNewWindow2EventArgs, ByVal Name As String, ByVal BrowuniqueIdentifier As String, ByVal Parent As String, ByVal confirmation As Boolean, ByVal Url As String)

        If Url.ToString = "" Then Exit Sub
        Dim Newitem As Integer = getitemLoad(Parent)
        If Newitem = -1 Then Exit Sub
        If LinkSameTab = True Then
            AdditemOnUrl(Url.ToString())
            ' GetWebCount() - 1 is used as a child index, taking the newest browser to be the last
            ' child.
            e.ppDisp = CType(GrdBasic.Children(GetWebCount() - 1), CtrlInternet).Brw.Application
            If confirmation Then CType(GrdBasic.Children(GetWebCount() - 1), CtrlInternet).Behavior.ConfirmationBeforeClose = True
            ' When the browsers no longer fit the visible count, the view scrolls so that the new
            ' browser is leftmost.
            If GetWebCount() > Factor Then ViewCurrent = GetWebCount() - 1
            setview(False)

        Else
            ' The requesting browser's identifier goes in the uniqueidentifier slot and this
            ' control's identifier in the Parent slot.
            RaiseEvent RedirectNavigating3(e, Name, Parent, Me.UniqueIdentifier, confirmation, Url)
        End If

    End Sub


    ''' <summary>
    ''' Asks the user only when the browser has ConfirmationBeforeClose set; otherwise closing is
    ''' always allowed.
    ''' </summary>
    Function PosibletoCloseTab(ByVal Tb As CtrlInternet) As Boolean

        If Tb.Behavior.ConfirmationBeforeClose = True Then
            If Global.NorviTia.clsMessageBox.MessageBoxYesNo("Do you realy want close this browser tab '" & Tb.Title & "'", "Close Tab") = False Then
                Return False
            End If
        End If
        Return True
    End Function

    ''' <summary>
    ''' Closes the browser with the given identifier after any confirmation. When none is left,
    ''' ClosingTabBrowser tells the host to close the whole view; otherwise the view moves to the
    ''' browser before the closed index. Example: closing child 3 sets ViewCurrent to 2; closing
    ''' child 0 gives -1, which is clamped to 0.
    ''' </summary>
    Public Sub CloseTabBrowser(ByVal Unique As String)
        For i = Me.GrdBasic.Children.Count - 1 To 0 Step -1
            If IswebControl(i) = True Then
                Dim s As String = CType(GrdBasic.Children(i), CtrlInternet).UniqueIdentifier
                If s = Unique Then
                    If PosibletoCloseTab(Me.GrdBasic.Children(i)) = False Then Exit For
                    closeBrowser(i)
                    Me.GrdBasic.UpdateLayout()
                    Me.ScrolMulti.UpdateLayout()
                    Try
                        GrdBasic.Children(i) = Nothing
                    Catch : End Try
                    If GetWebCount() = 0 Then
                        RaiseEvent ClosingTabBrowser(Me.UniqueIdentifier)
                        Exit For
                    Else
                        ViewCurrent = i - 1
                        If ViewCurrent < 0 Then ViewCurrent = 0
                        setview(False)
                    End If
                    Exit For
                End If
            End If
        Next
    End Sub
    ''' <summary>
    ''' Removes the first icon border whose Tag matches and detaches its click handler. Every strip
    ''' child is cast to Border, since AddITem adds only Borders there.
    ''' </summary>
    Public Function RemovePictue(ByVal Unique As String)
        For i = 0 To Me.stpImages.Children.Count - 1
            Dim v As Border = Me.stpImages.Children(i)
            If v.Tag IsNot Nothing AndAlso v.Tag.ToString = Unique Then
                Dim v1 As Image = v.Child
                RemoveHandler v1.MouseLeftButtonDown, AddressOf Imgclick
                Me.stpImages.Children.Remove(v)
                stpImages.UpdateLayout()
                Exit For
            End If
        Next
    End Function
    ''' <summary>
    ''' Child index of the browser with this identifier, or -1. Event handlers use -1 to ignore
    ''' browsers that belong to another view.
    ''' </summary>
    Public Function getitemLoad(ByVal Unique As String) As Integer
        For i = 0 To Me.GrdBasic.Children.Count - 1
            If IswebControl(i) = True Then
                If CType(Me.GrdBasic.Children(i), CtrlInternet).UniqueIdentifier = Unique Then
                    Return i
                End If
            End If
        Next
        Return -1
    End Function
    ''' <summary>
    ''' Handles a link that should open elsewhere. Links from a search page go to the second column.
    ''' Other links become a new column when LinkSameTab is set, and are otherwise passed to the
    ''' host.
    ''' </summary>
    Public Sub ActivateOrLoad(ByVal Url As String, ByVal Name As String, ByVal BRwuniqueIdentifier As String, ByVal Parent As String, ByVal confirmation As Boolean)

        If Url = "!!!" Then
            ExtraSoloPagesLoaded = True
            Exit Sub
        End If

        Dim Newitem As Integer = getitemLoad(Parent)
        If Newitem = -1 Then Exit Sub

        Dim type = CType(GrdBasic.Children(Newitem), CtrlInternet).TypePage
        Select Case type
            Case CtrlInternet.ETypeBrowser.SearchPage
                NavigateinSecondTab(Url, False)
            Case Else
                If LinkSameTab = True Then
                    AdditemOnUrl(Url.ToString())
                    ' Since SoloPageCloud differs from SoloPage, this condition is simply "not
                    ' SoloPage". A solo page still gets the new column, but the view neither
                    ' scrolls nor relays out.
                    If GetWebCount() > Me.Factor AndAlso (MultiViewType <> Clouds.MultiviewType.SoloPage Or MultiViewType = Clouds.MultiviewType.SoloPageCloud) Then ViewCurrent = GetWebCount() - 1
                    If confirmation Then CType(GrdBasic.Children(GetWebCount() - 1), CtrlInternet).Behavior.ConfirmationBeforeClose = True
                    If MultiViewType <> Clouds.MultiviewType.SoloPage Or MultiViewType = Clouds.MultiviewType.SoloPageCloud Then setview(False)
                Else
                    RaiseEvent RedirectNavigating(Url.ToString(), "", Parent, Me.UniqueIdentifier, confirmation)
                End If

        End Select

    End Sub
    ''' <summary>
    ''' Points the second browser at url and navigates it, first adding a blank PageStart column
    ''' when fewer than two browsers exist. With no browser at all, GetWebSecond then returns 0, so
    ''' the url goes to the only browser. Errors are swallowed.
    ''' </summary>
    Public Function NavigateinSecondTab(ByVal url As String, HideRssFeedsButton As Boolean)
        Try
            If GetWebCount() < 2 Then
                Dim icon As String = ""
                If HideRssFeedsButton Then icon = "./Resources/news.png"
                AdditemOnUrl(PageStart, icon)
                ViewCurrent = 0
                setview(False)
            ElseIf (MultiViewType = Clouds.MultiviewType.RssFeedReader) Then
                If Factor = 1 Then
                    ViewCurrent = 1
                    setview(False)
                End If
            End If
            CType(GrdBasic.Children(GetWebSecond), CtrlInternet).UrlStart = url
            CType(GrdBasic.Children(GetWebSecond), CtrlInternet).navigateToStartUrl()
            ' Feed pages get the news icon and no favicon download or icon event.
            If HideRssFeedsButton Then
                CType(GrdBasic.Children(GetWebSecond), CtrlInternet).Behavior.RssFeedPage = True
                CType(GrdBasic.Children(GetWebSecond), CtrlInternet).Icon.Needed = False
                CType(GrdBasic.Children(GetWebSecond), CtrlInternet).Icon.IconLoadedSurpress = True
            End If
            ' A second column that is currently hidden, with width 0, is brought into view. A
            ' search page with Factor 1 scrolls to it alone; every other case falls back to
            ' fitting all browsers on one screen.
            If GrdBasic.ColumnDefinitions(GetWebSecond).Width = New GridLength(0) Then
                If MultiViewType = Clouds.MultiviewType.SearchPage Then
                    If Factor = 1 Then
                        ViewCurrent = 1
                        setview(False)
                    Else
                        ViewCurrent = 0
                        setFitToOnePage()
                    End If
                Else
                    ViewCurrent = 0
                    setFitToOnePage()
                End If

            End If
        Catch ex As Exception

        End Try
    End Function

    ''' <summary>
    ''' The getter always reads the scroll bar's actual width, or 0 on error; the setter only stores
    ''' a field that the getter does not read.
    ''' </summary>
    Public Property GrdBasicWidth()
        Get
            Try
                Return Me.ScrolMulti.ActualWidth
            Catch
                Return 0
            End Try
        End Get
        Set(ByVal value)
            _GrdBasicWidth = value
        End Set
    End Property

    Private _GrdBasicWidth As Integer
    Private _GrdBasicUsedWidth As Integer
    ''' <summary>
    ''' Running total of the width already handed out by AdjustWidthHorizontal, gaps included. load
    ''' and setviewHorizontal reset it to 0.
    ''' </summary>
    Public Property GrdBasicUsedWidth
        Get
            Return _GrdBasicUsedWidth
        End Get
        Set(ByVal value)
            _GrdBasicUsedWidth = value
        End Set
    End Property

    ''' <summary>
    ''' Width left to hand out. It can go negative, which AdjustWidthHorizontal clamps to 0.
    ''' </summary>
    Public Property GrdBasicFreeWidth
        Get
            Return GrdBasicWidth - GrdBasicUsedWidth
        End Get
        Set(ByVal value)
            _GrdBasicFreeWidth = value
        End Set
    End Property
    Private _GrdBasicFreeWidth As Integer

    ''' <summary>
    ''' Height counterparts of the width properties, measured on GrdBasic itself, for
    ''' AdjustHeigtVertiacal.
    ''' </summary>
    Public Property GrdBasicHeight()
        Get
            Return Me.GrdBasic.ActualHeight
        End Get
        Set(ByVal value)
            _GrdBasicHeight = value
        End Set
    End Property

    Private _GrdBasicHeight As Integer
    Private _GrdBasicUsedHeight As Integer
    Public Property GrdBasicUsedHeight
        Get
            Return _GrdBasicUsedHeight
        End Get
        Set(ByVal value)
            _GrdBasicUsedHeight = value
        End Set
    End Property

    Public Property GrdBasicFreeHeight
        Get
            Return GrdBasicHeight - GrdBasicUsedHeight
        End Get
        Set(ByVal value)
            _GrdBasicFreeHeight = value
        End Set
    End Property
    Private _GrdBasicFreeHeight As Integer
    ''' <summary>
    ''' Number of browsers shown side by side. setviewHorizontal treats 0 as 2, and ImgUp and
    ''' ImgDown keep it between 1 and the browser count.
    ''' </summary>
    Public Factor As Integer = 2
    ''' <summary>
    ''' Child index of the leftmost visible browser; the scroll bar, icon clicks, arrows and wheel
    ''' all move it.
    ''' </summary>
    Public ViewCurrent As Integer
    ''' <summary>
    ''' Column index that AddITem gives the next browser.
    ''' </summary>
    Private ColumCurrent As Integer

    ''' <summary>
    ''' Hands out a column width from the remaining free width. The last element takes everything
    ''' left. Otherwise a column gets its optimal width, or what is left if that is smaller, and 10
    ''' px of gap are counted as used. Example: width 1000, optimal 400 gives 400 (used 410); then
    ''' optimal 700 gives 590 (used 1010); the next call finds -10 free and returns 0.
    ''' </summary>
    Public Function AdjustWidthHorizontal(ByVal Optimal As Integer, ByVal lastElement As Boolean) As Integer
        Dim Result As Integer
        If lastElement = True Then
            Result = GrdBasicFreeWidth
            GrdBasicUsedWidth = GrdBasicUsedWidth + GrdBasicFreeWidth
        ElseIf GrdBasicFreeWidth < Optimal Then
            Result = GrdBasicFreeWidth
            GrdBasicUsedWidth = GrdBasicUsedWidth + GrdBasicFreeWidth + 10
        Else
            GrdBasicUsedWidth = GrdBasicUsedWidth + Optimal + 10
            Result = Optimal
        End If
        If Result < 0 Then Result = 0
        Return Result
    End Function
    ''' <summary>
    ''' Height version of AdjustWidthHorizontal, with the same rules and the same 10 px gap.
    ''' </summary>
    Public Function AdjustHeigtVertiacal(ByVal Optimal As Integer, ByVal lastElement As Boolean) As Integer

        Dim Result As Integer
        If lastElement = True Then
            Result = GrdBasicFreeHeight
            GrdBasicUsedHeight = GrdBasicUsedHeight + GrdBasicFreeHeight
        ElseIf GrdBasicFreeHeight < Optimal Then
            Result = GrdBasicFreeHeight
            GrdBasicUsedHeight = GrdBasicUsedHeight + GrdBasicFreeHeight + 10
        Else
            GrdBasicUsedHeight = GrdBasicUsedHeight + Optimal + 10
            Result = Optimal
        End If
        If Result < 0 Then Result = 0
        Return Result
    End Function

    Public Sub setview(ByVal FullScreen As Boolean)
        If ViewType = Clouds.ViewType.ViewHorizontal Then setviewHorizontal(FullScreen)
    End Sub
    ''' <summary>
    ''' Recomputes CalculatedWidth for every browser and applies it to its column. Browsers before
    ''' ViewCurrent and beyond the visible count get 0, which collapses their column. Any exception
    ''' ends the layout at that step.
    ''' </summary>
    Public Sub setviewHorizontal(ByVal FullScreen As Boolean)
        Dim nOfPh As Integer
        Dim Vn As Integer
        Dim NoToAddPlus As Integer
        Dim AllSame As Boolean
        Dim ColWidth As Integer
        Try
            factorChanged()
            ' Before the control has a measured width, nothing is laid out.
            If GrdBasicWidth = 0 Then Exit Sub
            GrdBasicUsedWidth = 0
            If Factor = 0 Then
                Factor = 2
                txtFactor.Text = Vn.ToString
                factorChanged()
            End If
            ' Visible count Vn is Factor, limited to the browsers from ViewCurrent on. Example: 5
            ' browsers, ViewCurrent 4, Factor 2 gives Vn 1.
            If Factor > GetWebCount() - ViewCurrent Then
                Vn = GetWebCount() - ViewCurrent
            Else
                Vn = Factor
            End If

            For i = 0 To Me.GrdBasic.Children.Count - 1
                If IswebControl(i) = True Then
                    ' Each browser's IsMobile flag follows whether its current Url is a mobile
                    ' link.
                    If GlobalInternet.isMobileLink(CType(Me.GrdBasic.Children(i), CtrlInternet).Url) = True Then
                        CType(Me.GrdBasic.Children(i), CtrlInternet).MutliviewItem.IsMobile = True
                        nOfPh = nOfPh + 1


                    Else
                        CType(Me.GrdBasic.Children(i), CtrlInternet).MutliviewItem.IsMobile = False

                    End If
                End If
            Next
            If nOfPh > 0 Then
            End If
            Select Case FitToOnePage
                Case True
                    Dim ActualWidth As Long
                    Dim TotaleAantal As Long = GrdBasicWidth
                    For i = 0 To Me.GrdBasic.Children.Count - 1
                        If IswebControl(i) = True Then
                            ActualWidth = ActualWidth + GrdBasic.ColumnDefinitions(i).ActualWidth
                        End If
                    Next

                    For i = 0 To Me.GrdBasic.Children.Count - 1
                        If (IswebControl(i)) = True Then
                            ' Fit-to-one-page: every browser gets an equal share after 5 px per
                            ' browser. Example: width 1000 and 4 browsers give (1000 - 20) / 4 =
                            ' 245.
                            CType(Me.GrdBasic.Children(i), CtrlInternet).MutliviewItem.CalculatedWidth = (GrdBasicWidth - (GetWebCount() * 5)) / GetWebCount

                        End If
                    Next


                Case False
                    If FullScreen = False Then
                    ElseIf FullScreen = True Then

                        For i = 0 To Me.GrdBasic.Children.Count - 1
                            If ((IswebControl(i)) = True) Then
                                CType(Me.GrdBasic.Children(i), CtrlInternet).MutliviewItem.CalculatedWidth = 0
                            End If
                        Next

                        ' Full screen: every column is collapsed except the browser at
                        ' ViewCurrent, which takes the grid's whole actual width.
                        CType(Me.GrdBasic.Children(ViewCurrent), CtrlInternet).MutliviewItem.CalculatedWidth = Me.GrdBasic.ActualWidth
                        Exit Select
                    End If

                    ' Normal layout: TW is the width left after 5 px per visible browser. OptimalW
                    ' is the equal share used by visible browsers that have no preferred Width.
                    Dim TW As Integer = GrdBasicWidth - (Vn * 5)

                    Dim OptimalW As Integer = TW / Vn
                    Dim cnt As Integer
                    For i = 0 To Me.GrdBasic.Children.Count - 1
                        If (IswebControl(i)) = True Then
                            CType(Me.GrdBasic.Children(i), CtrlInternet).MutliviewItem.CalculatedWidth = 0
                            If i < Me.ViewCurrent Then
                                CType(Me.GrdBasic.Children(i), CtrlInternet).MutliviewItem.CalculatedWidth = 0
                            Else
                                cnt = cnt + 1
                                If cnt <= Vn Then
                                    If CType(Me.GrdBasic.Children(i), CtrlInternet).MutliviewItem.Width <> 0 Then
                                        CType(Me.GrdBasic.Children(i), CtrlInternet).MutliviewItem.CalculatedWidth = CType(Me.GrdBasic.Children(i), CtrlInternet).MutliviewItem.Width
                                    Else
                                        CType(Me.GrdBasic.Children(i), CtrlInternet).MutliviewItem.CalculatedWidth = OptimalW
                                    End If
                                    ' The first visible browser receives keyboard focus.
                                    If cnt = 1 Then

                                        CType(Me.GrdBasic.Children(i), CtrlInternet).setFocus()
                                    End If
                                End If
                            End If
                        End If
                    Next

                    Dim CalculatedTotalWidth As Integer
                    For i = 0 To Me.GrdBasic.Children.Count - 1
                        If IswebControl(i) = True Then
                            CalculatedTotalWidth = CalculatedTotalWidth + CType(Me.GrdBasic.Children(i), CtrlInternet).MutliviewItem.CalculatedWidth

                            If CType(Me.GrdBasic.Children(i), CtrlInternet).MutliviewItem.Width = 0 And CType(Me.GrdBasic.Children(i), CtrlInternet).MutliviewItem.CalculatedWidth > 0 Then
                                NoToAddPlus = NoToAddPlus + 1
                            End If
                        End If
                    Next

                    ' The gap between TW and the widths given so far is spread over the visible
                    ' browsers that have no preferred width; if all visible ones have one, it is
                    ' spread over all Vn. Example: width 1010 and Vn 2 give TW 1000 and OptimalW
                    ' 500. Preferred 300 plus automatic 500 totals 800, so the automatic column
                    ' grows by 200 to 700. Preferred 600 and 600 total 1200, so each shrinks by
                    ' 100 to 500.
                    If NoToAddPlus = 0 Then NoToAddPlus = Vn
                    Dim SpaceToDeliverOrRemove As Integer
                    If CalculatedTotalWidth < TW Then
                        SpaceToDeliverOrRemove = ((TW - CalculatedTotalWidth) / NoToAddPlus) ' Add extra space
                    Else
                        SpaceToDeliverOrRemove = ((CalculatedTotalWidth - TW) / NoToAddPlus) * -1 'Remove space 
                    End If

                    Dim CountExtra As Boolean
                    For i = 0 To Me.GrdBasic.Children.Count - 1
                        If (IswebControl(i) = True) AndAlso (CType(Me.GrdBasic.Children(i), CtrlInternet).MutliviewItem.CalculatedWidth > 0 And CType(Me.GrdBasic.Children(i), CtrlInternet).MutliviewItem.Width = 0) Then CountExtra = True

                    Next
                    If CountExtra = False Then AllSame = True

                    For i = 0 To Me.GrdBasic.Children.Count - 1
                        If (IswebControl(i) = True) AndAlso (CType(Me.GrdBasic.Children(i), CtrlInternet).MutliviewItem.CalculatedWidth > 0 And CType(Me.GrdBasic.Children(i), CtrlInternet).MutliviewItem.Width = 0 Or AllSame = True And CType(Me.GrdBasic.Children(i), CtrlInternet).MutliviewItem.CalculatedWidth > 0) Then
                            CType(Me.GrdBasic.Children(i), CtrlInternet).MutliviewItem.CalculatedWidth = CType(Me.GrdBasic.Children(i), CtrlInternet).MutliviewItem.CalculatedWidth + SpaceToDeliverOrRemove

                        End If
                    Next

            End Select
            For i = 0 To Me.GrdBasic.Children.Count - 1

                If IswebControl(i) = True Then
                    If FullScreen = True Then
                        ColWidth = Me.GrdBasic.ActualWidth
                    Else
                        ColWidth = CType(Me.GrdBasic.Children(i), CtrlInternet).MutliviewItem.Width
                    End If
                    ' A CalculatedWidth of 0 collapses the column; any other value becomes a fixed
                    ' pixel width.
                    If CType(Me.GrdBasic.Children(i), CtrlInternet).MutliviewItem.CalculatedWidth = 0 Then
                        Me.GrdBasic.ColumnDefinitions(i).Width = New GridLength(0)
                    Else
                        Me.GrdBasic.ColumnDefinitions(i).Width = New GridLength(CType(Me.GrdBasic.Children(i), CtrlInternet).MutliviewItem.CalculatedWidth)
                    End If
                    ' A feed item opened by ListOfReadItems is marked read once its column has a
                    ' visible actual width.
                    If CType(Me.GrdBasic.Children(i), CtrlInternet).MutliviewItem.RssFeedopen = True AndAlso Me.GrdBasic.ColumnDefinitions(i).ActualWidth > 0 Then
                        setAsread(CType(Me.GrdBasic.Children(i), CtrlInternet).MutliviewItem.RssFeedGuid)
                    End If
                    CType(Me.GrdBasic.Children(i), CtrlInternet).MinHeight = 1
                    CType(Me.GrdBasic.Children(i), CtrlInternet).MinWidth = 1
                    ' NaN width lets the browser fill its column.
                    CType(Me.GrdBasic.Children(i), CtrlInternet).Width = Double.NaN
                End If
            Next
            ButtonStatus()
        Catch ex As Exception
        End Try
    End Sub

    Private Sub StpLeft_IsStylusCapturedChanged(sender As Object, e As DependencyPropertyChangedEventArgs) Handles StpLeft.IsStylusCapturedChanged

    End Sub

    Private Sub StpLeft_IsVisibleChanged(sender As Object, e As DependencyPropertyChangedEventArgs) Handles StpLeft.IsVisibleChanged

    End Sub

    ''' <summary>
    ''' Wheel down moves one screen forward and wheel up one screen back.
    ''' </summary>
    Private Sub StpLeft_MouseWheel(sender As Object, e As System.Windows.Input.MouseWheelEventArgs) Handles StpLeft.MouseWheel
        Select Case e.Delta
            Case Is < 0
                nexttwo()
            Case Else
                BackTwo()
        End Select
    End Sub

    ''' <summary>
    ''' Resizing the navigation strip relays out the columns.
    ''' </summary>
    Private Sub StpLeft_SizeChanged(ByVal sender As Object, ByVal e As System.Windows.SizeChangedEventArgs) Handles StpLeft.SizeChanged
        resizeing()
        setview(False)
    End Sub

    Private Sub ScrolMulti_ValueChanged(sender As Object, e As System.Windows.RoutedPropertyChangedEventArgs(Of Double)) Handles ScrolMulti.ValueChanged
        ' The scroll value runs from 0 to the browser count minus 1 and becomes the leftmost child
        ' index.
        ViewCurrent = ScrolMulti.Value
        setview(False)
    End Sub

    ''' <summary>
    ''' Clicking an icon scrolls so that its browser, matched through the identifier in the image
    ''' Tag, becomes the leftmost one.
    ''' </summary>
    Private Sub Imgclick(sender As Object, e As MouseButtonEventArgs)
        Dim img As Image = CType(sender, Image)


        For i = 0 To Me.GrdBasic.Children.Count - 1
            If IswebControl(i) = True Then
                If CType(Me.GrdBasic.Children(i), CtrlInternet).UniqueIdentifier = img.Tag.ToString Then
                    ViewCurrent = i
                    setview(False)
                    Exit For
                End If
            End If
        Next
    End Sub

    Private Sub Multiview_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
    End Sub

    Private Sub GrdBasic_MouseRightButtonDown(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles GrdBasic.MouseRightButtonDown

    End Sub

    Private Sub GrdBasic_PreviewMouseMove(sender As Object, e As System.Windows.Input.MouseEventArgs) Handles GrdBasic.PreviewMouseMove
    End Sub
    Private Sub GrdBasic_SizeChanged(ByVal sender As Object, ByVal e As System.Windows.SizeChangedEventArgs) Handles GrdBasic.SizeChanged
    End Sub

    Private Sub Multiview_PreviewMouseLeftButtonDown(sender As Object, e As MouseButtonEventArgs) Handles Me.PreviewMouseLeftButtonDown

    End Sub

    Private Sub Multiview_SizeChanged(sender As Object, e As SizeChangedEventArgs) Handles Me.SizeChanged
        If ResizeBusy = True Then Exit Sub
        resizeing()

    End Sub
    ''' <summary>
    ''' Fits the grid to the scroll bar's width and the icon scroller to the control's height less
    ''' stpBasic and 10 px, then relays out. It does nothing during load. Solo pages relay out only
    ''' while the first browser is in view, so a scrolled-to extra page keeps its layout.
    ''' </summary>
    Public Sub resizeing()
        Try
            If Isloading = True Then Exit Sub
            GrdBasic.Width = ScrolMulti.ActualWidth
            Me.ScrIco.Height = Me.ActualHeight - stpBasic.ActualHeight - 10
            If Isloading Then
            ElseIf MultiViewType = Clouds.MultiviewType.SoloPage Or MultiViewType = Clouds.MultiviewType.SoloPageCloud Then
                If ViewCurrent = 0 Then setview(False)
            Else
                setview(False)
            End If
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Home scrolls back to the first browser.
    ''' </summary>
    Private Sub ImgHome_MouseLeftButtonDown(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles ImgHome.MouseLeftButtonDown
        ViewCurrent = 0
        setview(False)
    End Sub
    Private Sub ImgBackTwo_MouseLeftButtonDown(sender As Object, e As MouseButtonEventArgs) Handles ImgBackTwo.MouseLeftButtonDown
        BackTwo()

    End Sub
    ''' <summary>
    ''' Moves back one screen. From the browser left of the view it adds preferred widths until they
    ''' exceed the grid's width, and the browser just to the right of that point becomes leftmost.
    ''' Columns without a preferred width add 0, so with only such columns the view returns to 0.
    ''' Example: grid 1000, browsers 1 to 3 at 400 each, ViewCurrent 4: the sums are 400, 800 and
    ''' 1200 at browser 1, so ViewCurrent becomes 2.
    ''' </summary>
    Sub BackTwo()
        If ViewCurrent = 0 Then Exit Sub
        If GrdBasic.Children.Count = 0 Then Exit Sub
        Dim FoundOne As Boolean
        Dim WidthC As Integer
        For i = ViewCurrent - 1 To 0 Step -1
            If IswebControl(i) Then
                WidthC = WidthC + CType(Me.GrdBasic.Children(i), CtrlInternet).MutliviewItem.Width
                If WidthC > Me.GrdBasic.ActualWidth Then
                    ViewCurrent = i + 1
                    FoundOne = True
                    Exit For
                End If
            End If
        Next
        If FoundOne = False Then
            ViewCurrent = 0
        End If
        If ViewCurrent < 0 Then ViewCurrent = 0
        If ViewCurrent > GetWebCount() Then ViewCurrent = GetWebCount()
        setview(False)
    End Sub
    Private Sub ImgNextTwo_MouseLeftButtonDown(sender As Object, e As MouseButtonEventArgs) Handles ImgNextTwo.MouseLeftButtonDown
        nexttwo()
    End Sub
    ''' <summary>
    ''' Moves forward one screen by making the first collapsed column at or after ViewCurrent the
    ''' leftmost. When no collapsed column is found, it goes to the last browser and lays it out
    ''' full screen. Nothing happens when the last browser is already leftmost.
    ''' </summary>
    Sub nexttwo()
        If GetWebCount() = 0 Then Exit Sub
        If ViewCurrent + 1 = GetWebCount() Then Exit Sub
        For i = ViewCurrent To Me.GrdBasic.Children.Count - 1
            If IswebControl(i) = True AndAlso GrdBasic.ColumnDefinitions(i).ActualWidth = 0 Then
                ViewCurrent = i
                setview(False)
                Exit Sub
            End If
        Next
        ViewCurrent = GetWebCount() - 1
        setview(True)

    End Sub
    Private Sub ImgBack_MouseLeftButtonDown(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles ImgBack.MouseLeftButtonDown
        previousone()
    End Sub
    ''' <summary>
    ''' Steps back one browser; nothing happens at the first.
    ''' </summary>
    Sub previousone()
        If ViewCurrent = 0 Then
        Else
            ViewCurrent = ViewCurrent - 1
            setview(False)
        End If

    End Sub
    Private Sub ImgNext_MouseLeftButtonDown(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles ImgNext.MouseLeftButtonDown
        NextOne()
    End Sub

    ''' <summary>
    ''' Steps forward one browser; nothing happens at the last.
    ''' </summary>
    Sub NextOne()
        If ViewCurrent = GetWebCount() - 1 Then
        Else
            ViewCurrent = ViewCurrent + 1
            setview(False)
        End If

    End Sub
    ''' <summary>
    ''' Toggles the maximised state of the browser with this identifier. Maximising sets ViewCurrent
    ''' to the position of its icon in the strip, which matches its child index because icons and
    ''' browsers are added in the same order. Restoring always happens on the first pass of the
    ''' loop, so ViewCurrent becomes 0.
    ''' </summary>
    Public Sub FullScreen(ByVal UniqeIdentifier As String)
        Dim bw As Border
        For i = 0 To Me.stpImages.Children.Count - 1
            bw = Me.stpImages.Children(i)
            Dim I1 As Integer = getitemLoad(UniqeIdentifier)
            If CType(Me.GrdBasic.Children(I1), CtrlInternet).MutliviewItem.Maxstate = False Then
                If bw.Tag.ToString <> UniqeIdentifier Then Continue For
                CType(Me.GrdBasic.Children(I1), CtrlInternet).MutliviewItem.Maxstate = True
                ViewCurrent = i

                setview(True)
                Exit For
            Else
                CType(Me.GrdBasic.Children(I1), CtrlInternet).MutliviewItem.Maxstate = False
                ViewCurrent = i
                setview(False)
                Exit For
            End If
        Next
    End Sub

    ''' <summary>
    ''' Browser supplied from outside for the pagerUrl3 type. It must be assigned before load,
    ''' because AdditemOnUrl3 configures this instance instead of creating one.
    ''' </summary>
    Public ViewItem3As As CtrlInternet
    ''' <summary>
    ''' Adds the supplied ViewItem3As as a single, already-loaded page (LoadingEnd). The string
    ''' argument is given to AddITem as the icon file.
    ''' </summary>
    Public Sub AdditemOnUrl3(ByVal icon As String)

        ViewItem3As.UniqueIdentifier = GetNewGuid()
        ViewItem3As.Margin = New Thickness(5)
        Factor = 1
        txtFactor.Text = "1"
        factorChanged()
        ViewItem3As.LoadingEnd = True
        GeneralBrowserEvents(ViewItem3As)
        AddITem(True, ViewItem3As, icon)
        ViewItem3As.SetToolbar()
        ViewItem3As.ParentID = Me.parentID
    End Sub
    ''' <summary>
    ''' Adds a new browser for url with an optional icon. An empty url marks the browser as already
    ''' loaded and switches the view to one browser per screen.
    ''' </summary>
    Sub AdditemOnUrl(url As String, Optional ByVal Icon As String = "")
        Dim ViewItem5 As New CtrlInternet
        ViewItem5.UniqueIdentifier = GetNewGuid()
        ViewItem5.Margin = New Thickness(5)
        ViewItem5.UrlStart = url
        If url = "" Then
            Factor = 1
            txtFactor.Text = "1"
            factorChanged()
            ViewItem5.LoadingEnd = True
        Else
        End If
        GeneralBrowserEvents(ViewItem5)
        AddITem(True, ViewItem5, Icon)
        ViewItem5.SetToolbar()
        ViewItem5.ParentID = Me.parentID
    End Sub

    ''' <summary>
    ''' The browser is shut down first. Then the child and its column at the same index are removed
    ''' together, so later browsers keep matching column indices. Loops that close several browsers
    ''' must therefore run backwards.
    ''' </summary>
    Public Sub closeBrowser(ByVal index As Integer)
        DirectCast(GrdBasic.Children(index), CtrlInternet).Width = 0
        GrdBasic.ColumnDefinitions(index).Width = New GridLength(0)
        closeBrowserBrw(GrdBasic.Children(index))
        GrdBasic.Children.RemoveAt(index)
        GrdBasic.ColumnDefinitions.RemoveAt(index)
        GrdBasic.UpdateLayout()
    End Sub
    ''' <summary>
    ''' Removes the browser's icon, closes the browser, detaches its own handlers, marks the close
    ''' as regular, disposes the embedded browser and its host. Any failure is swallowed, so a
    ''' partly closed browser is not reported.
    ''' </summary>
    Public Sub closeBrowserBrw(ByVal browser As CtrlInternet)
        Try
            Try
                RemovePictue(browser.UniqueIdentifier)
            Catch
            End Try
            Refresh.AllRefresh()
            browser.closeBrowser()
            browser.REMOVEHANDLERS()
            browser.RegularClose = True
            browser.Brw.Dispose()
            browser.DispatchWinhost()

            browser = Nothing

        Catch
        End Try
    End Sub
    ''' <summary>
    ''' Closes every browser except child 0, the search or source page, walking backwards. A
    ''' multi-search view then gets a blank PageStart second tab back. The view returns to the first
    ''' browser.
    ''' </summary>
    Public Sub CloseChilderenSearch(ByVal parentiD As String)
        For v = Me.GrdBasic.Children.Count - 1 To 1 Step -1
            If IswebControl(v) = True Then
                GrdBasic.ColumnDefinitions(v).Width = New GridLength(0)
                RemovePictue(CType(Me.GrdBasic.Children(v), CtrlInternet).UniqueIdentifier)
                closeBrowser(v)
            End If
        Next
        ColumCurrent = 1
        If MultiViewType = Clouds.MultiviewType.SearchPageMultiSeach AndAlso GetWebCount() < 2 Then
            AdditemOnUrl(PageStart)
        End If
        FirstMultipleSearch = True
        ViewCurrent = 0
        setview(False)
    End Sub
    Dim FirstMultipleSearch
    Public Event IconIsloaded(ByVal UniqueIdentifier As String, ByVal FileName As String)
    ''' <summary>
    ''' Puts the loaded icon file into the matching border's image. For the first icon of a
    ''' single-page kind of view, it also tells the host, so that the tab icon can follow. Filename
    ''' must be an absolute URI.
    ''' </summary>
    Public Sub IconLoaded(ByVal unique As String, ByVal Filename As String)
        For i = 0 To Me.stpImages.Children.Count - 1
            Dim t = stpImages.Children(i)
            If t.GetType.ToString = "System.Windows.Controls.Border" Then
                Dim bw As Border = Me.stpImages.Children(i)
                If Not bw.Tag = Nothing Then
                    If bw.Tag.ToString = unique Then
                        If i = 0 Then
                            Select Case MultiViewType
                                Case Clouds.MultiviewType.RssFeedReader, Clouds.MultiviewType.SoloPage, Clouds.MultiviewType.SoloPageCloud, Clouds.MultiviewType.pagerUrl, Clouds.MultiviewType.pagerUrl3
                                    RaiseEvent IconIsloaded(Me.UniqueIdentifier, Filename)
                            End Select
                        End If

                        Dim im As Image = bw.Child

                        Dim ur As New System.Windows.Media.Imaging.BitmapImage(New System.Uri(Filename, UriKind.Absolute))
                        im.Source = ur

                        Exit For
                    End If
                End If
            End If
        Next
    End Sub
    ''' <summary>
    ''' With one browser, the navigation strip and scroll row are hidden and every arrow is dimmed.
    ''' Otherwise the arrows are dimmed at the ends: back and home when ViewCurrent is 0, forward at
    ''' the last browser.
    ''' </summary>
    Sub ButtonStatus()
        If GetWebCount() = 1 Then
            StpLeft.Visibility = Windows.Visibility.Hidden
            ScrolMulti.Visibility = Windows.Visibility.Hidden
            RowScroll.Height = New GridLength(0)
            colLeft.Width = New GridLength(0)

        Else
            StpLeft.Visibility = Windows.Visibility.Visible
            ScrolMulti.Visibility = Windows.Visibility.Visible
            RowScroll.Height = New GridLength(30)
            colLeft.Width = New GridLength(50)
        End If
        If ViewCurrent = 0 Then
            Me.ImgHome.Opacity = 0.5
            Me.ImgBack.Opacity = 0.5
            Me.ImgBackTwo.Opacity = 0.5
            Me.ImgNext.Opacity = 1
            Me.ImgNextTwo.Opacity = 1
        ElseIf ViewCurrent = GetWebCount() - 1 Then
            Me.ImgHome.Opacity = 1
            Me.ImgBack.Opacity = 1
            Me.ImgBackTwo.Opacity = 1
            Me.ImgNext.Opacity = 0.5
            Me.ImgNextTwo.Opacity = 0.5
        Else
            Me.ImgHome.Opacity = 1
            Me.ImgBack.Opacity = 1
            Me.ImgBackTwo.Opacity = 1

            Me.ImgNext.Opacity = 1
            Me.ImgNextTwo.Opacity = 1

        End If
        ' A multiple-link view has no child pages to clear, so that button is collapsed.
        If MultiViewType = Clouds.MultiviewType.MultipleLink Then ImgClearChilderen.Visibility = Windows.Visibility.Collapsed
        If GetWebCount() = 1 Then
            Me.ImgNext.Opacity = 0.5
            Me.ImgNextTwo.Opacity = 0.5
            Me.ImgBack.Opacity = 0.5
            Me.ImgBackTwo.Opacity = 0.5
        End If
    End Sub


    ''' <summary>
    ''' Receives the result links of an auto-loading search page. Every column except the search
    ''' page is closed, then each non-empty link reuses a blank second tab or becomes a new browser
    ''' flagged RefreshNeeded for LoadWebsites. For SearchPage, CloseChilderenSearch adds no blank
    ''' tab, so every link gets a new column; for SearchPageMultiSeach, the first link reuses the
    ''' blank tab.
    ''' </summary>
    Public Sub SearchPageFinisched(links As List(Of HLinks), parentID As String)
        If links.Count = 0 Then Exit Sub
        CloseChilderenSearch("")
        For i = 0 To links.Count - 1
            Dim SecondBrowser As CtrlInternet
            If links(i).Link <> "" Then

                If isDefaultTab() Then
                    CType(GrdBasic.Children(Me.GetWebSecond), CtrlInternet).UrlStart = links(i).Link
                    CType(GrdBasic.Children(Me.GetWebSecond), CtrlInternet).MutliviewItem.RefreshNeeded = True
                Else
                    SecondBrowser = New CtrlInternet
                    SecondBrowser.UniqueIdentifier = GetNewGuid()
                    SecondBrowser.ParentID = parentID
                    SecondBrowser.UrlStart = links(i).Link
                    ' The new browser's identifier is written back into the link, so the caller
                    ' can find the column that belongs to it.
                    links(i).UniqueIdentifier = SecondBrowser.UniqueIdentifier
                    GeneralBrowserEvents(SecondBrowser)
                    AddITem(True, SecondBrowser, "")

                    CType(GrdBasic.Children(GetWebCount() - 1), CtrlInternet).MutliviewItem.RefreshNeeded = True
                    setview(False)
                End If
            End If
        Next
        ' With one browser per screen, the view skips the search page and shows the first result.
        If links.Count > 0 AndAlso Me.Factor = 1 Then
            ViewCurrent = 1
            setview(False)
        End If

    End Sub
    ''' <summary>
    ''' Clears the maximised state of every browser, so that fit-to-one-page starts from normal
    ''' columns.
    ''' </summary>
    Function NoMax()
        For i = 0 To Me.GrdBasic.Children.Count - 1
            If IswebControl(i) = True Then

                CType(GrdBasic.Children(i), CtrlInternet).MutliviewItem.Maxstate = False
            End If
        Next
    End Function
    ''' <summary>
    ''' Restores each browser's preferred width from WidthOriginal.
    ''' </summary>
    Function OriginalWidth()
        For i = 0 To Me.GrdBasic.Children.Count - 1
            If IswebControl(i) = True Then
                CType(GrdBasic.Children(i), CtrlInternet).MutliviewItem.Width = CType(GrdBasic.Children(i), CtrlInternet).MutliviewItem.WidthOriginal
            End If
        Next
    End Function
    ''' <summary>
    ''' Runs one layout with FitToOnePage on and then turns it off again. Later ordinary setview
    ''' calls return to the normal layout, while FittoOnePageState remembers the mode for the toggle
    ''' button.
    ''' </summary>
    Function setFitToOnePage()
        FittoOnePageState = True
        NoMax()
        ViewCurrent = 0
        FitToOnePage = True
        setview(False)
        FitToOnePage = False
    End Function

    Dim FittoOnePageState As Boolean
    Dim ModusMaxtabs As Boolean
    ''' <summary>
    ''' Toggles between showing all browsers on one screen and the original preferred widths,
    ''' swapping the button image each time.
    ''' </summary>
    Private Sub ImgFittToOnePage_MouseLeftButtonDown(sender As Object, e As MouseButtonEventArgs) Handles ImgFittToOnePage.MouseLeftButtonDown
        If Me.ModusMaxtabs = False Then
            Dim s As New System.Windows.Media.Imaging.BitmapImage(New System.Uri("./Resources/LayoutFull.png", UriKind.RelativeOrAbsolute))
            ImgFittToOnePage.Source = s
            ModusMaxtabs = True
        Else
            Dim s As New System.Windows.Media.Imaging.BitmapImage(New System.Uri("./Resources/LayoutMore.png", UriKind.RelativeOrAbsolute))
            ImgFittToOnePage.Source = s
            ModusMaxtabs = True
            ModusMaxtabs = False
        End If
        If FittoOnePageState = False Then
            setFitToOnePage()
        Else
            FittoOnePageState = False
            OriginalWidth()
            ViewCurrent = 0
            setview(False)
        End If
    End Sub

    Private Sub ImgClearChilderen_MouseLeftButtonDown(sender As Object, e As MouseButtonEventArgs) Handles ImgClearChilderen.MouseLeftButtonDown
        CloseChilderenSearch("")
    End Sub

    ''' <summary>
    ''' Flags every browser for a reload. In search and RSS views, the second browser is reset to
    ''' the blank PageStart page, with child index 1 taken as the second browser. LoadWebsites then
    ''' navigates them.
    ''' </summary>
    Private Sub ImgRefreshAll_MouseLeftButtonDown(sender As Object, e As MouseButtonEventArgs) Handles ImgRefreshAll.MouseLeftButtonDown
        For i = 0 To Me.GrdBasic.Children.Count - 1
            If IswebControl(i) = True Then
                CType(GrdBasic.Children(i), CtrlInternet).MutliviewItem.RefreshNeeded = True
                If i = 1 Then
                    Select Case MultiViewType
                        Case Clouds.MultiviewType.SearchPageMultiSeach, Clouds.MultiviewType.SearchPage, Clouds.MultiviewType.RssFeedReader
                            CType(GrdBasic.Children(i), CtrlInternet).UrlStart = PageStart
                    End Select
                End If
            End If
        Next
        LoadWebsites()
    End Sub

    ''' <summary>
    ''' Replaces a blocked page with an inline notice in the browser with this identifier. The
    ''' browser's start URL becomes options.PageNotAllowed and its navigation bar is hidden. The
    ''' blocked site or word is HTML-encoded, so it shows as text and not as markup.
    ''' </summary>
    Public Sub forbidden(ByVal UniqueIdentifier As String, ByVal Word As String, ByVal Forbiddentype As EforbiddenType)
        Dim xx As Integer = getitemLoad(UniqueIdentifier)
        CType(GrdBasic.Children(xx), CtrlInternet).UrlStart = options.PageNotAllowed
        CType(GrdBasic.Children(xx), CtrlInternet).NoChechForbodden = True
        CType(GrdBasic.Children(xx), CtrlInternet).Behavior.HideNavigationBar = True
        Dim CB As String = "<H2>Albatross Security</H2>"
        CB = CB & "<p>"
        CB = CB & "You can you have no access to this page."
        If Forbiddentype = EforbiddenType.Site Then
            CB = CB & "The access to the site " & System.Net.WebUtility.HtmlEncode(Word) & " is blocked"
        Else
            CB = CB & "The content of this page has some explicit words that are not compatible with our company values: " & System.Net.WebUtility.HtmlEncode(Word)
        End If
        CB = CB & "</p>"
        CType(GrdBasic.Children(xx), CtrlInternet).Brw.DocumentText = CB
    End Sub

    ''' <summary>
    ''' Gives options.SearchTabUrl a default when it is empty.
    ''' </summary>
    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        If options.SearchTabUrl = "" Then options.SearchTabUrl = "HTTP://WWW.STARTPAGE.EXAMPLE/cwdefault.html"

    End Sub

    ''' <summary>
    ''' The icon scroller's wheel moves by whole screens, like the navigation strip.
    ''' </summary>
    Private Sub ScrIco_MouseWheel(sender As Object, e As MouseWheelEventArgs) Handles ScrIco.MouseWheel
        Select Case e.Delta
            Case Is < 0
                nexttwo()
            Case Else
                BackTwo()
        End Select
    End Sub

    Private Sub ScrIco_PreviewMouseWheel(sender As Object, e As MouseWheelEventArgs) Handles ScrIco.PreviewMouseWheel
        Select Case e.Delta
            Case Is < 0
                nexttwo()
            Case Else
                BackTwo()
        End Select
    End Sub
    Dim dtPrevopiousR As New Date
    Dim PreviousxR As New List(Of Integer)
    Dim firstTimeR As Boolean

    Dim dtPrevopiousL As New Date
    Dim PreviousxL As New List(Of Integer)
    Dim firstTimeL As Boolean

    Dim busy As Boolean

    ''' <summary>
    ''' Marks one feed item read in the database. A failed fetch does nothing, and errors are
    ''' ignored.
    ''' </summary>
    Public Function setAsread(RsFeeditemId)
        Try
            Dim RssFeedItem As New Crm.ClsRssFeedItem(Crm.ClsGlobal.ConnectionDatabase)

            If RssFeedItem.Fetch(RsFeeditemId) Then
                RssFeedItem.Read = True
                RssFeedItem.Update()
            End If
        Catch ex As Exception
        End Try
    End Function


    ''' <summary>
    ''' Shows one more browser per screen, up to the browser count. When too few browsers remain
    ''' from ViewCurrent on, the view shifts left. Example: 5 browsers, ViewCurrent 4, Factor from 2
    ''' to 3: 5 - 4 = 1 &lt; 3, so ViewCurrent becomes 2. The new count is saved for multiple-link
    ''' views.
    ''' </summary>
    Private Sub ImgUp_MouseLeftButtonDown(sender As Object, e As MouseButtonEventArgs) Handles ImgUp.MouseLeftButtonDown

        If Factor = GetWebCount() Then Exit Sub
        Factor = Factor + 1
        If GetWebCount() - ViewCurrent < Factor Then ViewCurrent = GetWebCount() - Factor
        savecount()
        setview(False)
        txtFactor.Text = Trim(Factor)
        factorChanged()
    End Sub
    ''' <summary>
    ''' Shows one browser fewer per screen, down to 1, and saves the count for multiple-link views.
    ''' </summary>
    Private Sub ImgDown_MouseLeftButtonDown(sender As Object, e As MouseButtonEventArgs) Handles ImgDown.MouseLeftButtonDown
        If Factor = 1 Then Exit Sub
        Factor = Factor - 1
        setview(False)
        savecount()
        txtFactor.Text = Trim(Factor)
        factorChanged()
    End Sub
    ''' <summary>
    ''' Only a multiple-link view stores its visible count, as OneTabItems, which OpenMultipleLink
    ''' reads back.
    ''' </summary>
    Sub savecount()
        If MultiViewType = Clouds.MultiviewType.MultipleLink Then
            Dim Multiple As New Crm.ClsMultipleLink
            If Multiple.Fetch(MultiViewGuid) Then
                Multiple.OneTabItems = Factor
                Multiple.Update()
            End If
        End If
    End Sub
    Private Sub ImgUp_MouseLeftButtonDown1(sender As Object, e As MouseButtonEventArgs)

    End Sub
    ''' <summary>
    ''' After the RSS panel splitter is dragged, the columns are laid out once. The panel width is
    ''' kept in options when it exceeds 100 px. GridSplitterBusy, set when the drag started, is
    ''' cleared.
    ''' </summary>
    Private Sub GrdSplitter_DragCompleted(sender As Object, e As DragCompletedEventArgs) Handles GrdSplitter.DragCompleted
        If ResizeBusy = True Then Exit Sub
        resizeing()
        setview(False)
        Try
            If colRss.ActualWidth > 100 Then options.PanelWidth = colRss.ActualWidth
        Catch ex As Exception

        End Try
        GridSplitterBusy = False
    End Sub
    ''' <summary>
    ''' RSS panel, created on first use by loadRssFeed(feeds) and unloaded by CloseMultiview.
    ''' </summary>
    Private WithEvents RssFeedActionSelection As Interfaces.ISelection
    ''' <summary>
    ''' Set when the user closes the RSS panel; automatic feed discovery then leaves the panel
    ''' closed.
    ''' </summary>
    Private RssDontShow As Boolean

    ''' <summary>
    ''' Shows the RSS panel for the feeds a page announced, creating it on first use or reopening it
    ''' at options.PanelWidth. It clears this view's group, then puts each feed into the group keyed
    ''' by this control's UniqueIdentifier, updating known URLs and adding new ones. Names are cut
    ''' to 50 characters.
    ''' </summary>
    Public Sub loadRssFeed(feeds As RssFeedsFromPage)
        Dim RssFeed As New Crm.ClsRssFeed(Crm.ClsGlobal.ConnectionDatabase, True)
        Dim FoundID As Guid
        If RssFeedActionSelection Is Nothing Then
            RssFeedActionSelection = New UserControls.CtrlRssFeedActionSelection
            AddHandler RssFeedActionSelection.ClickItemUrl, AddressOf RssFeedSelectUrl
            AddHandler RssFeedActionSelection.ClickItemListUrl, AddressOf RssFeedSelectUrlList
            AddHandler RssFeedActionSelection.ClickClose, AddressOf RssFeedClose
            RssFeedActionSelection.Hidden = True
            BrdRssFeed.Child = RssFeedActionSelection
            colRss.Width = New GridLength(options.PanelWidth)
            colSplitter.Width = New GridLength(5)
            ImgClearChilderen.Visibility = Windows.Visibility.Collapsed
        ElseIf colRss.ActualWidth = 0 Then
            colRss.Width = New GridLength(options.PanelWidth)
            colSplitter.Width = New GridLength(5)
        End If
        RssFeed.SetGuidToNothing(New Guid(UniqueIdentifier.ToString))
        For i = 0 To feeds.RssFeedsItems.Count - 1
            If RssFeed.UrlExist(feeds.RssFeedsItems(i).RssLink, FoundID) Then
                RssFeed.Fetch(FoundID)
                RssFeed.AutoOpenlinks = True
                RssFeed.GroupIdentifier = New Guid(UniqueIdentifier.ToString)
                RssFeed.Update()
            Else
                RssFeed.Name = Left(feeds.RssFeedsItems(i).RssName, 50)
                RssFeed.Url = feeds.RssFeedsItems(i).RssLink
                RssFeed.GroupIdentifier = New Guid(UniqueIdentifier.ToString)
                RssFeed.RefreshByOpen = True
                RssFeed.Password = ""
                RssFeed.AutoOpenlinks = True
                RssFeed.VisibleDate = True
                RssFeed.AddNew()
            End If
        Next
        GeneralRssFeed.RssAutoLoad = True
        RssFeedActionSelection.UniqueIdentifier = New Guid(UniqueIdentifier.ToString)
        RssFeedActionSelection.Load()
    End Sub

    ''' <summary>
    ''' Hides the panel and its splitter, and remembers the choice for FeedsFound.
    ''' </summary>
    Public Sub RssFeedClose()
        RssDontShow = True
        colRss.Width = New GridLength(0)
        colSplitter.Width = New GridLength(0)
    End Sub

    ''' <summary>
    ''' Opens the chosen feed item in the first browser and scrolls back to it.
    ''' </summary>
    Private Sub RssFeedSelectUrl(Url As String)
        ImgClearChilderen.Visibility = Windows.Visibility.Visible
        CType(GrdBasic.Children(GetWebFirst), CtrlInternet).StartRss = True
        CType(GrdBasic.Children(GetWebFirst), CtrlInternet).UrlRss = Url
        CType(GrdBasic.Children(GetWebFirst), CtrlInternet).navigateToRssUrl()
        ViewCurrent = 0
        setview(False)
    End Sub

    ''' <summary>
    ''' Replaces the child pages with the chosen feed items. Each one reuses a blank second tab or
    ''' becomes a new feed browser flagged for loading; AddITem gives it an identifier when it
    ''' builds the icon. The view then starts at the first item.
    ''' </summary>
    Private Sub RssFeedSelectUrlList(Url As List(Of String))
        CloseChilderenSearch("")
        For i = 0 To Url.Count - 1
            Dim NewBrowser As CtrlInternet
            If Url(i) <> "" Then
                If isDefaultTab() Then
                    CType(GrdBasic.Children(Me.GetWebSecond), CtrlInternet).UrlStart = Url(i)
                    CType(GrdBasic.Children(Me.GetWebSecond), CtrlInternet).Behavior.RssFeedPage = True
                    CType(GrdBasic.Children(Me.GetWebSecond), CtrlInternet).MutliviewItem.RefreshNeeded = True
                Else
                    NewBrowser = New CtrlInternet
                    NewBrowser.ParentID = parentID
                    NewBrowser.UrlStart = Url(i)
                    NewBrowser.Behavior.RssFeedPage = True
                    GeneralBrowserEvents(NewBrowser)
                    AddITem(True, NewBrowser, "")
                    CType(GrdBasic.Children(GetWebCount() - 1), CtrlInternet).MutliviewItem.RefreshNeeded = True
                    setview(False)
                End If
            End If
        Next
        ImgClearChilderen.Visibility = Windows.Visibility.Visible
        ViewCurrent = 1
        setview(False)
    End Sub

    ''' <summary>
    ''' Skipped while the splitter is being dragged, so that the layout runs once, when the drag
    ''' completes.
    ''' </summary>
    Private Sub BrdRssFeed_SizeChanged(sender As Object, e As SizeChangedEventArgs) Handles BrdRssFeed.SizeChanged
        If GridSplitterBusy = True Then Exit Sub
        resizeing()
    End Sub
    Private Sub GrdSplitter_DragStarted(sender As Object, e As DragStartedEventArgs) Handles GrdSplitter.DragStarted
        GridSplitterBusy = True
    End Sub
    ''' <summary>
    ''' True between DragStarted and DragCompleted of the RSS splitter.
    ''' </summary>
    Private GridSplitterBusy As Boolean


    Private Sub txtFactor_TextInput(sender As Object, e As System.Windows.Input.TextCompositionEventArgs) Handles txtFactor.TextInput

    End Sub

    ''' <summary>
    ''' Shows the double-step arrows only when the text box holds a number above 1; text that is not
    ''' a number leaves them as they are. Factor itself is not read or set here, so callers set it
    ''' separately.
    ''' </summary>
    Public Sub factorChanged()
        Try
            If CInt(txtFactor.Text) > 1 Then
                ImgBackTwo.Visibility = Windows.Visibility.Visible
                ImgNextTwo.Visibility = Windows.Visibility.Visible
            Else
                ImgBackTwo.Visibility = Windows.Visibility.Collapsed
                ImgNextTwo.Visibility = Windows.Visibility.Collapsed
            End If
        Catch ex As Exception
        End Try
    End Sub
End Class
