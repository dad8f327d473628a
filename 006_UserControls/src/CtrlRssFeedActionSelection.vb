' Shows a vertical stack of feed reader pages, one RsFeedreaderLight.MainPage per RSS feed record,
' built by loadFeeds from a DataView filtered by group, by name search or, in page mode, by the
' GroupIdentifier held in UniqueIdentifier. Each page's events come back here: urlClick reloads a
' group or channel or raises ClickFeedUrl, fullscreenOne and the next/previous handlers collapse
' the other pages and track the shown one in currentIndex and RssFeedIDCurrent, and addtoFavorites
' opens the detail dialog. Refreshing runs one page at a time: a DispatcherTimer tick or loadFeeds
' calls RefrechByOpen, which opens the first page still waiting, and each page's jobDone calls it
' again until none remain and the timer is rearmed. Load has to run first, since it sets
' DefaultGroupName and CurrentGroup, which loadFeeds and the reloads after edit and delete use,
' while edit and delete need a feed shown full so that RssFeedIDCurrent is set.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Documents
Imports System.Windows.Input
Imports Microsoft.Win32
Imports System.Collections.Generic
Imports ControlLibrary
Imports NorviTia
Imports Crm
Imports Interfaces

Partial Public Class CtrlRssFeedActionSelection
    Inherits UserControl
    Implements ISelection
#Region "Varibles"
    ''' <summary>
    ''' Current layout of the selection. setview is the only code here that assigns it, always to
    ''' Alfabet, and IsItemSelected and GetRssFeedID only produce a real answer in the Block case.
    ''' </summary>
    Public SelectionView As viewLayout

    Enum viewLayout
        Alfabet
        Tree
        Block
    End Enum

    ''' <summary>
    ''' Shared feed record used by ConnectionString, AddNewITem, PossibleToDo, UptdateItem and
    ''' deleteItem. Unload swaps in a new instance, so AddNewITem writes the connection string into
    ''' it again before use.
    ''' </summary>
    Public rssfeed As New Crm.ClsRssFeed
    Private _connectionstring As String
    ''' <summary>
    ''' Refresh timer. New creates one, startTimer replaces it with a timer wired to
    ''' RefrechByOpenStart, and Unload sets it to Nothing, after which RefrechByOpen and the Loaded
    ''' handler leave it alone.
    ''' </summary>
    Dim TmrStart As System.Windows.Threading.DispatcherTimer
    ''' <summary>
    ''' True until the first loadFeeds call ends. That first load does not call RefrechByOpen, so
    ''' the refresh round is left to the two-second start tick; later loads start it at once.
    ''' </summary>
    Dim startup As Boolean = True
    ''' <summary>
    ''' Keeps Expander1_Expanded from writing options.ViewRssFeed while Load or the alphabetic
    ''' reload is running. initForm clears it part way through Load.
    ''' </summary>
    Dim _IsLoading As Boolean
    ''' <summary>
    ''' Feed list that loadAlfabet fetches for non-administrators to collect group names.
    ''' </summary>
    Dim dvw As DataView
    Public Event ClickItemListUrl(ByVal url As List(Of String)) Implements ISelection.ClickItemListUrl
    ''' <summary>
    ''' Record id of the page shown full, or Guid.Empty when none is. UptdateItem, deleteItem and
    ''' PossibleToDo all act on this id.
    ''' </summary>
    Dim RssFeedIDCurrent As System.Guid
    ''' <summary>
    ''' Child index in stpFeeds of the page shown full, -1 when none. Without page mode, child 0 is
    ''' the root row, so feed pages start at 1.
    ''' </summary>
    Dim currentIndex As Integer
    ''' <summary>
    ''' Set by fullscreenOne; FullScreenCurrent keeps the last index shown full.
    ''' </summary>
    Dim FullScreenMode As Boolean
    Dim FullScreenCurrent As Integer
    ''' <summary>
    ''' True while setNextPrevious (or a previous click) is switching pages. fullscreenOne returns
    ''' at once while it is set, so FullScreen events arriving meanwhile do not change the layout.
    ''' </summary>
    Dim nextLoading As Boolean
    ''' <summary>
    ''' Width of the rwinfeed column, taken once by layHasSearchItems while grdB still equals the
    ''' default GridLength value, and put back whenever search feeds are listed.
    ''' </summary>
    Dim grdB As GridLength
    ''' <summary>
    ''' Page mode flag. Only the UniqueIdentifier setter turns it on in this class; it makes
    ''' loadFeeds ignore its filter and drop the root row.
    ''' </summary>
    Dim _FeedFromPage As Boolean
    ''' <summary>
    ''' Cleared at the start of each loadFeeds call and set when any loaded feed has SearchFeed on;
    ''' layHasSearchItems reads it.
    ''' </summary>
    Dim hasonsearchItem As Boolean 'has going is search 
    ''' <summary>
    ''' Set by loadFeeds when a single feed could not be opened full because the control was too
    ''' small; the next SizeChanged does the switch and clears it.
    ''' </summary>
    Dim DoitByResize As Boolean


#End Region

