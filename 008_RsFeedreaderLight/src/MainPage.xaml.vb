''' <summary>
''' One feed in a panel of feeds: a header that names the feed and, at Max, the FeedList below it.
''' The feed work is FeedList's; the page hands its settings on and its events out. At Min the page
''' is 30 pixels high (the header); at Max its height follows the list unless the host sets one.
''' </summary>
Public Class MainPage

    Public Event UrlClicked(ByVal url As String, ByVal channelFeed As Boolean, ByVal ChannelfeedRoot As Boolean)
    Public Event UrlClickedList(ByVal url As List(Of String))
    Public Event FullScreen(ByVal index As Integer, ByVal fullScreen As Boolean, ByVal RssFeedID As Guid)
    Public Event jobDone()
    Public Event AddToFavorites(ByVal RssFeedID As Guid)

    ' True from FeedList's WaitingStart to its WaitingEnd, while a download is under way.
    Dim loading As Boolean
    ' True while the loaded items are searched, so the JobDone that raises is not passed on.
    Dim searching As Boolean

    Property mainindex As Integer
    Property FeedWebpage As Boolean
    Property DefaultGroup As Boolean
    Property DefaultGroupID As Guid
    Property FamilityCount As Integer
    Property FeedUrlSearchNext As String = ""
    Property RefreshNeeded As Boolean
    Property RefreshDone As Boolean
    Property SearchScreen As Boolean
    Property StateCurrent As controlstate = controlstate.Min

    Property ChannelFeedRoot As Boolean
        Get
            Return FeedList1.ChannelFeedRoot
        End Get
        Set(ByVal value As Boolean)
            FeedList1.ChannelFeedRoot = value
        End Set
    End Property

    Property channelfeed As Boolean
        Get
            Return FeedList1.ChannelFeed
        End Get
        Set(ByVal value As Boolean)
            FeedList1.ChannelFeed = value
        End Set
    End Property

    Property RssFeedID As Guid
        Get
            Return FeedList1.RssFeedID
        End Get
        Set(ByVal value As Guid)
            FeedList1.RssFeedID = value
        End Set
    End Property

    ReadOnly Property FeedLoaded As Boolean
        Get
            Return FeedList1.IsFeedloaded
        End Get
    End Property

    Public Sub SetParameters(ByVal setup As SetupItem)
        FeedList1.FeedUrl = setup.FeedUrl
        FeedList1.Password = setup.Password
        FeedList1.Logon = setup.Logon
        ' ConvertEncode compares upper-case names; the feed stores "Unicode", "NoEncoding" ...
        FeedList1.Encoding = TextUtilities.ConvertEncode(UCase(setup.Encoding))
        FeedList1.VisibleAutor = setup.VisibleAutor
        FeedList1.VisibleDate = setup.VisibleDate
        FeedList1.HiddenMenu = setup.HiddenMenu
        FeedList1.KeepITems = setup.KeepItem
        FeedList1.ChannelFeed = setup.ChannelFeed
        SearchScreen = setup.Search
        RunTitle.Text = setup.feedName
        SetSchema(setup.SchemaColors)
        If setup.HiddenMenu Then
            StpMenu.Visibility = Visibility.Collapsed
        End If
        ' Adding to favorites copies a feed found on a web page (the panel reads it from the
        ' connections database) into the default group, as far as the user may add.
        If FeedWebpage = False Or (user.Administrator = False And user.CanAddFavorites = False) Then
            TxtFavorites.Visibility = Visibility.Collapsed
        End If
        If setup.MinState Then
            SetState(controlstate.Min, False)
        Else
            SetState(controlstate.Max, False)
        End If
    End Sub

    ''' <summary>
    ''' Colours the header after a scheme name of the feed ("Dark Blue", "Gradient Red" ...).
    ''' </summary>
    Private Sub SetSchema(ByVal schema As String)
        If schema = "" Then Exit Sub
        Dim back As Color
        ' A name WPF does not know (the detail screen offers "Grey") leaves the header as it is.
        Try
            back = ColorName.GetColorFromString(Replace(Replace(schema, "Gradient ", ""), " ", ""))
        Catch ex As FormatException
            Exit Sub
        End Try
        Dim fore As Brush
        If Left(schema, 9) = "Gradient " Then
            BrdHeader.Background = New LinearGradientBrush(Colors.White, back, 90)
        Else
            BrdHeader.Background = New SolidColorBrush(back)
        End If
        If back.R * 0.299 + back.G * 0.587 + back.B * 0.114 < 128 Then
            fore = Brushes.White
        Else
            fore = Brushes.Navy
        End If
        For Each hp As Documents.Hyperlink In {HpTitle, HpNext, HpAllRead, HpRefresh, HpFavorites}
            hp.Foreground = fore
        Next
        TxtUnread.Foreground = fore
        TxtStatus.Foreground = fore
    End Sub

    Public Sub SetState(ByVal state As controlstate, ByVal fullScreen As Boolean)
        StateCurrent = state
        If state = controlstate.Max Then
            FeedList1.Visibility = Visibility.Visible
            Height = Double.NaN
        Else
            FeedList1.Visibility = Visibility.Collapsed
            Height = 30
        End If
        If fullScreen Then
            RaiseEvent FullScreen(mainindex, state = controlstate.Max, RssFeedID)
        End If
    End Sub

    Public Sub switchstate()
        If StateCurrent = controlstate.Min Then
            SetState(controlstate.Max, True)
            If FeedLoaded = False Then
                openfeed()
            End If
        Else
            SetState(controlstate.Min, True)
        End If
    End Sub

    Public Sub Load()
        openfeed()
    End Sub

    ''' <summary>
    ''' A download already under way is not started again; its JobDone still comes.
    ''' </summary>
    Public Sub openfeed()
        If loading Then Exit Sub
        FeedList1.openfeed()
    End Sub

    Public Sub Close()
        FeedList1.close()
    End Sub

    Public Sub setSearchWord()
        FeedList1.SearchWord = options.RssSearchWord
        If FeedLoaded Then
            SearchItems()
        End If
    End Sub

    Private Sub SearchItems()
        searching = True
        FeedList1.StartJob("", SearchAction.Search)
        searching = False
    End Sub

    ''' <summary>
    ''' Copies the selected item into the feed of the feed builder RssFeedRootID.
    ''' </summary>
    Public Sub AddCurrentItemToBuilder(ByVal RssFeedRootID As Long)
        Dim item As RssFeedItem = FeedList1.GetSelectedItem
        If item Is Nothing Then Exit Sub
        Dim rsItem As New Crm.ClsRssFeedItem
        rsItem.RssFeedRootID = RssFeedRootID
        rsItem.title = item.i_title
        rsItem.link = item.i_link
        rsItem.description = item.i_description
        rsItem.author = item.author
        rsItem.category = item.i_category
        rsItem.comments = item.comments
        rsItem.enclosure = item.enclosure
        rsItem.guid = item.guid
        rsItem.pubDate = item.i_pubDate
        rsItem.source = item.source
        rsItem.exists = item.exists
        rsItem.Keep = item.Keep
        rsItem.ItemVisible = True
        If rsItem.AddNew() = False Then
            MsgBox(rsItem.ErrorMessage)
        End If
        Refresh.Refresh_RssFeedItem = True
    End Sub

    '---------------------------------FeedList events
    Private Sub FeedList1_UrlClicked(ByVal url As String, ByVal channelFeed As Boolean, ByVal ChannelfeedRoot As Boolean) Handles FeedList1.UrlClicked
        RaiseEvent UrlClicked(url, channelFeed, ChannelfeedRoot)
    End Sub

    Private Sub FeedList1_UrlClickedList(ByVal url As List(Of String)) Handles FeedList1.UrlClickedList
        RaiseEvent UrlClickedList(url)
    End Sub

    Private Sub FeedList1_JobDone() Handles FeedList1.JobDone
        If searching Then Exit Sub
        If SearchScreen And FeedLoaded And FeedList1.SearchWord <> "" Then
            SearchItems()
        End If
        RaiseEvent jobDone()
    End Sub

    Private Sub FeedList1_WaitingStart() Handles FeedList1.WaitingStart
        loading = True
        TxtStatus.Text = "Loading..."
    End Sub

    Private Sub FeedList1_WaitingEnd() Handles FeedList1.WaitingEnd
        loading = False
        If TxtStatus.Text = "Loading..." Then
            TxtStatus.Text = ""
        End If
    End Sub

    Private Sub FeedList1_ErrorLoad(ByVal name As String) Handles FeedList1.ErrorLoad
        TxtStatus.Text = name
    End Sub

    Private Sub FeedList1_NameChanged(ByVal name As String) Handles FeedList1.NameChanged
        If RunTitle.Text = "" Then
            RunTitle.Text = name
        End If
    End Sub

    Private Sub FeedList1_setLabelUnread(ByVal name As String) Handles FeedList1.setLabelUnread
        TxtUnread.Text = name
    End Sub

    Private Sub FeedList1_sethpNextLabel(ByVal name As String) Handles FeedList1.sethpNextLabel
        RunNext.Text = name
    End Sub

    '---------------------------------Header
    Private Sub HpTitle_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles HpTitle.Click
        switchstate()
    End Sub

    Private Sub HpNext_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles HpNext.Click
        FeedList1.next10()
    End Sub

    Private Sub HpAllRead_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles HpAllRead.Click
        FeedList1.AllRead()
    End Sub

    Private Sub HpRefresh_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles HpRefresh.Click
        openfeed()
    End Sub

    Private Sub HpFavorites_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles HpFavorites.Click
        RaiseEvent AddToFavorites(RssFeedID)
    End Sub

End Class
