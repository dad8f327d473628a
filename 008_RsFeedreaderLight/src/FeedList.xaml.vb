Imports System.ComponentModel
Imports System.Net
Imports System.Text
Imports System.Windows
Imports System.Windows.Input
Imports System.Windows.Media


''' <summary>
''' A WPF user control that lists the items of one RSS feed, or a menu of feed groups, in
''' LstWebCloud, and keeps a per-feed history of opened links in the database. openfeed either
''' builds the group list or starts an asynchronous WebClient download. DownloadCompleteLocal then
''' hands the text to StartJob, which parses it into FeedRoot, drops links already in history,
''' styles every item from the control's properties and binds the list. Selection, hyperlink clicks,
''' next10, NextItem and AllRead mark items read, write history rows through the shared
''' clsRssFeedItem keyed by RssFeedID, and report links and unread counts to the host through
''' events. getunread, NextItem, KeepITem and GetTarget read FeedRoot directly, so they expect
''' StartJob to have run.
''' </summary>
Public Class FeedList
    ''' <summary>
    ''' Set while SelectionChanged rebinds the list and restores the selection, so the selection
    ''' events that this causes leave the handler at once.
    ''' </summary>
    Dim busy As Boolean
    ''' <summary>
    ''' True while code, not the user, changes SelectedIndex (next10, NextItem, HPName_Click), so
    ''' SelectionChanged marks the item but does not open it again.
    ''' </summary>
    Dim navigating As Boolean
    ''' <summary>
    ''' A single history record object shared by every history read, add and delete in this control.
    ''' </summary>
    Dim clsRssFeedItem As New Crm.ClsRssFeedItem(Crm.ClsGlobal.ConnectionDatabase, True)
    ''' <summary>
    ''' The collection currently bound to LstWebCloud; StartJob replaces it and filters it in place.
    ''' </summary>
    Dim FeedRoot As ClsRssFeed
    ''' <summary>
    ''' When ChannelFeed or ChannelFeedRoot is set, items get no read column, the unread label is
    ''' not raised, and both flags travel with UrlClicked.
    ''' </summary>
    Public ChannelFeed As Boolean
    Public ChannelFeedRoot As Boolean
    ''' <summary>
    ''' Set by openfeed just before it starts a download.
    ''' </summary>
    Dim local As Boolean

    ''' <summary>
    ''' Raised once for each item with an ExpanderFeedUrl while StartJob prepares the items.
    ''' </summary>
    Public Event StartTimer()
    Public Event NameChanged(ByVal name As String)
    Public Event ErrorLoad(ByVal name As String)
    ''' <summary>
    ''' Carries the unread count capped at options.RssfeedMaxopen, from setNext10label.
    ''' </summary>
    Public Event sethpNextLabel(ByVal name As String)
    Public Event setLabelUnread(ByVal name As String)
    Public Event FeedisLoaded()
    Public Event JobDone()
    Public Event WaitingEnd()
    Public Event WaitingStart()
    Public Event UrlClicked(ByVal url As String, ByVal channelFeed As Boolean, ByVal ChannelfeedRoot As Boolean)
    ''' <summary>
    ''' Carries the links opened by next10, in list order.
    ''' </summary>
    Public Event UrlClickedList(ByVal url As List(Of String))
    ''' <summary>
    ''' Empties the bound collection and unbinds the list; any exception is swallowed.
    ''' </summary>
    Public Sub close()
        Try
            If FeedRoot IsNot Nothing Then
                FeedRoot.ColRssFeed.Clear()
            End If
            LstWebCloud.ItemsSource = Nothing
        Catch ex As Exception

        End Try

    End Sub
    ''' <summary>
    ''' When True, a chosen link is stored in TextUtilities.ChildUrl instead of being opened through
    ''' UrlClicked, and the list width follows the control.
    ''' </summary>
    Public Property nested As Boolean
    Property FeedUrl As String
    ''' <summary>
    ''' Same download as openfeed, but without raising WaitingStart.
    ''' </summary>
    Public Sub openfeedBackGround()
        DownloadLocal(FeedUrl)
    End Sub
    ''' <summary>
    ''' Returns the cached TextUtilities.FeedMenu when one exists. Otherwise it builds a header item
    ''' plus one item per group, with each group name as both title and link. Only the building path
    ''' also resets this control's border, font and colour, empties FeedRoot and turns SaveHistory
    ''' off, and StartJob then applies these settings.
    ''' </summary>
    Public Function buildChannelFeed() As ClsRssFeed
        'Make Link for all feed
        If TextUtilities.FeedMenu IsNot Nothing Then
            Return TextUtilities.FeedMenu
        End If
        Dim feed As New ClsRssFeed
        Mouse.OverrideCursor = Cursors.Wait
        Dim dt1 As DataView
        Dim ClsRssFeedGroup As New Crm.ClsRssFeed
        Dim item As RssFeedItem
        Dim item1 As RssFeedItem
        Dim ia As Integer
        ItemBorder = New Thickness(1)
        FontSizeText = 12
        FeedRoot = New ClsRssFeed
        FontColor = New SolidColorBrush(ColorName.GetColorFromHexa(ColorName.Navy))

        FeedRoot.ColRssFeed.Clear()
        SaveHistory = False

        ' Administrators and EveryThingExceptThis users get every group name; other users get only
        ' the groups returned for the current user.
        If user.Administrator = True Or user.EveryThingExceptThis = True Then
            dt1 = ClsRssFeedGroup.GetGroupName(False)
        Else
            dt1 = ClsRssFeedGroup.GetGroupsCurrentuser
        End If

        ' The header item is styled with a thicker orange border on lavender so it stands apart
        ' from the group items below it.
        item = New RssFeedItem
        item.i_title = "All Rss Feeds"
        item.i_link = "All Rss Feeds"
        item.ReadWidth = 0
        item.FontSizeText = 12
        item.ItemBorder = New Thickness(4)
        item.ItemBorderColor = New SolidColorBrush(ColorName.GetColorFromHexa(ColorName.Orange))
        item.ItemBorderBackground = New SolidColorBrush(ColorName.GetColorFromHexa(ColorName.Lavender))
        item.FontBold = FontWeights.SemiBold
        feed.ColRssFeed.Add(item)


        ' With no rows, the result holds only the header item.
        For ia = 0 To dt1.Count - 1
            item1 = New RssFeedItem
            item1.i_title = dt1(ia).Item("GroupName")
            item1.i_link = dt1(ia).Item("GroupName").ToString
            item1.ReadWidth = 0
            item1.FontColor = New SolidColorBrush(ColorName.GetColorFromHexa(ColorName.Navy))
            item1.FontSizeText = 14
            item1.ItemBorder = New Thickness(1)
            item1.ItemBorderColor = New SolidColorBrush(ColorName.GetColorFromHexa(ColorName.Blue))
            item1.ItemBorderBackground = New SolidColorBrush(ColorName.GetColorFromHexa(ColorName.White))

            feed.ColRssFeed.Add(item1)
            Mouse.OverrideCursor = Nothing
        Next
        Mouse.OverrideCursor = Nothing
        Return feed
    End Function
    ''' <summary>
    ''' txt is the downloaded feed text and searchAction picks the source. Non parses txt or a local
    ''' file, MainList builds the group menu, and any other value reuses the current FeedRoot, shows
    ''' only items matching SearchWord and unbinds the list until the end. JobDone is raised on
    ''' every path, and ErrorLoad with WaitingEnd on failure.
    ''' </summary>
    Public Sub StartJob(ByVal txt As String, ByVal searchAction As SearchAction)
        Try
            Dim HasDescription As Boolean, datePubExist As Boolean
            ' Reset to Visible on each run so the scan below can decide again whether any item has
            ' a description.
            DescriptionVisible = Visibility.Visible
            datePubExist = False
            '-----------Open the source
            If searchAction = SearchAction.Non Then
                ' A second character of ":" marks a drive path such as "C:\feeds\a.xml", which is
                ' read as a file; any other FeedUrl means txt holds the XML text.
                If Mid(FeedUrl, 2, 1) = ":" Then
                    FeedRoot = New ClsRssFeed(FeedUrl, SourceXML.localFile)
                Else
                    FeedRoot = New ClsRssFeed(txt, SourceXML.XMLString)
                End If
            Else
                If searchAction = SearchAction.MainList Then
                    FeedRoot = buildChannelFeed()
                Else
                    LstWebCloud.ItemsSource = Nothing
                End If
            End If

            ' Walks backwards so Remove only shifts items that were already visited; with 10
            ' items, removing index 5 moves items 6 to 9 down, and the loop then goes on at 4.
            For i = FeedRoot.ColRssFeed.Count - 1 To 0 Step -1
                If FeedRoot.ColRssFeed.Item(i).Description2 <> "" Then
                    HasDescription = True
                End If
                If VisibleDate = True Then
                    If FeedRoot.ColRssFeed.Item(i).i_pubDate <> "" Then
                        datePubExist = True
                    End If
                End If
                ' With history on and KeepITems off, each link already in history is dropped, so
                ' only unread items stay. The group menu is never filtered because
                ' buildChannelFeed turns SaveHistory off.
                If SaveHistory Then
                    If KeepITems = False Then
                        If existinHistory(FeedRoot.ColRssFeed.Item(i).i_link) = True Then
                            FeedRoot.ColRssFeed.Remove(FeedRoot.ColRssFeed.Item(i))
                        End If
                    End If
                End If
            Next
            ' If no item has a description, descriptions are collapsed for the whole list.
            If HasDescription = False And DescriptionVisible = Visibility.Visible Then
                DescriptionVisible = Visibility.Collapsed
            End If
            ' If no item has a publication date, dates are switched off; VisibleDate stays False
            ' for later runs until the host sets it again.
            If datePubExist = False And VisibleDate = True Then
                VisibleDate = False
            End If
            For i = 0 To FeedRoot.ColRssFeed.Count - 1
                '--------Colorize Important word-----------------
                If searchAction = SearchAction.Search Then
                    If InStr(1, FeedRoot.ColRssFeed.Item(i).Description2.ToUpper, SearchWord.ToUpper) > 0 Or InStr(1, FeedRoot.ColRssFeed.Item(i).i_title.ToUpper, SearchWord.ToUpper) > 0 Then
                        FeedRoot.ColRssFeed.Item(i).ItemGlobalVisible = Double.NaN
                    Else
                        FeedRoot.ColRssFeed.Item(i).ItemGlobalVisible = 0
                    End If
                Else
                    FeedRoot.ColRssFeed.Item(i).ItemGlobalVisible = Double.NaN
                End If

                ' The "Next 10" entry, whose link is exactly "N", and every item of a channel list
                ' get no read column (0); all other items get a width of 33.
                If (FeedRoot.ColRssFeed.Item(i).i_link = "N" And Len(FeedRoot.ColRssFeed.Item(i).i_link) = 1) Or ChannelFeed Or ChannelFeedRoot Then 'Next 10 button
                    FeedRoot.ColRssFeed.Item(i).ReadWidth = 0
                Else
                    FeedRoot.ColRssFeed.Item(i).ReadWidth = 33
                End If

                FeedRoot.ColRssFeed.Item(i).ColorDescription = New SolidColorBrush(Colors.Orange)
                ' Copies the control-wide colours, borders and font settings onto each item, so
                ' changing those properties only takes effect on the next StartJob.
                FeedRoot.ColRssFeed.Item(i).ColorLink = ColorLink
                FeedRoot.ColRssFeed.Item(i).ColorAutor = ColorAutor
                FeedRoot.ColRssFeed.Item(i).ColorDate = ColorDate
                FeedRoot.ColRssFeed.Item(i).ColorDescription = ColorDescription

                FeedRoot.ColRssFeed.Item(i).FontColor = FontColor
                FeedRoot.ColRssFeed.Item(i).ItemBorderColor = ItemBorderColor
                '-----------Visible Autor Date
                FeedRoot.ColRssFeed.Item(i).VisibleAutor = VisibleAutor
                ' The date and author box appears if either is enabled, and each enabled part is
                ' set to NaN so it sizes to its content.
                If VisibleDate = True Or VisibleAutor = True Then
                    FeedRoot.ColRssFeed.Item(i).VisibleBoxDateAuthor = Visibility.Visible
                    If VisibleDate = True Then FeedRoot.ColRssFeed.Item(i).VisibleDate = Double.NaN
                    If VisibleAutor = True Then FeedRoot.ColRssFeed.Item(i).VisibleAutor = Double.NaN
                End If

                FeedRoot.ColRssFeed.Item(i).ItemBorder = ItemBorder
                FeedRoot.ColRssFeed.Item(i).FontSizeText = FontSizeText
                '--------------------EXAMINE IF DESCRIPTION
                If DescriptionVisible = Visibility.Collapsed Then 'force rssfeed not displaying description
                    FeedRoot.ColRssFeed.Item(i).Descriptionheight = 0
                    FeedRoot.ColRssFeed.Item(i).DescriptionVisible = Visibility.Collapsed
                Else
                    If FeedRoot.ColRssFeed.Item(i).Description2 <> "" Then
                        FeedRoot.ColRssFeed.Item(i).Descriptionheight = Double.NaN
                        FeedRoot.ColRssFeed.Item(i).DescriptionVisible = Visibility.Visible
                    Else
                        FeedRoot.ColRssFeed.Item(i).Descriptionheight = 0
                        FeedRoot.ColRssFeed.Item(i).DescriptionVisible = Visibility.Collapsed
                    End If
                End If
                '--------------------WIDTH--------------------
                If Double.IsNaN(LstWebCloud.Width) Then
                    FeedRoot.ColRssFeed.Item(i).ItemWidth = options.PanelWidth - 100
                Else
                    If LstWebCloud.ActualWidth > 200 Then
                        If nested Then
                            FeedRoot.ColRssFeed.Item(i).ItemWidth = Double.NaN
                        Else
                            FeedRoot.ColRssFeed.Item(i).ItemWidth = Double.NaN
                        End If
                    Else
                        FeedRoot.ColRssFeed.Item(i).ItemWidth = Double.NaN
                    End If
                End If

                ' Group menu items skip FillinExtraField.
                If searchAction <> SearchAction.MainList Then
                    FeedRoot.ColRssFeed.Item(i).FillinExtraField()
                End If
                ' Items that show a description are bold, group menu items are semibold and other
                ' feed items are normal weight.
                If FeedRoot.ColRssFeed.Item(i).DescriptionVisible = Visibility.Visible Then
                    FeedRoot.ColRssFeed.Item(i).FontBold = FontWeights.Bold
                    FeedRoot.ColRssFeed.Item(i).Descriptionheight = Double.NaN
                Else
                    If searchAction = SearchAction.MainList Then
                        FeedRoot.ColRssFeed.Item(i).FontBold = FontWeights.SemiBold
                    Else
                        FeedRoot.ColRssFeed.Item(i).FontBold = FontWeights.Normal
                    End If
                End If
                ' An item image with size 0 is sized to content; a kept item without an image gets
                ' the key icon at 10 by 10.
                If FeedRoot.ColRssFeed.Item(i).ItemImage <> "" Then
                    If FeedRoot.ColRssFeed.Item(i).ItemImageHeight = 0 Then
                        FeedRoot.ColRssFeed.Item(i).ItemImageHeight = Double.NaN
                    End If
                    If FeedRoot.ColRssFeed.Item(i).ItemImageWidth = 0 Then
                        FeedRoot.ColRssFeed.Item(i).ItemImageWidth = Double.NaN
                    End If
                ElseIf FeedRoot.ColRssFeed.Item(i).Keep = True Then
                    FeedRoot.ColRssFeed.Item(i).ItemImage = "key.png"
                    If FeedRoot.ColRssFeed.Item(i).ItemImageHeight = 0 Then
                        FeedRoot.ColRssFeed.Item(i).ItemImageHeight = 10
                    End If
                    If FeedRoot.ColRssFeed.Item(i).ItemImageWidth = 0 Then
                        FeedRoot.ColRssFeed.Item(i).ItemImageWidth = 10
                    End If
                End If
                ' Items with an ImageSource get a margin of 7 and a visible image.
                If FeedRoot.ColRssFeed.Item(i).ImageSource <> "" Then
                    FeedRoot.ColRssFeed.Item(i).ImageMargin = 7

                    FeedRoot.ColRssFeed.Item(i).ImageVisible = Visibility.Visible

                End If
                If FeedRoot.ColRssFeed.Item(i).FillUniform = True Then
                    FeedRoot.ColRssFeed.Item(i).ImageStretch = Stretch.UniformToFill
                End If
                ' A non-empty ExpanderFeedUrl shows the expander, titled "More" unless the item
                ' brings its own title, and raises StartTimer for that item.
                If FeedRoot.ColRssFeed.Item(i).ExpanderFeedUrl <> "" Then
                    RaiseEvent StartTimer()
                    FeedRoot.ColRssFeed.Item(i).ExpanderVisible = Visibility.Visible
                    If FeedRoot.ColRssFeed.Item(i).ExpanderTitle <> "" Then
                        FeedRoot.ColRssFeed.Item(i).ExpanderTitle = FeedRoot.ColRssFeed.Item(i).ExpanderTitle
                    Else
                        FeedRoot.ColRssFeed.Item(i).ExpanderTitle = "More"
                    End If

                Else
                    FeedRoot.ColRssFeed.Item(i).ExpanderVisible = Visibility.Collapsed
                End If
            Next


            ' Bound only after every item is prepared, so the list draws the final values.
            LstWebCloud.ItemsSource = FeedRoot.ColRssFeed
            RaiseEvent NameChanged(FeedRoot.title)
            RaiseEvent FeedisLoaded()

            Try
                If FeedRoot.image_url = "XYZ" Then Exit Try
            Catch ex As Exception

            End Try
            RaiseEvent WaitingEnd()
            IsFeedloaded = True
            ' Unread labels are raised only for ordinary feeds with the menu shown; the count is
            ' what is left after the history filter.
            If HiddenMenu = False And ChannelFeed = False And ChannelFeedRoot = False Then
                RaiseEvent setLabelUnread(FeedRoot.ColRssFeed.Count.ToString)
                setNext10label(FeedRoot.ColRssFeed.Count)
            End If
            '------------------------------------
        Catch ex As Exception
            RaiseEvent ErrorLoad("Returned Error " & ex.Message)
            RaiseEvent WaitingEnd()
        End Try
        RaiseEvent JobDone()

    End Sub
    ''' <summary>
    ''' Deletes every history row stored for RssFeedID by fetching each row and deleting it, last
    ''' row first.
    ''' </summary>
    Public Function ClearAllFromHistory()
        Dim Dt1 As DataView
        Dt1 = clsRssFeedItem.GetListRssFeedItem(" RssFeedID = {guid {" & RssFeedID.ToString & "}}")
        Dim i As Integer
        For i = Dt1.Count - 1 To 0 Step -1
            If clsRssFeedItem.Fetch(Dt1.Item(i).Item("RssFeedItemID")) = True Then
                clsRssFeedItem.Delete()
            End If

        Next
    End Function
    Property IsFeedloaded As Boolean
    Property HiddenMenu As Boolean

    ''' <summary>
    ''' Caps the label at options.RssfeedMaxopen: with a maximum of 10, 25 unread gives "10" and 4
    ''' gives "4". Nothing is raised when the feed is empty.
    ''' </summary>
    Public Sub setNext10label(ByVal unread As Integer)
        If FeedRoot.ColRssFeed.Count > 0 Then
            Dim unread1 As String
            If options.RssfeedMaxopen < unread Then
                unread1 = CStr(options.RssfeedMaxopen)
            Else
                unread1 = CStr(unread)
            End If
            RaiseEvent sethpNextLabel(unread1)
        End If
    End Sub
    ''' <summary>
    ''' Setting ItemsSource to Nothing and back makes the list build its items again, so changed
    ''' item properties are drawn.
    ''' </summary>
    Public Sub RefrechFeed()
        LstWebCloud.ItemsSource = Nothing
        LstWebCloud.ItemsSource = FeedRoot.ColRssFeed
    End Sub
    Property SearchWord As String
    Private Sub LstWebCloud_MouseEnter(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseEventArgs) Handles LstWebCloud.MouseEnter
        LstWebCloud.Cursor = Cursors.Hand
    End Sub
    Private Sub LstWebCloud_MouseLeave(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseEventArgs) Handles LstWebCloud.MouseLeave
        LstWebCloud.Cursor = Cursors.Arrow
    End Sub
    ''' <summary>
    ''' With no selection, a message box is shown and Nothing is returned.
    ''' </summary>
    Public Function GetSelectedItem() As RssFeedItem
        Dim item As New RssFeedItem
        item = LstWebCloud.SelectedItem
        If item Is Nothing Then
            NorviTia.clsMessageBox.MessageBoxOK("No Item selected", "Select Item")
        Else
            Return item
        End If
    End Function
    ''' <summary>
    ''' Leaves at once while busy or while a nested child link is waiting in TextUtilities.ChildUrl.
    ''' Otherwise it colours the chosen item green; an item with no image also gets a check mark and
    ''' is flagged Read.
    ''' </summary>
    Private Sub LstWebCloud_SelectionChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles LstWebCloud.SelectionChanged
        If busy = True Then Exit Sub
        Dim item As New RssFeedItem
        If TextUtilities.ChildUrl <> "" Then Exit Sub
        item = LstWebCloud.SelectedItem
        If item Is Nothing Then
            busy = False
            Exit Sub
        End If

        item.FontColor = New SolidColorBrush(Colors.Green)
        If item.ItemImage = "" Then
            item.ItemImage = "CheckMark.png"
            item.ItemImageHeight = 10
            item.ItemImageWidth = 10
            item.Read = True
        End If
        ' Only a selection made by the user opens the link: nested controls hand it to ChildUrl,
        ' the others go through GotoItem.
        If navigating = False Then

            If nested Then
                TextUtilities.ChildUrl = item.i_link
            Else
                GotoItem(item.i_link, item.TargetLink)
            End If

        End If
        ' Rebinding to redraw the item would clear the selection, so the index is saved and
        ' restored while busy blocks the selection events this causes.
        busy = True
        Dim itema As Integer = LstWebCloud.SelectedIndex
        LstWebCloud.ItemsSource = Nothing
        LstWebCloud.ItemsSource = FeedRoot.ColRssFeed
        LstWebCloud.SelectedIndex = itema
        busy = False
        getunread()
    End Sub
    ''' <summary>
    ''' Opens up to options.RssfeedMaxopen links not yet in history, in list order. Each one is
    ''' recorded, selected and scrolled into view with navigating set so the selection does not open
    ''' it again, and then all the links go out in one UrlClickedList. For example, with a maximum
    ''' of 10 and 30 items of which the first 3 are read, items 3 to 12 are opened.
    ''' </summary>
    Public Sub next10()
        If FeedRoot Is Nothing Then
            Exit Sub
        End If
        Dim ia As Integer
        Dim List1 As New List(Of String)
        navigating = True
        For i = 0 To FeedRoot.ColRssFeed.Count - 1
            If existinHistory(FeedRoot.ColRssFeed.Item(i).i_link) = False Then
                additemtoHistoryIfNeeded(FeedRoot.ColRssFeed.Item(i).i_link)
                List1.Add(FeedRoot.ColRssFeed.Item(i).i_link)
                LstWebCloud.SelectedIndex = i
                LstWebCloud.ScrollIntoView(LstWebCloud.Items.Item(i))

                ia += 1
                If ia >= options.RssfeedMaxopen Then
                    Exit For
                End If
            End If
        Next
        navigating = False
        RaiseEvent UrlClickedList(List1)
    End Sub
    ''' <summary>
    ''' Records the link in history when required, then asks the host to open it.
    ''' </summary>
    Public Sub GotoItem(url As String, ReftargetLink As String)
        additemtoHistoryIfNeeded(url)
        RaiseEvent UrlClicked(url, ChannelFeed, ChannelFeedRoot)
    End Sub
    ''' <summary>
    ''' Adds a history row only when SaveHistory is on and KeepITem does not report the link as
    ''' kept.
    ''' </summary>
    Function additemtoHistoryIfNeeded(ByVal url As String)
        If SaveHistory = True Then
            If Not KeepITem(url) Then
                clsRssFeedItem.RssFeedID = RssFeedID
                clsRssFeedItem.link = url
                clsRssFeedItem.AddNew()
            End If
        End If
    End Function
    ''' <summary>
    ''' The hyperlink's Tag holds the item link. After opening it, or passing it to ChildUrl when
    ''' nested, the first item with that link is marked read and green, the list is rebound, and the
    ''' item is selected with navigating set so SelectionChanged does not open it a second time.
    ''' </summary>
    Private Sub HPName_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        Dim hp2 As Documents.Hyperlink = sender
        hp2.Foreground = New SolidColorBrush(Colors.Blue)
        hp2.TargetName = "_Blank"
        If nested = False Then
            GotoItem(hp2.Tag, GetTarget(hp2.Tag.ToString))
        Else
            TextUtilities.ChildUrl = hp2.Tag
        End If

        For i = 0 To FeedRoot.ColRssFeed.Count - 1
            ' Prefixing "" turns a missing link or Tag into an empty string before the comparison.
            If "" & FeedRoot.ColRssFeed.Item(i).i_link = "" & hp2.Tag.ToString Then
                FeedRoot.ColRssFeed.Item(i).FontColor = New SolidColorBrush(Colors.Green)
                FeedRoot.ColRssFeed.Item(i).Read = True
                If FeedRoot.ColRssFeed.Item(i).ItemImage = "" Then
                    FeedRoot.ColRssFeed.Item(i).ItemImage = "CheckMark.png"
                    FeedRoot.ColRssFeed.Item(i).ItemImageHeight = 10
                    FeedRoot.ColRssFeed.Item(i).ItemImageWidth = 10
                End If
                LstWebCloud.ItemsSource = Nothing
                LstWebCloud.ItemsSource = FeedRoot.ColRssFeed

                navigating = True
                LstWebCloud.SelectedIndex = i
                navigating = False
                Exit For
            End If
        Next
        getunread()

    End Sub
    ''' <summary>
    ''' Counts items not flagged Read. The capped count goes to setNext10label, and the raw count
    ''' goes to the unread label unless this is a channel list.
    ''' </summary>
    Public Sub getunread()
        Dim unread As Integer
        For i = 0 To FeedRoot.ColRssFeed.Count - 1
            If FeedRoot.ColRssFeed.Item(i).Read = False Then
                unread = unread + 1
            End If
        Next
        setNext10label(unread)
        If ChannelFeed = False And ChannelFeedRoot = False Then
            RaiseEvent setLabelUnread(unread.ToString)
        End If
    End Sub
    '-------------------------LOCAL WEB CALL BACK
    WithEvents xmlClient As WebClient
    ''' <summary>
    ''' Creates a new WebClient on each call and downloads FeedUrl, adding credentials only when
    ''' Logon is set; the result arrives in DownloadCompleteLocal. Errors raised before the download
    ''' starts, such as an invalid Uri, raise ErrorLoad and WaitingEnd but not JobDone.
    ''' </summary>
    Public Function DownloadLocal(ByVal FileNameDownload As String)
        Try
            xmlClient = New WebClient()
            FileNameDownload = FileNameDownload
            xmlClient.Headers.Add("user-agent", "Only a test!")
            If Logon <> "" Then
                xmlClient.Credentials = New NetworkCredential(Logon, Password)
            End If
            ' Maps the Encoding property to a text encoding; NoEncoding leaves the WebClient
            ' default and unknown values fall back to UTF8.
            Select Case Encoding
                Case encoding.ASCII
                    xmlClient.Encoding = System.Text.ASCIIEncoding.ASCII

                Case encoding.NoEncoding

                Case encoding.Unicode
                    xmlClient.Encoding = System.Text.UnicodeEncoding.Unicode

                Case encoding.UTF32
                    xmlClient.Encoding = System.Text.UTF32Encoding.UTF32

                Case encoding.UTF7
                    xmlClient.Encoding = System.Text.UTF7Encoding.UTF7

                Case encoding.UTF8
                    xmlClient.Encoding = System.Text.UTF8Encoding.UTF8
                Case Else

                    xmlClient.Encoding = System.Text.UTF8Encoding.UTF8
            End Select


            xmlClient.DownloadStringAsync(New Uri(FeedUrl))

        Catch ex As Exception
            RaiseEvent ErrorLoad("Can't find " & FeedUrl)
            RaiseEvent WaitingEnd()
        End Try

    End Function
    ''' <summary>
    ''' The channel root builds the group menu at once with no download; an empty FeedUrl does
    ''' nothing and raises no events.
    ''' </summary>
    Public Sub openfeed()
        If ChannelFeedRoot = True Then
            StartJob("", SearchAction.MainList)
            Exit Sub
        End If
        If FeedUrl = "" Then Exit Sub
        local = True

        If local = True Then
            RaiseEvent WaitingStart()
            DownloadLocal(FeedUrl)
        End If
    End Sub
    Property RssFeedID As Guid
    ''' <summary>
    ''' Returns True when any history row for RssFeedID has this exact link; single quotes are
    ''' doubled for the filter, so "it's" becomes 'it''s'.
    ''' </summary>
    Public Function existinHistory(ByVal url As String)
        Dim dt1 As DataView = clsRssFeedItem.GetListRssFeedItem("RssFeedID = {guid {" & RssFeedID.ToString & "}} And Link = '" & Replace(url, "'", "''") & "'")
        If dt1.Count = 0 Then
            Return False
        Else
            Return True
        End If
    End Function
    ''' <summary>
    ''' Starts after the current selection (none selected gives -1, so the search starts at 0) and
    ''' opens the first item whose link is not in history. It selects that item with navigating set
    ''' so it is not opened twice, or shows a message when every remaining item is read.
    ''' </summary>
    Public Sub NextItem()
        Dim index1 As Integer = LstWebCloud.SelectedIndex
        index1 = index1 + 1
        If index1 > LstWebCloud.Items.Count - 1 Then
            Exit Sub
        End If
        For i = index1 To FeedRoot.ColRssFeed.Count - 1
            If existinHistory(FeedRoot.ColRssFeed.Item(i).i_link) = False Then
                navigating = True
                LstWebCloud.SelectedIndex = i
                GotoItem(FeedRoot.ColRssFeed.Item(i).i_link, FeedRoot.ColRssFeed.Item(i).TargetLink)
                LstWebCloud.ScrollIntoView(LstWebCloud.Items.Item(i))
                navigating = False
                Exit Sub
            End If
        Next
        MessageBox.Show("All Items are read", "No Items to Read", MessageBoxButton.OK)
    End Sub
    ''' <summary>
    ''' Scans matching links in order: the first match without Keep returns False at once, matches
    ''' with Keep set the result to True, and no match returns False.
    ''' </summary>
    Function KeepITem(ByVal url As String) As Boolean
        For i = 0 To FeedRoot.ColRssFeed.Count - 1
            If FeedRoot.ColRssFeed.Item(i).i_link = url Then
                If FeedRoot.ColRssFeed.Item(i).Keep = True Then
                    KeepITem = True
                Else
                    Return False
                End If
            End If
        Next

    End Function
    ''' <summary>
    ''' Returns the TargetLink of the last item with this link, "" when that item has none, and
    ''' Nothing when no item matches.
    ''' </summary>
    Function GetTarget(ByVal url As String) As String
        For i = 0 To FeedRoot.ColRssFeed.Count - 1
            If FeedRoot.ColRssFeed.Item(i).i_link = url Then
                If FeedRoot.ColRssFeed.Item(i).TargetLink <> "" Then
                    GetTarget = FeedRoot.ColRssFeed.Item(i).TargetLink
                Else
                    GetTarget = ""
                End If
            End If
        Next

    End Function
    ''' <summary>
    ''' When True, StartJob keeps items whose links are already in history.
    ''' </summary>
    Property KeepITems As Boolean = False
    Property SaveHistory As Boolean = True
    ''' <summary>
    ''' Records every item that is neither in history nor kept, then empties the list; getunread
    ''' then reports 0, and setNext10label raises nothing because the list is empty.
    ''' </summary>
    Public Sub AllRead()
        If FeedRoot Is Nothing Then
            Exit Sub
        End If
        For i = 0 To FeedRoot.ColRssFeed.Count - 1
            If existinHistory(FeedRoot.ColRssFeed.Item(i).i_link) = False And FeedRoot.ColRssFeed.Item(i).Keep = False Then
                clsRssFeedItem.RssFeedID = RssFeedID
                clsRssFeedItem.link = FeedRoot.ColRssFeed.Item(i).i_link
                clsRssFeedItem.AddNew()
            End If
        Next i
        FeedRoot.ColRssFeed.Clear()
        LstWebCloud.ItemsSource = Nothing
        LstWebCloud.ItemsSource = FeedRoot.ColRssFeed
        getunread()
    End Sub
    ''' <summary>
    ''' Because xmlClient is declared WithEvents, each new WebClient assigned in DownloadLocal is
    ''' wired to this handler again after the RemoveHandler here. If the download failed, reading
    ''' e.Result throws and the catch raises ErrorLoad, WaitingEnd and JobDone.
    ''' </summary>
    Public Sub DownloadCompleteLocal(ByVal sender As Object, ByVal e As DownloadStringCompletedEventArgs) Handles xmlClient.DownloadStringCompleted
        Try
            RemoveHandler xmlClient.DownloadStringCompleted, AddressOf DownloadCompleteLocal

            ' A feed that names iso-8859-1 while UTF8 is selected is downloaded once more with the
            ' WebClient default encoding. The retry cannot repeat, because Encoding is no longer
            ' UTF8.
            If InStr(1, e.Result.ToUpper, "iso-8859-1".ToUpper) > 0 Then
                If Encoding = encoding.UTF8 Then
                    Encoding = encoding.NoEncoding
                    DownloadLocal(FeedUrl)
                    Exit Sub
                End If
            End If
            StartJob(e.Result, SearchAction.Non)
        Catch ex As Exception
            RaiseEvent ErrorLoad("Can't find " & FeedUrl)
            RaiseEvent WaitingEnd()
            RaiseEvent JobDone()
        End Try

    End Sub
    Property Encoding As encoding
    Property Password As String
    Property Logon As String
    Public Event lstSizeChanged()
    ''' <summary>
    ''' In a nested control the list keeps the control's width and the host is told of the size
    ''' change.
    ''' </summary>
    Private Sub LstWebCloud_SizeChanged(sender As Object, e As System.Windows.SizeChangedEventArgs) Handles LstWebCloud.SizeChanged
        If nested Then
            LstWebCloud.Width = Me.ActualWidth
            RaiseEvent lstSizeChanged()
        End If
    End Sub
    ''' <summary>
    ''' Giving the list a fixed Width makes later StartJob runs let items size themselves instead of
    ''' using options.PanelWidth.
    ''' </summary>
    Private Sub FeedList_SizeChanged(sender As Object, e As SizeChangedEventArgs) Handles Me.SizeChanged
        Try
            LstWebCloud.Width = Me.ActualWidth
        Catch ex As Exception

        End Try

    End Sub
    '---------------------IMPORTING ARs and feedList------- FROM OPTIONS-----------------------------------
    Property Keep As Boolean = False
    Property FontColorHyperlink As New SolidColorBrush(Colors.Blue)
    ''' <summary>
    ''' StartJob copies FontColor, ItemBorderColor, ItemBorder and FontSizeText onto every item;
    ''' buildChannelFeed overwrites the font and border values for the group menu.
    ''' </summary>
    Property FontColor As SolidColorBrush
    Property VisibleAutor As Boolean = False
    Property VisibleDate As Boolean = False
    Property FontSizeText As Double = 12
    Property ItemVisible As Visibility = Visibility.Visible
    Property DescriptionVisible As Visibility = Visibility.Collapsed
    Property ImageVisible As Visibility
    Property ItemWidth As Double = 0
    Property ItemBorder As Thickness
    Property ItemBorderColor As SolidColorBrush
    Property ImageSource As String
    Property ImageBorder As Visibility
    Property ItemFixed As Boolean = False
    Property Descriptionheight As Double = 0
    Property ImageHeight As Double = 0
    Property ItemBorderBackground As SolidColorBrush
    Property ItemImage As String
    Property ItemImageWidth As Double = 0
    Property ItemImageHeight As Double = 0
    Property ImageMargin As Double = 0
    ''' <summary>
    ''' StartJob copies these four colours onto each item without checking them, so an unset colour
    ''' is passed through as Nothing.
    ''' </summary>
    Property ColorLink As SolidColorBrush
    Property ColorDate As SolidColorBrush
    Property ColorAutor As SolidColorBrush
    Property ColorDescription As SolidColorBrush

End Class