#Region "Declaration"
    ''' <summary>
    ''' Stops and drops the timer, replaces the shared record and tears down every page. Any
    ''' exception on the way is caught and ignored, so Unload never throws to its caller.
    ''' </summary>
    Public Sub Unload() Implements ISelection.Unload
        Try
            If TmrStart IsNot Nothing Then
                TmrStart.IsEnabled = False
            End If
            TmrStart = Nothing
            rssfeed = New Crm.ClsRssFeed
            UnloadObjects()
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Closes each page and detaches the same five handlers loadFeeds attaches, so a removed page
    ''' no longer calls back into this control. It walks from the last child down to 0, then empties
    ''' the stack. Each child is cast to MainPage, so any other child type in stpFeeds raises
    ''' InvalidCastException.
    ''' </summary>
    Public Sub UnloadObjects()
        For i As Int32 = Me.stpFeeds.Children.Count - 1 To 0 Step -1
            CType(stpFeeds.Children(i), RsFeedreaderLight.MainPage).Close()
            RemoveHandler CType(stpFeeds.Children(i), RsFeedreaderLight.MainPage).UrlClicked, AddressOf urlClick
            RemoveHandler CType(stpFeeds.Children(i), RsFeedreaderLight.MainPage).UrlClickedList, AddressOf urlClickList
            RemoveHandler CType(stpFeeds.Children(i), RsFeedreaderLight.MainPage).FullScreen, AddressOf fullscreenOne
            RemoveHandler CType(stpFeeds.Children(i), RsFeedreaderLight.MainPage).jobDone, AddressOf JobDone
            RemoveHandler CType(stpFeeds.Children(i), RsFeedreaderLight.MainPage).AddToFavorites, AddressOf addtoFavorites
        Next
        For i As Int32 = Me.stpFeeds.Children.Count - 1 To 0 Step -1
            Me.stpFeeds.Children.RemoveAt(i)
        Next

        For i As Int32 = Me.stpFeeds.Children.Count - 1 To 0 Step -1
            Me.stpFeeds.Children.RemoveAt(i)
        Next

        stpFeeds.Children.Clear()
    End Sub
    Private Sub LstRssFeed_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)
        ' Only a left-button release goes on to OkClick.
        If e.ChangedButton = System.Windows.Input.MouseButton.Left Then
            OkClick()
        End If
    End Sub
    Private Sub LstRssFeed_SelectionChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs)
    End Sub

    ''' <summary>
    ''' Untyped property. Setting it also sets ConnectionStringDatabase on the shared rssfeed
    ''' record, so both use the same database.
    ''' </summary>
    Public Property ConnectionString()
        Get
            Return _connectionstring
        End Get
        Set(ByVal value)
            _connectionstring = value
            rssfeed.ConnectionStringDatabase = value
        End Set
    End Property

    ''' <summary>
    ''' Each call builds a fresh timer whose first tick comes after 2000 ms. RefrechByOpenStart
    ''' stops it on that tick, and RefrechByOpen later sets the interval to
    ''' options.RssFeedRefreshSeconds.
    ''' </summary>
    Public Sub startTimer()

        TmrStart = New System.Windows.Threading.DispatcherTimer()

        AddHandler TmrStart.Tick, AddressOf RefrechByOpenStart

        TmrStart.Interval = TimeSpan.FromMilliseconds(2000)
        TmrStart.Start()

    End Sub
    ''' <summary>
    ''' A timer object always exists after construction, but it only runs when auto refresh is not
    ''' stopped in options.
    ''' </summary>
    Public Sub New()
        InitializeComponent()

        TmrStart = New System.Windows.Threading.DispatcherTimer()
        If options.RssStopRefresh = False Then
            startTimer()
        End If

    End Sub

    ''' <summary>
    ''' Never changed in this class, so RefreshNeeded always compares times.
    ''' </summary>
    Private RefreshNews As Boolean = True
    Private _RefreshSeconds As Integer
    Private _RefreshTime As DateTime
    Private _RefreshNeeded As Boolean
    Private _UniqueIdentifier As System.Guid
    Private _NoHidden As Boolean
    Private _ExtraFilter As String = ""

    ''' <summary>
    ''' Passes a page's list of clicked urls on to the host through ClickItemListUrl.
    ''' </summary>
    Public Sub urlClickList(ByVal url As List(Of String))
        RaiseEvent ClickItemListUrl(url)
    End Sub
    ''' <summary>
    ''' Pages report clicks in three ways. A root row click treats url as a group name and opens
    ''' that group. A channel click reloads CurrentGroup limited to that channel plus all channel
    ''' feeds; for CurrentGroup News and url Tech the filter is GroupName = 'News' and ( channel =
    ''' 'Tech' or ChannelFeed = True ). Any other url except N is raised to the host as
    ''' ClickFeedUrl. Single quotes are doubled before going into the filter.
    ''' </summary>
    Public Sub urlClick(ByVal url As String, ByVal channelfeed As Boolean, ByVal channelfeedroot As Boolean)
        If channelfeedroot = True Then

            ' Loading a new list means no page is shown full any more.
            currentIndex = -1
            CurrentGroup = url
            openselection(url)
            Exit Sub
        End If
        If channelfeed = True Then

            currentIndex = -1
            loadFeeds("GroupName = '" & Replace(CurrentGroup, "'", "''") & "' and ( channel = '" & Replace(url, "'", "''") & "' or ChannelFeed = True )", False, CurrentGroup)
        Else
            If url = "N" Then
                Exit Sub
            End If
            RaiseEvent ClickFeedUrl(url)
        End If
    End Sub

    ''' <summary>
    ''' Order matters: the default group name is read before any loadFeeds call, because loadFeeds
    ''' compares against it to add home feeds, and initForm runs before the feeds are built. If the
    ''' default group cannot be fetched, every feed is loaded with an empty filter.
    ''' </summary>
    Public Sub Load() Implements ISelection.Load
        _IsLoading = True
        Dim Grp As New Crm.ClsGroups
        DefaultGroupId = Grp.GetDefaultID()

        If Grp.Fetch(DefaultGroupId) Then
            DefaultGroupName = Grp.GroupName
        End If
        setLabel()
        initForm()
        currentIndex = -1
        Dim rootGrouop As New Crm.ClsGroups
        ' CurrentGroup is set here so that later channel clicks, edits and deletes reload this
        ' group.
        If rootGrouop.Fetch(rootGrouop.GetDefaultID) Then
            CurrentGroup = rootGrouop.GroupName

            Dim cn As Int32 = 0
            loadFeeds(" GroupName = '" & Replace(Convert.ToString(rootGrouop.GroupName), "'", "''") & "'", False, rootGrouop.GroupName)

        Else
            loadFeeds("", False, "")
        End If

    End Sub

    ''' <summary>
    ''' Called by a page with its own mainindex, which equals its child position. On true, every
    ''' other page drops to height 0 and is collapsed, except the root row at child 0, which stays
    ''' at 30 pixels when not in page mode. The chosen page takes the scroll area height minus 10.
    ''' On false every page goes back to 30 pixels and visible. Example: a root row and three feeds,
    ''' index 2: child 0 is 30, children 1 and 3 are 0, child 2 fills the view.
    ''' </summary>
    Public Sub fullscreenOne(ByVal index As Integer, ByVal fullScreen As Boolean, ByVal RssFeedID As System.Guid)
        If nextLoading = True Then
            Exit Sub
        End If
        If fullScreen = True Then
            FullScreenMode = True
            RssFeedIDCurrent = RssFeedID
            currentIndex = index
            For C As Int32 = 0 To stpFeeds.Children.Count - 1 Step 1
                If C <> index Then
                    If FeedFromPage = True Then
                        CType(stpFeeds.Children(C), RsFeedreaderLight.MainPage).Height = 0
                        CType(stpFeeds.Children(C), RsFeedreaderLight.MainPage).Visibility = Windows.Visibility.Collapsed
                    Else
                        If C <> 0 Then
                            CType(stpFeeds.Children(C), RsFeedreaderLight.MainPage).Height = 0
                            CType(stpFeeds.Children(C), RsFeedreaderLight.MainPage).Visibility = Windows.Visibility.Collapsed
                        Else
                            CType(stpFeeds.Children(C), RsFeedreaderLight.MainPage).Height = 30
                        End If
                    End If
                End If
            Next
            FullScreenCurrent = index
            CType(stpFeeds.Children(index), RsFeedreaderLight.MainPage).Height = scrollFeeds.ActualHeight - 10
        Else
            RssFeedIDCurrent = System.Guid.Empty
            currentIndex = -1
            FullScreenMode = False
            For C As Int32 = 0 To stpFeeds.Children.Count - 1 Step 1
                CType(stpFeeds.Children(C), RsFeedreaderLight.MainPage).Height = 30
                CType(stpFeeds.Children(C), RsFeedreaderLight.MainPage).Visibility = Windows.Visibility.Visible
            Next
        End If
    End Sub

    ''' <summary>
    ''' Page mode hides the search bar and extra functions; the favourites link stays hidden in both
    ''' modes. layHasSearchItems then sizes the search parts.
    ''' </summary>
    Public Sub setLayout()
        If FeedFromPage = True Then
            stpSearch.Visibility = Windows.Visibility.Hidden
            SearchAlfabet.Visibility = Windows.Visibility.Collapsed
            txthpSwithToMyFavorites.Visibility = Windows.Visibility.Hidden
            stpExtrafunctions.Visibility = Windows.Visibility.Collapsed
        Else
            stpSearch.Visibility = Windows.Visibility.Visible
            SearchAlfabet.Visibility = Windows.Visibility.Visible
            txthpSwithToMyFavorites.Visibility = Windows.Visibility.Hidden
            stpExtrafunctions.Visibility = Windows.Visibility.Visible
        End If
        layHasSearchItems()
    End Sub

    ''' <summary>
    ''' The column width is captured before the ActualWidth check, so it is stored even on a call
    ''' before the first layout. With search feeds listed, the search label, icon and text box get
    ''' their widths back and the column is restored; without them they shrink to 0 but the search
    ''' panel stays visible. Exceptions are caught and ignored.
    ''' </summary>
    Public Sub layHasSearchItems()
        Try
            If grdB = Nothing Then
                grdB = rwinfeed.Width
            End If
            If Me.ActualWidth = 0 Then
                Exit Sub
            End If
            If hasonsearchItem = True Then
                rwinfeed.Width = grdB
                lblSearch.Width = 30
                imgSearch.Width = 20
                txtsearch.Width = Double.NaN
                stpSearch.Background = Brushes.White
                stpSearch.Visibility = Windows.Visibility.Visible
                SearchAlfabet.Visibility = Windows.Visibility.Visible
                stpSearchWords.Visibility = Windows.Visibility.Visible
            Else
                lblSearch.Width = 0
                imgSearch.Width = 0
                txtsearch.Width = 0
                stpSearch.Visibility = Windows.Visibility.Visible
                rwinfeed.Width = New GridLength(0)
                stpSearchWords.Visibility = Windows.Visibility.Collapsed
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Reads the clicked feed by id and, when it exists, opens the detail dialog in add mode with
    ''' its name and url, the default group and RefreshByOpen already filled in. When the fetch
    ''' fails no dialog opens. The list is not reloaded after the dialog closes.
    ''' </summary>
    Public Sub addtoFavorites(ByVal RsfeedGuid As System.Guid)
        Dim rss As New Crm.ClsRssFeed(Crm.ClsGlobal.ConnectionDatabase(), False)
        If rss.Fetch(RsfeedGuid) Then
            Dim newRss As Crm.ClsRssFeed
            Dim values As Hashtable
            Dim groupId As System.Guid
            Dim grp As New Crm.ClsGroups
            groupId = grp.GetDefaultID
            newRss = New Crm.ClsRssFeed
            Dim scrRssFeed As New ScrRssFeedDetail
            scrRssFeed.RssFeed = newRss
            values = New Hashtable
            values("Name") = rss.Name
            values("Url") = rss.Url
            values("GroupID") = groupId
            values("RefreshByOpen") = True
            scrRssFeed.DefaulValues = values
            scrRssFeed.HideSaveAndNew = True
            scrRssFeed.StatusAddNew()
            scrRssFeed.Owner = Window.GetWindow(Me)
            scrRssFeed.ShowDialog()
            If scrRssFeed.Tag = "OK" Then
            End If
        End If
    End Sub

    Public Property FeedFromPage As Boolean
        Get
            Return _FeedFromPage
        End Get
        Set(ByVal value As Boolean)
            _FeedFromPage = value
        End Set
    End Property

    ''' <summary>
    ''' Rebuilds the whole page stack. Sql is a row filter for GetListRssFeed, with quotes already
    ''' doubled by the caller. When GroupName matches the default group name, " or home = true" is
    ''' added to the end of the text as it stands, so home feeds join the default group's list.
    ''' </summary>
    Public Sub loadFeeds(ByVal Sql As String, ByVal Alfabetic As Boolean, ByVal GroupName As String)
        Dim cn As Integer
        Dim isDefaultGroup As Boolean
        If GroupName = DefaultGroupName Then
            Sql &= " or home = true"
            isDefaultGroup = True
        End If
        ' The wait cursor is cleared at the end of this method.
        Mouse.OverrideCursor = Cursors.Wait
        hasonsearchItem = False
        Connection.RssRefreshNoNeeded()
        setLayout()
        Dim dv As DataView
        Dim rss As Crm.ClsRssFeed
        ' Page mode ignores Sql and selects the feeds of the page whose id is in UniqueIdentifier,
        ' written as a {guid {...}} literal.
        If FeedFromPage = True Then
            rss = New Crm.ClsRssFeed(Crm.ClsGlobal.ConnectionDatabase())
            dv = rss.GetListRssFeed("GroupIdentifier= {guid {" & UniqueIdentifier.ToString() & "}}")
        Else
            rss = New Crm.ClsRssFeed
            dv = rss.GetListRssFeed(Sql)
        End If
        ' Alphabetic loads sort by Name; every other load keeps the stored Sequence order.
        If Alfabetic = True Then
            dv.Sort = "Name"
        Else
            dv.Sort = "Sequence"
        End If
        ' Old pages must be torn down before new ones are added, or their handlers would stay
        ' attached and the stack would mix old and new pages.
        UnloadObjects()
        scrollFeeds.Content = stpFeeds
        Dim startIndex As Integer
        If FeedFromPage = True Then
            startIndex = 0
        Else
            startIndex = -1
        End If
        Dim feedHeight As Long
        Dim setupItem As RsFeedreaderLight.SetupItem
        Dim page As RsFeedreaderLight.MainPage
        Dim setup As RsFeedreaderLight.ClsSetup
        Dim searchFeed As Crm.ClsSearchFeed
        ' When FeedFromPage is False the loop starts at -1 and builds an extra first page, the
        ' "Select Channel Group" root row. Child index 0 is then that root, and feed row C sits at
        ' child C + 1. fullscreenOne, openall, setNextPrevious and hpnext all rely on this
        ' offset.
        For C As Int32 = startIndex To dv.Count - 1
            ' Every handler added here has a matching RemoveHandler in UnloadObjects; adding an
            ' event here means adding it there too.
            page = New RsFeedreaderLight.MainPage
            page.DefaultGroupID = DefaultGroupId
            ' Count of feed records, not of children; the root row is not counted.
            page.FamilityCount = dv.Count
            AddHandler page.UrlClicked, AddressOf urlClick
            AddHandler page.UrlClickedList, AddressOf urlClickList
            AddHandler page.FullScreen, AddressOf fullscreenOne
            AddHandler page.jobDone, AddressOf JobDone
            AddHandler page.AddToFavorites, AddressOf addtoFavorites
            ' For the root row nothing is fetched, so the setup below reads the fields of the
            ' freshly created rss object.
            If C > -1 Then
                rss.Fetch(dv(C)("RssFeedID"))
            End If
            page.Margin = New Thickness(0)
            ' mainindex is the child position the page will take: in page mode feed C is child C,
            ' otherwise child C + 1. Example: first feed, C = 0, without page mode gets mainindex
            ' 1.
            If FeedFromPage = True Then
                page.mainindex = C
            Else
                page.mainindex = C + 1
            End If
            page.FeedWebpage = FeedFromPage
            page.DefaultGroup = isDefaultGroup
            setup = New RsFeedreaderLight.ClsSetup
            setupItem = New RsFeedreaderLight.SetupItem
            setupItem.FeedUrl = rss.Url
            setupItem.Password = rss.Password
            setupItem.Logon = rss.logon
            setupItem.Encoding = rss.Encoding
            setupItem.feedName = rss.Name
            setupItem.VisibleAutor = rss.VisibleAuthor
            setupItem.VisibleDate = rss.VisibleDate
            If C = -1 Then
                setupItem.MinState = True
            ElseIf dv(C)("MaxState") = False Then
                setupItem.MinState = True
            Else
                setupItem.MinState = False
            End If
            ' Whatever the branches above chose, every page is set up minimised here.
            setupItem.MinState = True
            setupItem.SchemaColors = rss.SchemaColor
            setupItem.HiddenMenu = rss.HiddenMenu
            ' A search feed switches on the search bar. If it names a search definition that can
            ' be fetched, the token $SITE$ in UrlSearch and UrlSearchNext is replaced by this
            ' feed's Url; otherwise the plain Url stays as the feed address.
            If rss.SearchFeed = True Then
                hasonsearchItem = True
                If rss.SearchFeedID <> System.Guid.Empty Then
                    searchFeed = New Crm.ClsSearchFeed
                    If searchFeed.Fetch(rss.SearchFeedID) Then
                        setupItem.FeedUrl = Replace(searchFeed.UrlSearch, "$SITE$", rss.Url)
                        page.FeedUrlSearchNext = Replace(searchFeed.UrlSearchNext, "$SITE$", rss.Url)
                    End If
                End If
                setupItem.Search = True
            End If
            setupItem.KeepItem = rss.KeepItem
            setupItem.ChannelFeed = rss.ChannelFeed
            setup.ColSetup.Add(setupItem)
            ' The root row gets a fixed colour scheme, no menu and the caption Select Channel
            ' Group, and clicks on it come back to urlClick as root clicks.
            If C = -1 Then
                page.ChannelFeedRoot = True
                setupItem.SchemaColors = "Gradient Blue"
                setupItem.HiddenMenu = True
                setupItem.feedName = "Select Channel Group"
            Else
                page.RssFeedID = dv(C)("RssFeedID")
                ' Feeds marked RefreshByOpen join the refresh round. When auto refresh is stopped
                ' they are marked done at once, so RefrechByOpen passes them over.
                If dv(C)("RefreshByOpen") = True Then
                    page.RefreshNeeded = True
                    If options.RssStopRefresh = True Then
                        page.RefreshDone = True
                    End If
                End If
                ' Search feeds never join the refresh round, even when RefreshByOpen is set.
                If dv(C)("SearchFeed") = True Then
                    page.RefreshNeeded = False
                End If
            End If
            page.channelfeed = rss.ChannelFeed
            page.SetParameters(setup.ColSetup(0))
            ' All pages start as 30-pixel rows; fullscreenOne and setNextPrevious change heights
            ' later.
            page.Height = 30
            stpFeeds.Children.Add(page)
            cn += 1
            feedHeight = 0
            ' A single feed is opened at once; the root row is not. If the control is 100 pixels
            ' high or less (for example ActualHeight 0 before the first layout), the switch to full
            ' state waits for the first SizeChanged through DoitByResize.
            If dv.Count = 1 AndAlso C > -1 Then
                feedHeight = CLng(Me.ActualHeight)
                page.Load()
                If feedHeight > 100 Then
                    page.switchstate()
                Else
                    DoitByResize = True
                End If
            End If
            cn += 1
        Next
        ' After the first load, a new list starts its refresh round straight away unless auto
        ' refresh is stopped.
        If startup = False Then
            If options.RssStopRefresh = False Then
                RefrechByOpen()
            End If
        Else
            startup = False
        End If
        ' The search words row is shown only when at least one search feed was loaded.
        If hasonsearchItem = True Then
            SearchAlfabet.Visibility = Windows.Visibility.Visible
            stpSearchWords.Visibility = Windows.Visibility.Visible
        Else
            stpSearch.Visibility = Windows.Visibility.Visible
            stpSearchWords.Visibility = Windows.Visibility.Collapsed
        End If
        setLayout()
        layHasSearchItems()
        SearchAlfabet.LabelSearch = "Feed"
        Mouse.OverrideCursor = Nothing
    End Sub

    ''' <summary>
    ''' Non-administrators lose the edit icon and footer, and only see the add icon if
    ''' CanAddFavorites allows it; administrators get the footer and the add icon. Clearing
    ''' _IsLoading here lets the expander handler work again for the rest of Load.
    ''' </summary>
    Public Sub initForm()
        loadAlfabet()
        If user.Administrator = False Then
            imgEdit.Visibility = Windows.Visibility.Hidden
            GridEditInvisible()
        Else
            imgEdit.Visibility = Windows.Visibility.Visible
        End If
        If user.Administrator = False Then
            GridEditInvisible()
        Else
            SptExtendedEditFooter.Visibility = Windows.Visibility.Visible
            BrdExtendedEditFooter.Visibility = Windows.Visibility.Visible
            visiblemenus(Windows.Visibility.Visible)
        End If
        SetFocusText()
        _IsLoading = False
    End Sub

    Public Property RefreshSeconds As Integer
        Get
            Return _RefreshSeconds
        End Get
        Set(ByVal value As Integer)
            _RefreshSeconds = value
        End Set
    End Property

    Public Property RefreshTime As DateTime
        Get
            Return _RefreshTime
        End Get
        Set(ByVal value As DateTime)
            _RefreshTime = value
        End Set
    End Property

    ''' <summary>
    ''' Worked out on each read: true when more than RefreshSeconds seconds have passed since
    ''' RefreshTime. Example: RefreshTime 10:00:00, RefreshSeconds 60, now 10:01:30 gives 90 &gt;
    ''' 60, so True; at exactly 60 seconds it is False. A value set through the setter is lost on
    ''' the next read.
    ''' </summary>
    Public Property RefreshNeeded As Boolean
        Get
            _RefreshNeeded = False
            If RefreshNews = True Then
                If DateDiff(DateInterval.Second, RefreshTime, DateTime.Now) > RefreshSeconds Then
                    _RefreshNeeded = True
                End If
            End If
            Return _RefreshNeeded
        End Get
        Set(ByVal value As Boolean)
            _RefreshNeeded = value
        End Set
    End Property

    ''' <summary>
    ''' Each page raises jobDone when it has finished, which moves the refresh round on to the next
    ''' waiting page.
    ''' </summary>
    Public Sub JobDone()
        RefrechByOpen()
    End Sub

    ''' <summary>
    ''' Opens at most one page per call: the first that needs refresh and is not yet done. It is
    ''' marked done before openfeed, so if jobDone comes back before openfeed returns, that page is
    ''' passed over. Only when no page waits is the timer rearmed, at RssFeedRefreshSeconds times
    ''' 1000 ms (300 gives 300000 ms), and not at all when that setting is 0, auto refresh is
    ''' stopped or the timer was dropped.
    ''' </summary>
    Public Sub RefrechByOpen()
        If TmrStart IsNot Nothing Then
            TmrStart.IsEnabled = False
        End If
        For C As Int32 = 0 To stpFeeds.Children.Count - 1 Step 1
            If CType(stpFeeds.Children(C), RsFeedreaderLight.MainPage).RefreshNeeded = True And CType(stpFeeds.Children(C), RsFeedreaderLight.MainPage).RefreshDone = False Then
                CType(stpFeeds.Children(C), RsFeedreaderLight.MainPage).RefreshDone = True
                CType(stpFeeds.Children(C), RsFeedreaderLight.MainPage).openfeed()
                Exit Sub
            End If
        Next
        If options.RssFeedRefreshSeconds = 0 Then
            Exit Sub
        End If
        If options.RssStopRefresh = False AndAlso TmrStart IsNot Nothing Then
            TmrStart.Interval = TimeSpan.FromMilliseconds(options.RssFeedRefreshSeconds * 1000)
            TmrStart.IsEnabled = True
            TmrStart.Start()
        End If
    End Sub

    ''' <summary>
    ''' Hides the edit footer; the add icon still depends on CanAddFavorites.
    ''' </summary>
    Public Sub GridEditInvisible()
        SptExtendedEditFooter.Visibility = Windows.Visibility.Hidden
        BrdExtendedEditFooter.Visibility = Windows.Visibility.Hidden
        If user.CanAddFavorites = False Then
            visiblemenus(Windows.Visibility.Collapsed)
        Else
            visiblemenus(Windows.Visibility.Visible)
        End If
    End Sub

    Public Sub visiblemenus(ByVal vis As Visibility)
        imgAddNew.Visibility = vis
    End Sub

    ''' <summary>
    ''' Setting any value, Guid.Empty included, turns on page mode, and nothing in this class turns
    ''' it off again.
    ''' </summary>
    Public Property UniqueIdentifier As System.Guid Implements ISelection.UniqueIdentifier
        Get
            Return _UniqueIdentifier
        End Get
        Set(ByVal value As System.Guid)
            FeedFromPage = True
            _UniqueIdentifier = value
        End Set
    End Property

    ''' <summary>
    ''' Stored in _NoHidden. When True, ExtraFilter adds Hidden = False and loadAlfabet passes it to
    ''' GetGroupName.
    ''' </summary>
    Public Property Hidden As Boolean Implements ISelection.Hidden
        Get
            Return _NoHidden
        End Get
        Set(ByVal value As Boolean)
            _NoHidden = value
        End Set
    End Property

    ''' <summary>
    ''' Example: Hidden True and no extra filter gives " Hidden = False"; Hidden True with "X = 1"
    ''' gives "X = 1 and Hidden = False"; Hidden False returns the stored filter unchanged.
    ''' </summary>
    Public Property ExtraFilter As String
        Get
            If Hidden = True Then
                If _ExtraFilter = "" Then
                    Return " Hidden = False"
                End If
                Return _ExtraFilter & " and Hidden = False"
            End If
            Return _ExtraFilter
        End Get
        Set(ByVal value As String)
            _ExtraFilter = value
        End Set
    End Property

    ''' <summary>
    ''' Clears the block selection and walks the group list only when there is more than one group.
    ''' Administrators walk every group from GetGroupName; other users walk their feed list and take
    ''' each GroupsGroupName once. The group whose id is the default is marked selected.
    ''' </summary>
    Public Function loadAlfabet()
        blockGuid = System.Guid.Empty
        Dim dvGroups As DataView
        Dim defaultId As System.Guid
        Dim grp As New Crm.ClsGroups
        defaultId = grp.GetDefaultID
        dvGroups = rssfeed.GetGroupName(Hidden)
        Dim item As ListBoxItem
        Dim groupNames As String
        Dim rss As Crm.ClsRssFeed
        Dim itemUser As ListBoxItem
        If dvGroups.Count > 1 Then
            If user.Administrator = True Then
                For C As Int32 = 0 To dvGroups.Count - 1
                    item = New ListBoxItem
                    item.FontWeight = FontWeights.Normal
                    item.Foreground = Brushes.Blue
                    item.Content = dvGroups(C)("GroupName")
                    If CType(dvGroups(C)("GroupID"), System.Guid) = defaultId Then
                        item.IsSelected = True
                    End If
                Next
            Else
                rss = New Crm.ClsRssFeed
                dvw = rss.GetListRssFeed("")
                For C As Int32 = 0 To dvw.Count - 1
                    ' groupNames holds each seen name wrapped in asterisks, for example
                    ' *News**Sport*. InStr finds *News* in it and skips the repeat; on the first
                    ' row groupNames is Nothing and InStr returns 0.
                    If InStr(1, groupNames, "*" + dvw(C)("GroupsGroupName") + "*") = 0 Then
                        itemUser = New ListBoxItem
                        itemUser.Foreground = Brushes.Blue
                        itemUser.Content = dvw(C)("GroupsGroupName")
                        groupNames = groupNames + ("*" + dvw(C)("GroupsGroupName") + "*")
                        If CType(dvw(C)("GroupID"), System.Guid) = defaultId Then
                            itemUser.IsSelected = True
                        End If
                    End If
                Next
            End If
        End If
        setview(viewLayout.Alfabet)
    End Function

    Public Sub SetVisibility(ByVal VisState As Visibility) Implements ISelection.SetVisibility
        Me.Visibility = VisState
    End Sub

    ''' <summary>
    ''' Focuses the search control and its text box; called from initForm, openselection and the
    ''' Loaded handler.
    ''' </summary>
    Public Sub SetFocusText() Implements ISelection.SetFocusText
        SearchAlfabet.Focus()
        SearchAlfabet.setFocusText()
    End Sub
#End Region
#Region "Properties"
    ''' <summary>
    ''' Raised from urlClick for a plain item url; it serves ISelection.ClickItemUrl.
    ''' </summary>
    Private Event ClickFeedUrl(ByVal url As String) Implements ISelection.ClickItemUrl
    Public Event ClickItem(ByVal Gd As System.Guid) Implements ISelection.ClickItem
    Public Event ClickItemLong(ByVal Lsdf As Long) Implements ISelection.ClickItemLong
    Public Event ClickEdit() Implements ISelection.ClickEdit
    Public Event ClickClose() Implements ISelection.ClickClose

    ''' <summary>
    ''' In the Tree and Alfabet cases the function ends without a Return and so yields False; only
    ''' the Block view checks blockGuid.
    ''' </summary>
    Public Function IsItemSelected() As Boolean
        Select Case SelectionView
            Case viewLayout.Tree
            Case viewLayout.Alfabet
            Case viewLayout.Block
                If blockGuid <> System.Guid.Empty Then
                    Return True
                Else
                    Return False
                End If
        End Select
    End Function

    ''' <summary>
    ''' Yields blockGuid only in the Block view with a block chosen; otherwise the function returns
    ''' Guid.Empty.
    ''' </summary>
    Public Function GetRssFeedID() As System.Guid
        Select Case SelectionView
            Case viewLayout.Alfabet
            Case viewLayout.Tree
            Case viewLayout.Block
                If blockGuid <> System.Guid.Empty Then
                    GetRssFeedID = blockGuid
                End If
        End Select
    End Function

    Public Sub OkClick()
    End Sub

    Public Property ReturnOk As Boolean
        Get
            Return _ReturnOk
        End Get
        Set(ByVal value As Boolean)
            _ReturnOk = value
        End Set
    End Property
    Dim _ReturnOk As Boolean

    Private _rssfeedid As System.Guid = Nothing
    Public Property RssFeedID As Guid
        Get
            Return _rssfeedid
        End Get
        Set(ByVal value As System.Guid)
            _rssfeedid = value
        End Set
    End Property

    ''' <summary>
    ''' Set by Load from the default group; loadFeeds compares GroupName with DefaultGroupName to
    ''' add home feeds.
    ''' </summary>
    Dim DefaultGroupId As System.Guid
    Dim DefaultGroupName As String

    ''' <summary>
    ''' Enter in the search control runs a name search.
    ''' </summary>
    Private Sub AlfabetsearchcLICK(ByVal txt As String) Handles SearchAlfabet.EnterClick
        dosearch(txt)
    End Sub
    Private Sub Alfabetsearch(ByVal txt As String) Handles SearchAlfabet.searchChanged

    End Sub
    ''' <summary>
    ''' Name search across all groups, with the extra filter added when present. Example: O'Neil
    ''' becomes Name like '%O''Neil%'. GroupName is passed as an empty string.
    ''' </summary>
    Sub dosearch(ByVal txt As String)
        If ExtraFilter <> "" Then
            loadFeeds("Name like '%" & Replace(txt, "'", "''") & "%' and " & ExtraFilter, False, "")
        Else
            loadFeeds("Name like '%" & Replace(txt, "'", "''") & "%'", False, "")
        End If
    End Sub
    ''' <summary>
    ''' Reloads every feed sorted by name, with the loading flag set so the expander handler leaves
    ''' the options alone.
    ''' </summary>
    Private Sub SearchAlfabet_AlfabeticClick() Handles SearchAlfabet.AlfabeticClick
        _IsLoading = True
        loadFeeds("", True, "")
        _IsLoading = False
    End Sub
#End Region
#Region "Event From Extendedediting or popup"
    Private Sub hpEditForm_Close(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles imgClose.MouseDown
        RaiseEvent ClickClose()
    End Sub
    Private Sub HpExtendededit_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        RaiseEvent ClickEdit()
    End Sub
    Private Sub SptExtendedEdit1_MouseLeftButtonDown(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles SptExtendedEditFooter.PreviewMouseLeftButtonDown
        RaiseEvent ClickEdit()
    End Sub
    Private Sub imgUpdateExt2_MouseLeftButtonDown2(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)
        RaiseEvent ClickEdit()
    End Sub

    ''' <summary>
    ''' The name All Rss Feeds or an empty name loads every feed without the extra filter; any other
    ''' name loads that group, with the extra filter when present. Focus then returns to the search
    ''' box.
    ''' </summary>
    Public Sub openselection(ByVal name As String)

        If name = "All Rss Feeds" Or name = "" Then
            loadFeeds("", False, "")
        Else
            If ExtraFilter <> "" Then
                loadFeeds(" GroupName = '" & Replace(Convert.ToString(name), "'", "''") & "' And " & ExtraFilter, False, name)
            Else
                loadFeeds(" GroupName = '" & Replace(Convert.ToString(name), "'", "''") & "'", False, name)

            End If

        End If
        SetFocusText()

    End Sub



    Private Sub CtrlRssFeedSelection_IsEnabledChanged(ByVal sender As Object, ByVal e As System.Windows.DependencyPropertyChangedEventArgs) Handles Me.IsEnabledChanged
    End Sub
    Private Sub CtrlRssFeedSelection_IsHitTestVisibleChanged(ByVal sender As Object, ByVal e As System.Windows.DependencyPropertyChangedEventArgs) Handles Me.IsHitTestVisibleChanged
    End Sub
    Private Sub CtrlRssFeedSelection_IsVisibleChanged(ByVal sender As Object, ByVal e As System.Windows.DependencyPropertyChangedEventArgs) Handles Me.IsVisibleChanged
    End Sub
    ''' <summary>
    ''' Restarts the existing timer when auto refresh is on; after Unload the timer is Nothing and
    ''' this step is skipped.
    ''' </summary>
    Private Sub CtrlRssFeedSelection_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        SetFocusText()
        If options.RssStopRefresh = False Then
            If Me.TmrStart IsNot Nothing Then
                Me.TmrStart.IsEnabled = True
                Me.TmrStart.Start()
            End If
        End If
    End Sub
    Public Sub Addnew() Handles imgAddNew.MouseDown
        AddNewITem()
    End Sub
    ''' <summary>
    ''' A new feed defaults to the default group. On OK the list reloads the group the saved feed
    ''' belongs to, or runs a full Load when that group cannot be fetched. The connection string is
    ''' set again because Unload may have replaced rssfeed.
    ''' </summary>
    Public Sub AddNewITem()
        Dim scrRssFeed As New ScrRssFeedDetail
        Dim rootGrouop As New Crm.ClsGroups
        scrRssFeed.DefaulValues.Add("GroupID", rootGrouop.GetDefaultID)
        rssfeed.ConnectionStringDatabase = ConnectionString
        scrRssFeed.RssFeed = rssfeed
        scrRssFeed.Owner = Window.GetWindow(Me)
        scrRssFeed.StatusAddNew()
        scrRssFeed.ShowDialog()
        If scrRssFeed.Tag = "OK" Then
            Dim grp As New ClsGroups
            If grp.Fetch(scrRssFeed.RssFeed.GroupID) Then
                loadFeeds(" GroupName = '" & Replace(Convert.ToString(grp.GroupName), "'", "''") & "'", False, grp.GroupName)
            Else
                Load()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Each shortcut needs Control alone: Ctrl+U edits, Ctrl+A adds, Ctrl+D deletes and Ctrl+L
    ''' raises ClickEdit. With Shift or Alt also held, Modifiers is not equal to Control and nothing
    ''' happens.
    ''' </summary>
    Private Sub CtrlRssFeedSelection_PreviewKeyDown(ByVal sender As Object, ByVal e As System.Windows.Input.KeyEventArgs) Handles Me.PreviewKeyDown
        If e.KeyboardDevice.Modifiers = ModifierKeys.Control And e.Key = Key.U Then
            UptdateItem()
        End If
        If e.KeyboardDevice.Modifiers = ModifierKeys.Control And e.Key = Key.A Then
            AddNewITem()
        End If
        If e.KeyboardDevice.Modifiers = ModifierKeys.Control And e.Key = Key.D Then
            deleteItem()
        End If
        If e.KeyboardDevice.Modifiers = ModifierKeys.Control And e.Key = Key.L Then
            RaiseEvent ClickEdit()
        End If

    End Sub
    Private Sub EnterClickSearch()

    End Sub

    Private Sub RmLayAlfabet_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        loadAlfabet()
    End Sub

    Private Sub RmLayTree_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)

    End Sub

    Private Sub RmLayIcon_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)

    End Sub

    Private Sub RmTRLayAlfabet_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        loadAlfabet()
    End Sub


    Private Sub RmICOLayAlfabet_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        loadAlfabet()
    End Sub
    Public Sub BlockMouseEnter(ByVal Gd As System.Guid)

    End Sub
    Public Sub treeitemMouseEnter(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseEventArgs)
        Dim tva As TreeViewItem

        tva = sender

        If tva IsNot Nothing Then
            If Not tva.Tag = Nothing Then

            End If
        End If
    End Sub
    Dim blockGuid As System.Guid
    Dim CurrentGroup As String
    ''' <summary>
    ''' Remembers the chosen block id, which IsItemSelected and GetRssFeedID read in the Block view,
    ''' and passes it to the host.
    ''' </summary>
    Public Sub stpClicl(ByVal T As System.Guid)
        blockGuid = T
        RaiseEvent ClickItem(T)
    End Sub
    ''' <summary>
    ''' Administrators may always edit or delete. Other users may only when the record in
    ''' RssFeedIDCurrent is their own private item; otherwise a message is shown and False is
    ''' returned. The fetch leaves rssfeed holding that record, which the edit dialog then uses.
    ''' </summary>
    Public Function PossibleToDo() As Boolean
        If User.Administrator = True Then
            Return True
        Else
            rssfeed.Fetch(RssFeedIDCurrent)

            If rssfeed.UserID = user.UserID And rssfeed.PrivateItem = True Then
                Return True
            Else
                clsMessageBox.MessageBoxOK("You don't have the user rights to edit or delete this record", "Albatross Rss", Window.GetWindow(Me))
            End If
            Return False
        End If
    End Function


    ''' <summary>
    ''' Shows the search control and sets SelectionView to Alfabet.
    ''' </summary>
    Public Function setview(Tp As viewLayout)
        SearchAlfabet.Visibility = Visibility.Visible

        SelectionView = viewLayout.Alfabet


    End Function
    'MENU
    Private Sub imgAlfabet_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)
        loadAlfabet()
    End Sub

    Private Sub imgIcon_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)

    End Sub

    Private Sub imgTree_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)

    End Sub

    Private Sub RmAddNew_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles RmAddNew.Click
        AddNewITem()
    End Sub

    Private Sub RmUpdate_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles RmUpdate.Click
        UptdateItem()
    End Sub

    Private Sub RmDelete_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles RmDelete.Click
        deleteItem()
    End Sub

    Private Sub Rmatagrid_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        RaiseEvent ClickEdit()
    End Sub
    Private Sub RmTRatagrid_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        RaiseEvent ClickEdit()
    End Sub
    Private Sub RmICOatagrid_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        RaiseEvent ClickEdit()
    End Sub

    Private Sub RmHid_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        setHide()
    End Sub

    Private Sub RmIcohid_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        setHide()
    End Sub

    Private Sub RmTRhid_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        setHide()
    End Sub


    Private Sub cm_IsVisibleChanged(ByVal sender As Object, ByVal e As System.Windows.DependencyPropertyChangedEventArgs)

    End Sub

    Private Sub cmTR_IsVisibleChanged(ByVal sender As Object, ByVal e As System.Windows.DependencyPropertyChangedEventArgs)
        If options.HidePanels = True Then

        Else

        End If
    End Sub
    Private Sub cmICO_IsVisibleChanged(ByVal sender As Object, ByVal e As System.Windows.DependencyPropertyChangedEventArgs)
        If options.HidePanels = True Then

        Else

        End If
    End Sub
    ''' <summary>
    ''' Flips options.HidePanels between True and False.
    ''' </summary>
    Public Sub setHide()
        If options.HidePanels = True Then
            options.HidePanels = False
        Else
            options.HidePanels = True
        End If
    End Sub

#End Region
#Region "Reload and Refersh"
    ''' <summary>
    ''' Reloads the default group from scratch.
    ''' </summary>
    Private Sub IMGCorner_MouseLeftButtonDown(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles IMGCorner.MouseLeftButtonDown
        Load()
    End Sub
    Public Sub Refresh() Implements ISelection.Refresh
    End Sub
    ''' <summary>
    ''' Timer tick: stops the timer, makes every page that needs a refresh eligible again by
    ''' clearing RefreshDone, then starts a new round. RefrechByOpen rearms the timer once the round
    ''' ends.
    ''' </summary>
    Private Sub RefrechByOpenStart(sender As Object, e As EventArgs)
        TmrStart.Stop()

        For C As Int32 = 0 To stpFeeds.Children.Count - 1 Step 1
            If CType(stpFeeds.Children(C), RsFeedreaderLight.MainPage).RefreshNeeded = True Then
                CType(stpFeeds.Children(C), RsFeedreaderLight.MainPage).RefreshDone = False
            End If
        Next
        RefrechByOpen()

    End Sub
    ''' <summary>
    ''' Manual version of the timer tick: clears RefreshDone on each page that needs a refresh and
    ''' starts a round.
    ''' </summary>
    Private Sub hpRefreshAll_Click(sender As Object, e As RoutedEventArgs) Handles hpRefreshAll.Click
        For C As Int32 = 0 To stpFeeds.Children.Count - 1 Step 1
            If CType(stpFeeds.Children(C), RsFeedreaderLight.MainPage).RefreshNeeded = True Then
                CType(stpFeeds.Children(C), RsFeedreaderLight.MainPage).RefreshDone = False
            End If
        Next
        RefrechByOpen()
    End Sub

    Private Sub hpClossAll_Click(sender As Object, e As RoutedEventArgs) Handles hpClossAll.Click
        closeall()
    End Sub

    ''' <summary>
    ''' Sets every page, the root row included, to the minimised state and makes it visible. Heights
    ''' set by full-screen or next/previous are not changed here.
    ''' </summary>
    Public Sub closeall()
        Mouse.OverrideCursor = Cursors.Wait

        For C As Int32 = 0 To stpFeeds.Children.Count - 1 Step 1
            CType(stpFeeds.Children(C), RsFeedreaderLight.MainPage).StateCurrent = RsFeedreaderLight.controlstate.Min
            CType(stpFeeds.Children(C), RsFeedreaderLight.MainPage).SetState(RsFeedreaderLight.controlstate.Min, False)
            CType(stpFeeds.Children(C), RsFeedreaderLight.MainPage).Visibility = Windows.Visibility.Visible
        Next
        Mouse.OverrideCursor = Nothing
    End Sub

    Private Sub hpOpenAll_Click(sender As Object, e As RoutedEventArgs) Handles hpOpenAll.Click
        Mouse.OverrideCursor = Cursors.Wait
        openall(False)
        Mouse.OverrideCursor = Nothing
    End Sub

    ''' <summary>
    ''' Minimises everything first, then maximises feed pages: all children in page mode, otherwise
    ''' all but the root row at child 0. With searchItems True only search pages are maximised and
    ''' given the search word. A maximised page loads its feed when it needs a refresh, or is a
    ''' search page and a search word is set, and only if not already loaded. Example: root, search
    ''' page A, plain page B with a search: A opens, B and the root stay minimised.
    ''' </summary>
    Public Sub openall(ByVal searchItems As Boolean)

        Me.Cursor = Cursors.Wait
        closeall()
        Dim domax As Boolean = False
        For C As Int32 = 0 To stpFeeds.Children.Count - 1 Step 1
            If FeedFromPage = True Then
                domax = True
            Else
                If C <> 0 Then
                    domax = True
                End If
                If searchItems = True Then
                    'only if items is a search screen max it.
                    If CType(stpFeeds.Children(C), RsFeedreaderLight.MainPage).SearchScreen = False Then
                        domax = False
                    Else
                        CType(stpFeeds.Children(C), RsFeedreaderLight.MainPage).setSearchWord()
                    End If
                End If
            End If
            If domax = True Then
                CType(stpFeeds.Children(C), RsFeedreaderLight.MainPage).StateCurrent = RsFeedreaderLight.controlstate.Max
                CType(stpFeeds.Children(C), RsFeedreaderLight.MainPage).SetState(RsFeedreaderLight.controlstate.Max, False)
                ' Layout is updated right after each page is maximised, before its feed is opened.
                stpFeeds.UpdateLayout()
                If CType(stpFeeds.Children(C), RsFeedreaderLight.MainPage).RefreshNeeded = True Or (CType(stpFeeds.Children(C), RsFeedreaderLight.MainPage).SearchScreen = True And options.RssSearchWord <> "") Then
                    If CType(stpFeeds.Children(C), RsFeedreaderLight.MainPage).FeedLoaded = False Then
                        CType(stpFeeds.Children(C), RsFeedreaderLight.MainPage).openfeed()
                    End If
                End If
            End If

        Next
        Me.Cursor = Cursors.Arrow
    End Sub
    ''' <summary>
    ''' Expanding only stores -1 outside a load; collapsing always stores 0.
    ''' </summary>
    Private Sub Expander1_Collapsed(sender As Object, e As RoutedEventArgs)
        options.ViewRssFeed = 0
    End Sub

    Private Sub Expander1_Expanded(sender As Object, e As RoutedEventArgs)
        If _IsLoading = False Then
            options.ViewRssFeed = -1
        End If
    End Sub

    ''' <summary>
    ''' Stopping marks every page done, so the running round finds nothing more to open and
    ''' RefrechByOpen no longer rearms the timer. Starting builds a new timer first, then clears the
    ''' stop flag before its first tick two seconds later. The link text is updated either way.
    ''' </summary>
    Private Sub hpStopAutoRefresh_Click(sender As Object, e As RoutedEventArgs) Handles hpStopAutoRefresh.Click
        If options.RssStopRefresh = False Then
            options.RssStopRefresh = True

            For C As Int32 = 0 To stpFeeds.Children.Count - 1 Step 1
                CType(stpFeeds.Children(C), RsFeedreaderLight.MainPage).RefreshDone = True
            Next
        Else
            startTimer()
            options.RssStopRefresh = False
        End If
        setLabel()
    End Sub

    ''' <summary>
    ''' The link shows the action a click will take, the opposite of the current state.
    ''' </summary>
    Sub setLabel()
        If options.RssStopRefresh = False Then
            Dim r As New Run("Stop Auto Refresh")

            hpStopAutoRefresh.Inlines.Clear()
            hpStopAutoRefresh.Inlines.Add(r)
        Else
            Dim r As New Run("Start Auto Refresh")

            hpStopAutoRefresh.Inlines.Clear()
            hpStopAutoRefresh.Inlines.Add(r)
        End If
    End Sub
    Public Function LayoutSelectionScreen()

    End Function



    ''' <summary>
    ''' Turns off RssAutoLoad in GeneralRssFeed and reloads the default group.
    ''' </summary>
    Private Sub hpSwithToMyFavorites_Click(sender As Object, e As RoutedEventArgs) Handles hpSwithToMyFavorites.Click
        GeneralRssFeed.RssAutoLoad = False
        Load()
    End Sub

    ''' <summary>
    ''' Finishes a single-feed switch put off by loadFeeds, but only when the stack holds exactly
    ''' one child, which is page mode with a single feed; otherwise the flag is just cleared. Each
    ''' resize also resets the view and reapplies the search layout.
    ''' </summary>
    Private Sub CtrlRssFeedActionSelection_SizeChanged(sender As Object, e As SizeChangedEventArgs) Handles Me.SizeChanged
        If DoitByResize = True Then
            DoitByResize = False
            If stpFeeds.Children.Count = 1 Then
                CType(stpFeeds.Children(0), RsFeedreaderLight.MainPage).switchstate()
            End If
        End If
        setview(viewLayout.Alfabet)
        setLayout()

    End Sub

#End Region

#Region "Buttons Like plus, edit, delete"
    Public Sub update() Handles imgUpdate.MouseDown
        UptdateItem()
    End Sub
    ''' <summary>
    ''' Needs a feed shown full, so that RssFeedIDCurrent is set; comparing with Nothing tests for
    ''' Guid.Empty. PossibleToDo only runs when the fetch succeeds. After OK the current group, or
    ''' every feed, is reloaded so the page shows the changes.
    ''' </summary>
    Public Sub UptdateItem()
        If RssFeedIDCurrent = Nothing Then
            clsMessageBox.MessageBoxOK("Open first a Rss Feed", "Albatross Rss", Window.GetWindow(Me))

            Exit Sub
        End If
        If rssfeed.Fetch(RssFeedIDCurrent) AndAlso PossibleToDo() Then

            Dim scrRssFeed As New ScrRssFeedDetail
            scrRssFeed.RssFeed = rssfeed
            scrRssFeed.StatusUpdate(RssFeedIDCurrent)
            scrRssFeed.Owner = Window.GetWindow(Me)
            scrRssFeed.ShowDialog()
            If scrRssFeed.Tag = "OK" Then
                If CurrentGroup <> "" Then
                    loadFeeds(" GroupName = '" & Replace(Convert.ToString(CurrentGroup), "'", "''") & "'", False, CurrentGroup)
                Else
                    loadFeeds("", False, "")

                End If
            End If
        End If
    End Sub
    Public Sub Delete() Handles imgDelete.MouseDown
        deleteItem()
    End Sub
    ''' <summary>
    ''' Same checks as UptdateItem, then a yes/no confirmation. A failed delete shows the record's
    ''' error message; a good one reloads the current group, or runs Load when no group is current.
    ''' </summary>
    Public Sub deleteItem()
        If RssFeedIDCurrent = Nothing Then
            clsMessageBox.MessageBoxOK("Open first a Rss Feed", "Albatross Rss", Window.GetWindow(Me))
            Exit Sub
        End If

        If rssfeed.Fetch(RssFeedIDCurrent) AndAlso PossibleToDo() Then
            If clsMessageBox.MessageBoxYesNo("Do you want to delete the current record " & rssfeed.Name & "?", "Albatross Rss", Window.GetWindow(Me)) Then
                If rssfeed.Delete() = False Then
                    MsgBox(rssfeed.ErrorMessage)
                Else
                    If CurrentGroup <> "" Then
                        loadFeeds(" GroupName = '" & Replace(Convert.ToString(CurrentGroup), "'", "''") & "'", False, CurrentGroup)
                    Else
                        Load()
                    End If
                End If
            End If
        End If
    End Sub

    Private Sub stpFeeds_SizeChanged(sender As Object, e As SizeChangedEventArgs)
        Try
            If FullScreenMode = False Then
            Else

            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Needs a page shown full. The user picks a root in the dialog; on OK the current page is
    ''' collapsed to height 0 and its current item is handed to that root by id.
    ''' </summary>
    Private Sub imgAddToFeefBuilder_MouseLeftButtonDown(sender As Object, e As Input.MouseButtonEventArgs) Handles imgAddToFeefBuilder.MouseLeftButtonDown
        If currentIndex < 0 Then
            clsMessageBox.MessageBoxOK("Open first a Rss Feed", "Albatross Rss", Window.GetWindow(Me))
            Exit Sub
        End If
        Dim SelSelectRssRoot As New ScrRssFeedRootSelection

        SelSelectRssRoot.setEditInvisible()
        SelSelectRssRoot.LoadAlfabet()
        SelSelectRssRoot.Owner = Window.GetWindow(Me)
        SelSelectRssRoot.ShowDialog()
        If SelSelectRssRoot.ReturnOk = True Then
            CType(stpFeeds.Children(currentIndex), RsFeedreaderLight.MainPage).Height = 0 'Collapse
            CType(stpFeeds.Children(currentIndex), RsFeedreaderLight.MainPage).AddCurrentItemToBuilder(SelSelectRssRoot.RssFeedRootID)
        End If
    End Sub
#End Region
#Region "Next / Previous"
    Private Sub hpPrevious_Click(sender As Object, e As RoutedEventArgs) Handles hpPrevious.Click
        ' Set before the index moves; setNextPrevious clears it when it finishes.
        nextLoading = True
        ' Previous moves towards index 0 and wraps to the last child. From -1 it goes to -2 and
        ' then to Count - 1.
        currentIndex -= 1
        If currentIndex < 0 Then
            currentIndex = stpFeeds.Children.Count - 1
        End If
        setNextPrevious()

    End Sub
    Private Sub hpnext_Click(sender As Object, e As RoutedEventArgs) Handles hpnext.Click
        'if there isno more nex go to first one
        If FeedFromPage = False Then
            ' Next moves towards the end. From -1 it starts at 1 to pass over the root row at
            ' index 0, unless FeedFromPage is True. Past the last child it wraps to 0.
            If currentIndex = -1 Then
                currentIndex = 1
            Else
                currentIndex += 1
            End If
        Else
            If currentIndex = -1 Then
                currentIndex = 0
            Else
                currentIndex += 1
            End If
        End If

        ' Past the last child the index wraps to 0, which without page mode is the root row.
        If currentIndex > stpFeeds.Children.Count - 1 Then
            currentIndex = 0
        End If
        setNextPrevious()

    End Sub
    ''' <summary>
    ''' Shows the page at currentIndex full and hides the rest. Pages in Max are switched back
    ''' first, then collapsed to height 0, except the root row, which stays at 30 pixels when not in
    ''' page mode. currentIndex must already lie between 0 and Count - 1.
    ''' </summary>
    Public Sub setNextPrevious()
        nextLoading = True

        For C As Int32 = 0 To stpFeeds.Children.Count - 1 Step 1
            If C <> currentIndex Then
                'Collapse ...see if is in max and then set it to min
                If CType(stpFeeds.Children(C), RsFeedreaderLight.MainPage).StateCurrent = RsFeedreaderLight.controlstate.Max Then
                    CType(stpFeeds.Children(C), RsFeedreaderLight.MainPage).switchstate()
                End If
                If FeedFromPage = True Then
                    CType(stpFeeds.Children(C), RsFeedreaderLight.MainPage).Height = 0 'Collapse
                    CType(stpFeeds.Children(C), RsFeedreaderLight.MainPage).Visibility = Windows.Visibility.Collapsed
                Else
                    If C <> 0 Then
                        CType(stpFeeds.Children(C), RsFeedreaderLight.MainPage).Height = 0 'Collapse
                        CType(stpFeeds.Children(C), RsFeedreaderLight.MainPage).Visibility = Windows.Visibility.Collapsed
                    Else
                        CType(stpFeeds.Children(C), RsFeedreaderLight.MainPage).Height = 30
                    End If
                End If

            End If
        Next
        ' The target page's state is set to Min before switchstate, the same call used above on
        ' pages in Max.
        CType(stpFeeds.Children(currentIndex), RsFeedreaderLight.MainPage).Visibility = Windows.Visibility.Visible
        CType(stpFeeds.Children(currentIndex), RsFeedreaderLight.MainPage).StateCurrent = RsFeedreaderLight.controlstate.Min
        CType(stpFeeds.Children(currentIndex), RsFeedreaderLight.MainPage).switchstate()

        ' Edit and delete now act on the feed being shown.
        RssFeedIDCurrent = CType(stpFeeds.Children(currentIndex), RsFeedreaderLight.MainPage).RssFeedID
        CType(stpFeeds.Children(currentIndex), RsFeedreaderLight.MainPage).Height = scrollFeeds.ActualHeight - 10

        nextLoading = False
    End Sub
#End Region

#Region "Search"
    ''' <summary>
    ''' Enter in the search text box starts the search.
    ''' </summary>
    Private Sub txtsearch_KeyDown(sender As Object, e As Input.KeyEventArgs) Handles txtsearch.KeyDown
        If e.Key = Key.Enter Then
            StartSearch()
        End If
    End Sub
    ''' <summary>
    ''' Stores the text in options.RssSearchWord, then opens only the search pages. openall puts the
    ''' cursor back to the arrow.
    ''' </summary>
    Public Sub StartSearch()
        Me.Cursor = Cursors.Wait

        options.RssSearchWord = txtsearch.Text

        openall(True)
    End Sub

    Private Sub imgSearch_MouseLeftButtonDown(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles imgSearch.MouseLeftButtonDown
        StartSearch()
    End Sub

#End Region

    Private Sub Rmatagrid_Click1(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Rmatagrid.Click
        RaiseEvent ClickEdit()
    End Sub

    ''' <summary>
    ''' Reloads the default group and makes it current; when the default group cannot be fetched the
    ''' list stays as it is.
    ''' </summary>
    Private Sub hpHome_Click(sender As Object, e As RoutedEventArgs) Handles hpHome.Click
        Dim rootGrouop As New Crm.ClsGroups
        If rootGrouop.Fetch(rootGrouop.GetDefaultID) Then
            CurrentGroup = rootGrouop.GroupName
            loadFeeds(" GroupName = '" & Replace(Convert.ToString(rootGrouop.GroupName), "'", "''") & "'", False, rootGrouop.GroupName)
        End If
    End Sub


End Class
