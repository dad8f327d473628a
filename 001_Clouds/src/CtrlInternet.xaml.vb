Imports System.Windows.Controls
Imports System.Windows
Imports System.Windows.Controls.Primitives
Imports System.Windows.Documents
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Media.Animation
Imports CommonLib

''' <summary>
''' WPF user control that wraps a hosted Windows Forms WebBrowser (Brw) as one browser tab. It
''' normalizes typed addresses and screens each navigation against blocked sites and words. It
''' decides whether a link stays in this tab or goes to the host as a child tab, and it tracks a
''' loading state. It also reads RSS and tab metadata from the page head, records history, and
''' offers favorites, password and personal-data helpers. It never opens or closes other tabs
''' itself: anything that affects them is raised as an event carrying UniqueIdentifier for the host
''' to act on.
''' </summary>
Public Class CtrlInternet
    ''' <summary>
    ''' The constructor connects the browser to the Script object before any navigation can happen.
    ''' The two AddHandler calls here are undone by REMOVEHANDLERS, so both places must change
    ''' together.
    ''' </summary>
    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        PnlLogon.Height = 0
        ' Suppressing script errors keeps the WebBrowser from showing its own error dialogs for
        ' faulty page scripts.
        Brw.ScriptErrorsSuppressed = True
        ' Page script reaches the Script instance through window.external. Its RsfeedActivate and
        ' DoDataBaseOpen events are then relayed by RssFeed and DoDatabaseOpen as this control's
        ' own events.
        Brw.ObjectForScripting = Me.Script
        AddHandler Script.RsfeedActivate, AddressOf RssFeed
        AddHandler Script.DoDataBaseOpen, AddressOf DoDatabaseOpen

    End Sub

    Public Enum ETypeBrowser
        SearchPage = 1
        MultiSearhResult = 2
        Webpage = 3
        Clouds = 4
        NormalPage = 5
        Folders = 6
    End Enum
    Public Enum BrowseType
        Url = 1
        HtmlPage = 2
        WordDocument = 3
    End Enum
    ''' <summary>
    ''' Tab-management requests. The control does not act on them itself; the host handles them
    ''' using the identifier passed along.
    ''' </summary>
    Public Event ClossTab(ByVal UniqueIdentifier As String)
    Public Event ClossAllTabsExceptThis(ByVal UniqueIdentifier As String)
    Public Event NewTab(ByVal UniqueIdentifier As String, ByVal url As String)
    Public Event FullScreenClick(ByVal UniqueIdentifier As String)

    Public Event Navigating()
    ''' <summary>
    ''' Raised with the full URL when a navigation hits a blocked site, and with the matching word
    ''' when a loaded page contains a blocked word.
    ''' </summary>
    Public Event Forbidden(ByVal UniqueIdentifier As String, ByVal ForbiddenJob As String, ByVal ForbiddenType As EforbiddenType)
    ''' <summary>
    ''' Asks the host to close the tabs spawned from this one. It is raised only from
    ''' BtnClearChildeen while that button is enabled.
    ''' </summary>
    Public Event CloseChilderen(ByVal ParentID As String)
    Private _MutliItem As New MultiviewItem
    Public Property MutliviewItem() As MultiviewItem
        Get
            Return _MutliItem
        End Get
        Set(ByVal value As MultiviewItem)
            _MutliItem = value

        End Set
    End Property
    ''' <summary>
    ''' Address used by navigateToRssUrl; an empty string makes that call do nothing.
    ''' </summary>
    Private _UrlRss As String = ""
    Public Property UrlRss() As String
        Get
            Return _UrlRss
        End Get
        Set(ByVal value As String)
            _UrlRss = value
        End Set
    End Property
    ''' <summary>
    ''' Home address for BtnNavHome. It is also the reference site in BrotherLinks and is compared
    ''' against options.PageNotAllowed in isForbiddenWebsite.
    ''' </summary>
    Private _UrlStart As String = ""
    Public Property UrlStart() As String
        Get
            Return _UrlStart
        End Get
        Set(ByVal value As String)
            _UrlStart = value
        End Set
    End Property
    ''' <summary>
    ''' Last address handed to or reported by the browser. NaviageTo writes the field directly and
    ''' EndLoading copies the browser's final address into it. BuildPage and focusGoolgeSearch read
    ''' it.
    ''' </summary>
    Private _Url As String
    Public Property Url() As String
        Get
            Return _Url
        End Get
        Set(ByVal value As String)
            _Url = value
        End Set
    End Property
    Private _IsVisibleScreen As Boolean
    Public Property IsVisibleScreen() As Boolean
        Get
            Return _IsVisibleScreen
        End Get
        Set(ByVal value As Boolean)
            _IsVisibleScreen = value
        End Set
    End Property
    ''' <summary>
    ''' Key that identifies this tab in every event raised to the host.
    ''' </summary>
    Private _UniqueIdentifier As String
    Public Property UniqueIdentifier() As String
        Get
            Return _UniqueIdentifier
        End Get
        Set(ByVal value As String)
            _UniqueIdentifier = value
        End Set
    End Property
    ''' <summary>
    ''' Identifier of the tab that opened this one; an empty string means there is no parent.
    ''' StatusButtons and BtnNavPrevious_Click test it to decide whether Back can return to the
    ''' parent tab. The property is typed Object but stores into a String field.
    ''' </summary>
    Private _ParentID As String = ""
    Public Property ParentID As Object
        Get
            Return _ParentID
        End Get
        Set(ByVal value As Object)
            _ParentID = value
        End Set
    End Property
    ''' <summary>
    ''' Switched off before each navigation and restored after loading, in both cases only when
    ''' Behavior.SecuredConnection is set.
    ''' </summary>
    Dim ObjSecure As New Secure
    Private _IsLoading As Boolean
    ''' <summary>
    ''' Reading this property recomputes the state instead of returning the last assignment. If
    ''' loading has not started it returns False, and if it has ended it returns False. Otherwise it
    ''' asks IsBusy and, as a side effect, runs EndLoading the first time the page looks complete.
    ''' The setter only writes the backing field, which the getter overwrites on every read, so
    ''' LoadingStart and LoadingEnd are what actually steer it.
    ''' </summary>
    Public Property IsLoading() As Boolean
        Get
            If LoadingStart Then
                If LoadingEnd Then
                    _IsLoading = False
                Else
                    ' Example: LoadingStart is True, LoadingEnd is False and the source already
                    ' contains "/HTML". IsBusy returns False, so EndLoading runs right here. That
                    ' sets LoadingEnd to True, so later reads return False without polling again.
                    _IsLoading = IsBusy()
                    If _IsLoading = False Then
                        EndLoading()
                    End If
                End If
            Else
                _IsLoading = False
            End If
            Return _IsLoading
        End Get
        Set(ByVal value As Boolean)

            _IsLoading = value
        End Set
    End Property
    Public ContactPage As Boolean
    ''' <summary>
    ''' Chooses which visibility column of ToolbarInternet (partial or full) SetToolbar applies.
    ''' </summary>
    Public PartialView As Boolean
    Public Sub ShowContactID(ByVal contactID As Guid)
    End Sub

    ''' <summary>
    ''' Disposes the Windows Forms host that carries the browser; the control cannot show pages
    ''' afterwards.
    ''' </summary>
    Public Sub DispatchWinhost()
        WindowsFormsHost1.Dispose()
    End Sub
    ''' <summary>
    ''' Cancels the icon's background worker. Any exception from the call is swallowed.
    ''' </summary>
    Public Sub closeBrowser()
        Try
            Icon.TestWorker.CancelAsync()

        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Moves keyboard focus into the loaded HTML document when one exists. Exceptions from the
    ''' browser are ignored.
    ''' </summary>
    Public Function setFocus()
        Try
            If Brw.Document IsNot Nothing Then
                Brw.Document.Focus()
            End If
        Catch ex As Exception
        End Try
    End Function

    ''' <summary>
    ''' Rebuilds toolbar visibility from the ToolbarInternet item list. An item is shown only if it
    ''' is enabled for the current mode and the control is wider than that item's VisibleWidth.
    ''' Example: with ActualWidth 600, an enabled item with VisibleWidth 700 is collapsed and one
    ''' with VisibleWidth 500 is shown. Because it runs on every SizeChanged, buttons drop out as
    ''' the tab narrows.
    ''' </summary>
    Public Sub SetToolbar()
        Dim Toolbar As New ToolbarInternet
        Dim Visibel As Boolean
        Dim El As UIElement

        For i As Integer = 0 To Toolbar.items.Count - 1
            Visibel = False
            ' The element is looked up by the name stored in the item, so every NameElement must
            ' match an x:Name in the XAML or El is Nothing.
            El = FindName(Toolbar.items(i).NameElement)


            If PartialView Then
                If Toolbar.items(i).VisibilePartial Then Visibel = True
            Else
                If Toolbar.items(i).VisibileFull Then Visibel = True
            End If
            If Visibel Then
                If ActualWidth > Toolbar.items(i).VisibleWidth Then
                    El.Visibility = Windows.Visibility.Visible
                Else
                    El.Visibility = Windows.Visibility.Collapsed
                End If
            Else
                El.Visibility = Windows.Visibility.Collapsed
            End If
        Next

        ' These user and option restrictions come after the width loop, so they override it: the
        ' two buttons stay collapsed at any width.
        If user.CanAddFavorites = False Then
            BtnAddFovites.Visibility = Windows.Visibility.Collapsed
        End If
        If options.HideButtonOtherBrowser Then
            BtnDefefaultBrowser.Visibility = Windows.Visibility.Collapsed
        End If

    End Sub
    ''' <summary>
    ''' Opacity doubles as the enabled flag: 1 means usable and 0.5 means disabled. The click
    ''' handlers exit early unless Opacity is exactly 1. Back is enabled when the browser has
    ''' history or there is a parent tab to return to.
    ''' </summary>
    Public Sub StatusButtons()
        If Brw.CanGoBack = True Or ParentID <> "" Then
            BtnNavPrevious.Opacity = 1
        Else
            BtnNavPrevious.Opacity = 0.5
        End If
        If ParentID <> "" Then
            BtnCloseAndBack.Opacity = 1
        Else
            BtnCloseAndBack.Opacity = 0.5
        End If
        ' The clear-children button is enabled once this tab has handed at least one link to the
        ' host (see ChildExist).
        If ChildExist Then
            BtnClearChildeen.Opacity = 1
        Else
            BtnClearChildeen.Opacity = 0.5
        End If

        If Brw.CanGoForward = True Then
            BtnNavNext.Opacity = 1

        Else
            BtnNavNext.Opacity = 0.5

        End If
        ' Folder views are not printed or searched here, so both buttons are dimmed for them.
        If TypePage = ETypeBrowser.Folders Then
            BtnPrint.Opacity = 0.5
            BtnSearch.Opacity = 0.5
        Else
            BtnPrint.Opacity = 1
            BtnSearch.Opacity = 1
        End If
    End Sub

    ''' <summary>
    ''' Treats the page as still loading until its outer HTML contains the text "/HTML". It returns
    ''' False once that text is present and True otherwise, including when no source is available.
    ''' </summary>
    Private Function IsBusy() As Boolean
        If InStr(GetPageSource, "/HTML") > 0 Then
            IsBusy = True
            Return False
        Else
            Return True
        End If
    End Function
    ''' <summary>
    ''' Together with LoadingStart, this flag drives the IsLoading getter. NaviageTo sets
    ''' LoadingStart; EndLoading and the various cancel paths assign LoadingEnd.
    ''' </summary>
    Private _LoadingEnd As Boolean
    Public Property LoadingEnd() As Boolean
        Get
            Return _LoadingEnd
        End Get
        Set(ByVal value As Boolean)
            _LoadingEnd = value
        End Set
    End Property
    Private _LoadingStart As Boolean
    Public Property LoadingStart() As Boolean
        Get
            Return _LoadingStart
        End Get
        Set(ByVal value As Boolean)
            _LoadingStart = value
        End Set
    End Property
    ''' <summary>
    ''' Detaches the two Script handlers that the constructor attached.
    ''' </summary>
    Public Sub REMOVEHANDLERS()
        ' Remove staic event handlers
        RemoveHandler Script.RsfeedActivate, AddressOf RssFeed
        RemoveHandler Script.DoDataBaseOpen, AddressOf DoDatabaseOpen
    End Sub

    ''' <summary>
    ''' Set by BtnCloseAndBack so DestroyWindow can tell a close requested through the toolbar from
    ''' any other window destruction.
    ''' </summary>
    Private _RegularClose As Boolean = False
    Public Property RegularClose() As Boolean
        Get
            Return _RegularClose
        End Get
        Set(ByVal value As Boolean)
            _RegularClose = value
        End Set
    End Property
    ''' <summary>
    ''' Runs when the browser reports its window destroyed. Unless the close came from
    ''' BtnCloseAndBack, it asks the host to close this tab and return to the parent.
    ''' </summary>
    Public Sub DestroyWindow() Handles Brw.DestroyWindow
        If RegularClose = False Then
            RaiseEvent CloseAndGoToParent(UniqueIdentifier, ParentID)
        End If

    End Sub
    ''' <summary>
    ''' Returns the outer HTML of the first HTML element, or "" when there is no document. If the
    ''' document has no HTML element or access throws, the function ends without a Return and so
    ''' yields Nothing.
    ''' </summary>
    Public Function GetPageSource() As String
        Try

            Dim DocHtml As Windows.Forms.HtmlDocument = Brw.Document
            If Not DocHtml Is Nothing Then

                Dim Get3 As Windows.Forms.HtmlElementCollection
                Get3 = DocHtml.GetElementsByTagName("HTML")

                If Not Get3 Is Nothing Then
                    If Get3.Count > 0 Then
                        Dim x As Windows.Forms.HtmlElement = Get3.Item(0)
                        Return x.OuterHtml()
                    End If
                End If
            Else
                Return ""
            End If
        Catch ex As Exception
        End Try
    End Function

    Private _RedirectException As String = ""
    Public Property RedirectException() As String
        Get
            Return _RedirectException
        End Get
        Set(ByVal value As String)
            _RedirectException = value
        End Set
    End Property
    Private UrlCloud As String
    ''' <summary>
    ''' When True, EndLoading leaves the waiting indicator running instead of stopping it.
    ''' </summary>
    Public webCloudLoading As Boolean = False
    ''' <summary>
    ''' Both start helpers skip empty addresses and go through NaviageTo, so they get the same
    ''' normalization and the same startup guard.
    ''' </summary>
    Public Sub navigateToRssUrl()
        If UrlRss <> "" Then
            NaviageTo(UrlRss)
        End If

    End Sub
    Public Sub navigateToStartUrl()
        If UrlStart <> "" Then
            NaviageTo(UrlStart)
        End If
    End Sub


    ''' <summary>
    ''' Every navigation this control starts goes through here. Nothing happens while
    ''' options.StartUp is True. Otherwise the page's RSS list is cleared, loading is marked as
    ''' started, TypePage is switched for file addresses, and the text is normalized and handed to
    ''' the browser. Any exception turns the status red, stops the indicator, marks loading finished
    ''' and shows a message.
    ''' </summary>
    Private Sub NaviageTo(ByVal Url As String)
        If Not options.StartUp = True Then
            rsFeedsPage.Clear()
            Dim st As Integer = InStrRev(Url, "/")
            Dim Naam As String = ""
            If st <> 0 Then
                Naam = Mid(Url, st + 1)
            End If
            ' LoadingStart must be set before navigating; otherwise the IsLoading getter reports
            ' False without ever polling IsBusy.
            LoadingStart = True
            IsLoading = True
            Try
                If Url.ToUpper.StartsWith("FILE:///") Then
                    TypePage = ETypeBrowser.Folders
                    Title = Url
                ElseIf TypePage = ETypeBrowser.Folders Then
                    TypePage = ETypeBrowser.NormalPage
                End If
                ' Pasted addresses may carry line breaks; they are removed before trimming and
                ' prefixing.
                Url = Url.Replace(vbCr, "")
                Url = Url.Replace(vbLf, "")
                Url = Trim(Url)
                ' Status colour convention: OrangeRed while loading, Red after a failed start,
                ' LightGreen once EndLoading has run.
                BrwStatus.Background = Brushes.OrangeRed
                WaitingCtl.Start()

                ' about:blank and folder views pass through unchanged, as do addresses that
                ' already begin with HTTP (which also covers HTTPS).
                If Url = "about:blank" Then
                Else
                    If Not TypePage = ETypeBrowser.Folders Then
                        If Url.ToUpper.StartsWith("HTTP") = False Then
                            ' A drive letter such as "C:" or a leading backslash marks a local or
                            ' network path, which is kept exactly as typed.
                            If Mid(Url, 2, 1) = ":" Or Left(Url, 1) = "\" Then

                            Else

                                If Url.ToUpper.StartsWith("WWW.") Then Url = "HTTP://" & Url
                                If Url.ToUpper.StartsWith("HTTP://WWW.") = False Then
                                    Url = "HTTP://WWW." & Url
                                ElseIf Url.ToUpper.StartsWith("HTTP://") = False Then
                                    Url = "HTTP://" & Url
                                End If
                            End If
                        End If

                    End If

                End If
                Dim path1 As String = ""

                ' The normalized address is stored in _Url before the browser call. EndLoading
                ' later replaces it with the browser's own final address.
                Dim newUri As Uri = New Uri(Url, UriKind.RelativeOrAbsolute)
                _Url = Url
                ' Paired with ObjSecure.SetToOriginal, which is called only from EndLoading.
                If Behavior.SecuredConnection Then
                    ObjSecure.SetOff()
                End If
                Brw.Navigate(newUri)

            Catch ex As Exception
                BrwStatus.Background = Brushes.Red
                WaitingCtl.End()
                IsLoading = False
                LoadingEnd = True
                MessageBox.Show("The Address URI must be absolute eg 'http://www.microsoft.com'" & Url)

            End Try
        End If
    End Sub
    ''' <summary>
    ''' Goes back in browser history when possible. Otherwise, if there is a parent tab, it raises
    ''' RedirectNavigating with an empty URL and name. The parent's identifier goes in the
    ''' identifier slot and this tab's identifier goes in Parent, so the host can switch back,
    ''' honouring the confirmation setting.
    ''' </summary>
    Private Sub BtnNavPrevious_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnNavPrevious.Click
        If BtnNavPrevious.Opacity <> 1 Then Exit Sub
        If Brw.CanGoBack Then
            Brw.GoBack()
        Else
            If ParentID <> "" Then
                RaiseEvent RedirectNavigating("", "", ParentID, UniqueIdentifier, Behavior.ConfirmationBeforeClose)
            End If
        End If
    End Sub

    Public Function hideUpdatePassword()
        txtHpEdit.Visibility = Windows.Visibility.Collapsed
    End Function
    ''' <summary>
    ''' Does nothing while the button is dimmed; StatusButtons enables it only when the browser can
    ''' go forward.
    ''' </summary>
    Private Sub BtnNavNext_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnNavNext.Click
        If BtnNavNext.Opacity <> 1 Then Exit Sub
        If Brw.CanGoForward Then Brw.GoForward()

    End Sub
    Private Function WindowsInterop_SecurityAlertDialogWillBeShown(ByVal blnIsSSLDialog As Boolean) As Boolean

    End Function
    ''' <summary>
    ''' Relays a feed request from page script as RssFeedActivated, marking with True that it came
    ''' from the scripting object.
    ''' </summary>
    Public Sub RssFeed(ByVal File As String, ByVal Name As String, ByVal autoOpen As String)

        RaiseEvent RssFeedActivated(File, Name, True, autoOpen)


    End Sub
    ''' <summary>
    ''' Object exposed to page script through ObjectForScripting. It is created with the control so
    ''' the constructor can subscribe to its events.
    ''' </summary>
    Private Script As New scripting


    Public Event databaseOpen(ByVal database As String, ByVal Encription As Boolean)
    ''' <summary>
    ''' Opens the Link variant of addTo, prefilled from the current title and the address bar.
    ''' </summary>
    Public Sub AddToFavoriteLink(ByVal Url As String, name As String, type As String)
        addTo(0, False)
    End Sub
    Public StartRss As Boolean = False
    ''' <summary>
    ''' Passes the script's DoDataBaseOpen request through unchanged as databaseOpen.
    ''' </summary>
    Public Sub DoDatabaseOpen(ByVal Database As String, ByVal Encription As Boolean)
        RaiseEvent databaseOpen(Database, Encription)
    End Sub
    ''' <summary>
    ''' Expects txt to be uppercased already; Brw_LoadCompleted passes the source through ToUpper.
    ''' Each stored word is uppercased before the substring test, so matching ignores case. The
    ''' first hit is returned through word in its stored spelling. The check is skipped entirely
    ''' when NoChechForbodden is set.
    ''' </summary>
    Private Function HasForbiddenWords(ByVal txt As String, ByRef word As String) As Boolean
        If NoChechForbodden Then
            Return False
        End If

        For i As Integer = 0 To user.ForBiddenWords.Count - 1
            If InStr(1, txt, user.ForBiddenWords.Item(i).ToUpper) <> 0 Then
                word = user.ForBiddenWords.Item(i)
                Return True
            End If
        Next
        Return False
    End Function

    Private Sub Brw_HandleCreated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Brw.HandleCreated

    End Sub
    ''' <summary>
    ''' When the document finishes, a page containing a blocked word is reported through Forbidden
    ''' and EndLoading is skipped. So history, metadata, focus and the green status are not applied
    ''' to it. The word scan runs only when the user has at least one blocked word.
    ''' </summary>
    Private Sub Brw_LoadCompleted() Handles Brw.LoadCompleted
        Dim word As String
        If Not user.ForBiddenWords.Count = 0 Then
            If HasForbiddenWords(GetPageSource.ToUpper, word) Then
                LoadingEnd = True
                IsLoading = False
                RaiseEvent Forbidden(UniqueIdentifier, word, EforbiddenType.Word)
                Exit Sub
            End If
        End If
        EndLoading()
    End Sub
    ''' <summary>
    ''' Last URL and title written to history, kept so saveHistory does not add a duplicate row for
    ''' the same page.
    ''' </summary>
    Private _PreviousUrl As String = ""
    Private _PreviousTitle As String = ""
    ''' <summary>
    ''' Raised from EndLoading and AfterTitle with the document title. For folder views EndLoading
    ''' raises it once more, earlier, with the file address.
    ''' </summary>
    Public Event PageIsloaded(ByVal UniqueIdentifier As String, ByVal name As String)
    Public Event IconIsloaded(ByVal UniqueIdentifier As String, ByVal FileName As String)
    ''' <summary>
    ''' Final step of a load, reached from Brw_LoadCompleted or from the IsLoading getter. In order
    ''' it: refills logon fields and button states, syncs the address bar, and reads head metadata.
    ''' It then sets focus, stops the indicator, closes the loading state and refreshes the icon.
    ''' Last, it optionally builds the link list, restores the security setting, writes history and
    ''' announces the page title to the host.
    ''' </summary>
    Public Sub EndLoading()
        Logon.SetFocus()
        Logon.FillInLogon()
        StatusButtons()
        If Brw.Url IsNot Nothing Then
            ' One fixed address is never copied into the address bar or Url; when it is shown, the
            ' previous text stays in the bar.
            If Brw.Url.ToString <> "http://www.sample-host.example/cwdefault.html" Then
                txtUrl.Text = Brw.Url.ToString
                Url = txtUrl.Text
            End If
        End If
        ' Folder views use the file address as their title and announce it right away.
        If TypePage = ETypeBrowser.Folders Then
            txtUrl.Text = Brw.Url.ToString
            Title = Brw.Url.ToString
            RaiseEvent PageIsloaded(UniqueIdentifier, Title)
        End If

        GetExtraNavigateElements()
        focusGoolgeSearch()
        BrwStatus.Background = Brushes.LightGreen
        If Not webCloudLoading Then WaitingCtl.End()

        ' LoadingEnd is set before IsLoading is assigned, so later reads of IsLoading report False
        ' without polling.
        LoadingEnd = True
        IsLoading = False


        Icon.Refresh()

        ' With AutoLoad on, BuildPage collects the page's links for the host right after each
        ' load.
        If Behavior.AutoLoad = True Then
            BuildPage()
        End If


        If Behavior.SecuredConnection Then
            ObjSecure.SetToOriginal()

        End If
        saveHistory()

        ' StartRss is cleared only once the browser reports a complete document.
        ' GetExtraNavigateElements, called earlier in this method, auto-opens feeds only while
        ' StartRss is False.
        If Brw.ReadyState = Windows.Forms.WebBrowserReadyState.Complete Then
            StartRss = False
        End If
        RaiseEvent PageIsloaded(UniqueIdentifier, Brw.DocumentTitle)
    End Sub
    ''' <summary>
    ''' Writes one history row when the title or the address differs from the last saved pair and
    ''' the title is not empty. The remembered pair is updated before AddNew. Any exception,
    ''' including a missing Brw.Url, is swallowed and no row is written.
    ''' </summary>
    Public Sub saveHistory()
        Try
            If Title <> _PreviousTitle Or Brw.Url.ToString <> _PreviousUrl Then
                If Title <> "" Then
                    Dim db As New Crm.ClsHistory(Crm.ClsGlobal.ConnectionDatabase)
                    db.Url = Brw.Url.ToString
                    _PreviousUrl = Brw.Url.ToString
                    _PreviousTitle = Title
                    db.NameUrl = Title
                    ' NavigateDate holds the full timestamp; NavigateDateBack holds only today's
                    ' date.
                    db.NavigateDate = Now()
                    db.NavigateDateBack = Today
                    db.UserID = user.UserID
                    db.AddNew()
                End If
            End If
        Catch ex As Exception
        End Try

    End Sub

    Private Sub BtnNavHome_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnNavHome.Click
        navigateToStartUrl()
    End Sub
    ''' <summary>
    ''' Repeats the title-dependent post-load steps: the icon refresh, the history write (which now
    ''' sees the current title) and the PageIsloaded notification.
    ''' </summary>
    Public Sub AfterTitle()
        Icon.Refresh()
        saveHistory()
        RaiseEvent PageIsloaded(UniqueIdentifier, Brw.DocumentTitle)
    End Sub
    ''' <summary>
    ''' Copies the current selection to the clipboard through the document's copy command, then
    ''' speaks the clipboard text. An empty clipboard makes the user select text first. The
    ''' clipboard content is replaced as a side effect, and any exception is swallowed.
    ''' </summary>
    Private Sub BtnSpeak_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnSpeak.Click

        Try
            ' Return selected text on page
            Dim dom As Windows.Forms.HtmlDocument = Brw.Document
            dom.ExecCommand("copy", True, dom)
            If Clipboard.GetData(DataFormats.Text) = "" Then
                NorviTia.clsMessageBox.MessageBoxOK("Select first text on the webpage", "Select first text", Window.GetWindow(Me))
                Exit Sub
            Else
                speaker.SpeakAlways((Clipboard.GetData(DataFormats.Text)))
            End If


        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Raises ClossTab for this tab; the host decides what follows.
    ''' </summary>
    Private Sub BtnRefresh_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnRefresh.Click
        RaiseEvent ClossTab(UniqueIdentifier)
    End Sub
    ''' <summary>
    ''' One-shot flag: when set, Brw_Navigating1 cancels the next navigation that reaches its final
    ''' check and then clears the flag.
    ''' </summary>
    Private _CancelNavigation As Boolean
    Public Property CancelNavigation() As Boolean
        Get
            Return _CancelNavigation
        End Get
        Set(ByVal value As Boolean)
            _CancelNavigation = value
        End Set
    End Property
    ''' <summary>
    ''' RedirectNavigating asks the host to open an address in another tab or return to one.
    ''' RedirectNavigating3 passes a pending new-window request, with its event args and target
    ''' address, to the host.
    ''' </summary>
    Public Event RedirectNavigating(ByVal url As String, ByVal name As String, ByVal uniqueidentifier As String, ByVal Parent As String, ByVal Confirmation As Boolean)
    Public Event RedirectNavigating3(ByVal e As WebBrowserNewWindow2EventArgs, ByVal name As String, ByVal uniqueidentifier As String, ByVal Parent As String, ByVal Confirmation As Boolean, ByVal Url As String)

    Private _Title As String
    ''' <summary>
    ''' The getter prefers the live document title. Without a document, or if reading the title
    ''' throws, it returns the last stored value, such as the file address NaviageTo sets for folder
    ''' views.
    ''' </summary>
    Public Property Title() As String
        Get
            Try
                If Not Brw.Document Is Nothing Then
                    _Title = Brw.DocumentTitle
                End If

            Catch ex As Exception
            End Try
            Return _Title
        End Get
        Set(ByVal value As String)
            _Title = value
        End Set
    End Property


    Private Sub BtnAddFovites_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnAddFovites.Click
        AddToFavorites()
    End Sub

    Public Sub PrintPreview()
        Brw.ShowPrintPreviewDialog()
    End Sub
    Public Sub SaveAs()
        Brw.ShowSaveAsDialog()
    End Sub
    ''' <summary>
    ''' Lets the user choose where to save the current page. Options are added in a fixed order, so
    ''' the dialog's SelectIndex maps straight onto the Select Case in addTo. The mapping is 0 Link,
    ''' 1 Search Robot, 2 Cloud Application, 3 Rss Feed and 4 the feed-builder entry. Entry 4
    ''' appears only when Feed.HasItems is true. A cancelled dialog returns -1 and nothing is added.
    ''' </summary>
    Public Sub AddToFavorites()


        Dim DlgOptions As New NorviTia.options
        Dim Opt1 As New NorviTia.ClsOptionsDialog
        Opt1.Item = "Link"
        Opt1.IconFile = "link"

        DlgOptions.lstOptions.Add(Opt1)
        Dim Opt2 As New NorviTia.ClsOptionsDialog
        Opt2.Item = "Search Robot"
        Opt2.IconFile = "search"

        DlgOptions.lstOptions.Add(Opt2)
        Dim Opt21 As New NorviTia.ClsOptionsDialog
        Opt21.Item = "Cloud Application"
        Opt21.IconFile = "clouds"
        DlgOptions.lstOptions.Add(Opt21)
        Dim Opt3 As New NorviTia.ClsOptionsDialog
        Opt3.Item = "Rss Feed"
        Opt3.IconFile = "news"

        DlgOptions.lstOptions.Add(Opt3)
        Dim Feed As New Crm.ClsRssFeedRoot
        Dim CountVisible As Boolean
        If Feed.HasItems Then
            Dim ObjFeedBuilder As New NorviTia.ClsOptionsDialog
            ObjFeedBuilder.Item = "Add to Rss from Feed Builder"
            ObjFeedBuilder.IconFile = "feedbuilder"

            DlgOptions.lstOptions.Add(ObjFeedBuilder)
        End If

        DlgOptions.Fill()

        DlgOptions.Owner = Window.GetWindow(Me)
        DlgOptions.ShowDialog()
        If DlgOptions.SelectIndex = -1 Then
            Exit Sub
        End If
        addTo(DlgOptions.SelectIndex, CountVisible)

    End Sub
    ''' <summary>
    ''' Opens the add dialog for the chosen kind, prefilled with the page title, the address bar
    ''' text and the default group ID. When a dialog closes with Tag "OK", the matching Refresh flag
    ''' is raised. An index outside 0 to 4 matches no case and does nothing.
    ''' </summary>
    Public Function addTo(ByVal SelectIndex As Integer, ByVal TelVisibele As Boolean)
        Dim db As New Crm.ClsGroups

        Dim SelgroupDefault As Guid
        SelgroupDefault = db.GetDefaultID()
        Select Case SelectIndex
            Case 0
                Dim Favorites As New Crm.ClsFavorites
                Dim dg As New UserControls.ScrFavoritesDetail()
                dg.Favorites = Favorites
                Dim DefaultValues As New Hashtable
                DefaultValues("Name") = Title
                DefaultValues("Url") = txtUrl.Text
                DefaultValues("GroupID") = SelgroupDefault
                dg.DefaulValues = DefaultValues
                dg.HideSaveAndNew = True
                dg.StatusAddNew()
                dg.Owner = Window.GetWindow(Me)
                dg.ShowDialog()
                If dg.Tag = "OK" Then
                    Refresh.Refresh_Favorites = True
                End If
            Case 1
                Dim SearchRobots As New Crm.ClsSearchRobots
                Dim dg As New UserControls.ScrSearchRobotsDetail()
                dg.SearchRobots = SearchRobots
                Dim DefaultValues As New Hashtable
                DefaultValues("Name") = Title
                DefaultValues("Url") = txtUrl.Text
                DefaultValues("GroupID") = SelgroupDefault
                dg.DefaulValues = DefaultValues
                dg.HideSaveAndNew = True
                dg.StatusAddNew()
                dg.Owner = Window.GetWindow(Me)
                dg.ShowDialog()
                If dg.Tag = "OK" Then
                    Refresh.Refresh_SearchRobots = True
                End If
            Case 2
                Dim Clouds As New Crm.ClsClouds
                Dim dg As New UserControls.ScrCloudsDetail()
                dg.Clouds = Clouds
                Dim DefaultValues As New Hashtable
                DefaultValues("Name") = Title
                DefaultValues("Url") = txtUrl.Text
                DefaultValues("GroupID") = SelgroupDefault
                dg.DefaulValues = DefaultValues
                dg.HideSaveAndNew = True
                dg.StatusAddNew()
                dg.Owner = Window.GetWindow(Me)
                dg.ShowDialog()
                If dg.Tag = "OK" Then
                    Refresh.Refresh_Clouds = True
                End If
            Case 3

                Dim RssFeed As New Crm.ClsRssFeed
                Dim dg As New UserControls.ScrRssFeedDetail()
                dg.RssFeed = RssFeed
                Dim DefaultValues As New Hashtable
                DefaultValues("Name") = Title
                DefaultValues("Url") = txtUrl.Text
                DefaultValues("GroupID") = SelgroupDefault
                dg.DefaulValues = DefaultValues
                dg.HideSaveAndNew = True
                dg.StatusAddNew()
                dg.Owner = Window.GetWindow(Me)
                dg.ShowDialog()
                If dg.Tag = "OK" Then
                    Refresh.Refresh_RssFeed = True
                End If

            ' Feed-builder path: first pick the feed root, then create a feed item for this page
            ' under that root.
            Case 4
                Dim ObjUrl As New CommonLib.ClsUrl(txtUrl.Text, "")
                Dim SrcFeedBuilder As New UserControls.ScrRssFeedRootSelection
                SrcFeedBuilder.setEditInvisible()
                SrcFeedBuilder.LoadAlfabet()
                SrcFeedBuilder.Owner = Window.GetWindow(Me)
                SrcFeedBuilder.ShowDialog()
                If SrcFeedBuilder.ReturnOk Then
                    Dim RssFeedItem As New Crm.ClsRssFeedItem
                    Dim dg As New UserControls.ScrRssFeedItemDetail()
                    dg.RssFeedItem = RssFeedItem
                    Dim DefaultValues As New Hashtable
                    ' The new item's defaults are the current GMT date and time, a fixed midnight
                    ' time, a fresh GUID, the page title, the current user as author and the
                    ' address bar as link.
                    DefaultValues("pubDate") = CommonFunctions.getGTMDateTime()

                    DefaultValues("CvDate") = CommonFunctions.getGTMDate()
                    DefaultValues("CVTime") = "12:00:00 AM"
                    DefaultValues("guid") = Guid.NewGuid.ToString
                    DefaultValues("title") = Title
                    DefaultValues("author") = user.UserName
                    DefaultValues("link") = txtUrl.Text
                    DefaultValues("RssFeedRootID") = SrcFeedBuilder.RssFeedRootID
                    dg.DefaulValues = DefaultValues
                    dg.HideSaveAndNew = True
                    dg.StatusAddNew()
                    dg.Owner = Window.GetWindow(Me)
                    dg.ShowDialog()
                    If dg.Tag = "OK" Then
                        ' Only after a saved item does the user get the choice of moving it to the
                        ' front of the chosen feed with LastIsFirst.
                        If NorviTia.clsMessageBox.MessageBoxYesNo("Do you want to add this item as the first item in the Feed", "First Item") Then
                            RssFeedItem.LastIsFirst(SrcFeedBuilder.RssFeedRootID)
                        End If

                    End If
                End If
        End Select
    End Function
    Private Sub BtnGo_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnGo.Click
        refersh()

    End Sub
    ''' <summary>
    ''' Navigates to whatever is in the address bar after clearing Icon.SaveFileName. The Go button
    ''' and Enter in the address bar both take this path.
    ''' </summary>
    Sub refersh()
        Icon.SaveFileName = ""
        NaviageTo(txtUrl.Text)
    End Sub

    Private Sub txtUrl_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles txtUrl.GotFocus

    End Sub
    Private Sub txtSearch_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Input.KeyEventArgs) Handles txtUrl.KeyDown
        If e.Key = Key.Enter Then
            Icon.SaveFileName = ""
            NaviageTo(txtUrl.Text)
        End If
    End Sub
    Private Sub txtUrl_TextChanged(ByVal sender As Object, ByVal e As System.Windows.Controls.TextChangedEventArgs) Handles txtUrl.TextChanged

    End Sub
    ''' <summary>
    ''' Puts the text on the clipboard and also types it into the window that has focus. SendKeys
    ''' treats + ^ % ~ ( ) { } [ ] as commands, so each is first wrapped in braces. Example:
    ''' "a+b(c)" is sent as "a{+}b{(}c{)}". The True argument waits until the keys are processed.
    ''' Errors are swallowed.
    ''' </summary>
    Function sendkeys(ByVal Txt As String)
        Try

            Clipboard.SetData(DataFormats.Text, Txt)
            My.Computer.Keyboard.SendKeys(System.Text.RegularExpressions.Regex.Replace(Txt, "[+^%~(){}\[\]]", "{$0}"), True)
        Catch ex As Exception
        End Try
    End Function
    ''' <summary>
    ''' Types the stored logon ID into the field that currently has focus; the password button below
    ''' does the same with the password.
    ''' </summary>
    Private Sub HPCopyLogon_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles HPCopyLogon.Click
        sendkeys(Logon.LogonID)
    End Sub

    Private Sub HPCopyPassWord_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles HPCopyPassWord.Click
        sendkeys(Logon.LogonPassWord)
    End Sub
    ''' <summary>
    ''' When set, BrotherLinks keeps links on the GOOGLE naked domain in this tab.
    ''' </summary>
    Public Property websearch() As Boolean
        Get
            Return _websearch
        End Get
        Set(ByVal value As Boolean)
            _websearch = value
        End Set
    End Property

    Private _websearch As Boolean

    ''' <summary>
    ''' Hides the logon panel and collapses its height back to the constructor's starting state.
    ''' </summary>
    Private Sub HPHide_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles HPHide.Click
        PnlLogon.Visibility = Windows.Visibility.Hidden
        PnlLogon.Height = 0
    End Sub

    ''' <summary>
    ''' Asks the host to toggle full screen for this tab.
    ''' </summary>
    Private Sub BtnFull_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        RaiseEvent FullScreenClick(UniqueIdentifier)
    End Sub

    ''' <summary>
    ''' Decides whether a link belongs with urlstart: True keeps it in this tab, False lets it be
    ''' opened as a child tab. Checks run in order and the first match wins. First come
    ''' search-engine special cases. Next, a same-site test on the naked domain or its last part,
    ''' with its own rules. Last, a SEARCH subdomain of the start domain also counts. Everything
    ''' else is False.
    ''' </summary>
    Public Function BrotherLinks(ByVal Url As String, ByVal urlstart As String) As Boolean
        Dim objUrl As New CommonLib.ClsUrl(Url, options.Mapicons)
        Dim objUrlStart As New CommonLib.ClsUrl(urlstart, options.Mapicons)

        If websearch And objUrl.DomainNameNaked = "GOOGLE" Then
            Return True
        End If
        ' InStr starting at position 30 ignores the first 29 characters, so the text has to appear
        ' after the host part. For a URL shorter than 30 characters, InStr returns 0.
        If InStr(30, Url.ToUpper, "google.html".ToUpper) <> 0 Then
            Return True
        End If
        If InStr(1, Url.ToUpper, ".google.".ToUpper) <> 0 And InStr(1, Url.ToUpper, "Partner".ToUpper) <> 0 Then
            Return True
        End If
        If objUrl.DomainNameNaked = objUrlStart.DomainNameNaked Or objUrl.DomainNameNakedLast = objUrlStart.DomainNameNakedLast Then
            If InStr(1, Url.ToUpper, "google.html".ToUpper) <> 0 Then
                Return True
            End If
            If InStr(1, Url.ToUpper, "sample-host.example".ToUpper) <> 0 Then
                Return True
            End If

            If objUrl.DomainNameNakedLast.ToUpper = "YAHOO" And InStr(1, Url.ToUpper, "SEARCH") Then
                Return True
            End If
            ' Yahoo links longer than 130 characters without SEARCH count as foreign even on the
            ' same site.
            If objUrl.DomainNameNakedLast.ToUpper = "YAHOO" And Len(Url) > 130 Then
                Return False
            End If

            If InStr(30, Url.ToUpper, "HTTP") = 0 Then
                Return True
            End If
            Return False
        End If
        ' A host starting with SEARCH that contains the start domain also counts as the same site.
        If InStr(1, objUrl.DomainNameNaked, objUrlStart.DomainNameNaked) <> 0 And Left(objUrl.DomainNameNaked, 6) = "SEARCH" Then
            Return True
        End If
        Return False
    End Function
    ''' <summary>
    ''' Handles requests for a new window. Addresses matched by GlobalInternet.EvaluateUrlString are
    ''' cancelled outright. Otherwise the request goes to the host as a child tab if pop-ups go to
    ''' new tabs, if links to other sites open new screens, or if the target address is empty.
    ''' Failing all that, a blocked pop-up is cancelled and anything else is left to the browser.
    ''' </summary>
    Private Sub Brw_NewWindowExtended2(ByVal sender As Object, ByVal e As WebBrowserNewWindow2EventArgs) Handles Brw.NewWindow2

        If GlobalInternet.EvaluateUrlString(Brw.urlNewWindow.ToString, "") Then
            e.Cancel = True
            CancelNavigation = False
            IsLoading = False
            LoadingEnd = False
            Exit Sub
        End If

        If (Behavior.PopupInNewTab Or (Behavior.OpenLinksNewScreen And BrotherLinks(Brw.urlNewWindow, UrlStart) = False) Or (Brw.urlNewWindow = "")) Then
            IsLoading = False
            LoadingEnd = True
            ' Setting ChildExist also enables the clear-children button, through the property's
            ' setter.
            ChildExist = True
            RaiseEvent RedirectNavigating3(e, Brw.DocumentTitle, "", UniqueIdentifier, Behavior.ConfirmationBeforeClose, Brw.urlNewWindow)
        Else
            If Behavior.Blockpopup Then
                e.Cancel = True
                IsLoading = False
                LoadingEnd = True
            End If


        End If
    End Sub
    Private _ChildExist As Boolean
    ''' <summary>
    ''' The setter refreshes all button states immediately, so callers need not call StatusButtons
    ''' themselves.
    ''' </summary>
    Public Property ChildExist() As Boolean
        Get
            Return _ChildExist
        End Get
        Set(ByVal value As Boolean)
            _ChildExist = value
            StatusButtons()
        End Set
    End Property
    ''' <summary>
    ''' Blocking rules, in order. Administrators, NoChechForbodden and a start page equal to
    ''' options.PageNotAllowed are never blocked. With ForbiddenIsAllowed, the list is an allow
    ''' list: a name containing any entry passes, and anything else is blocked with the whole URL
    ''' reported. Otherwise it is a block list and the matching entry is reported. An empty allow
    ''' list therefore blocks every site not exempted above.
    ''' </summary>
    Public Function isForbiddenWebsite(ByVal Url As String, ByRef site As String) As Boolean
        If user.Administrator Then
            Return False
        End If
        If NoChechForbodden Then
            Return False
        End If

        If UrlStart = options.PageNotAllowed Then
            Return False
        End If

        Dim objUrl As New CommonLib.ClsUrl(Url, options.Mapicons)

        Dim Naam As String = objUrl.NameNaked

        If user.ForbiddenIsAllowed = True Then
            For i As Integer = 0 To user.ForBiddenWebsites.Count - 1
                ' Matching is a case-insensitive substring test on ClsUrl's NameNaked. Example:
                ' the entry "news" matches any name containing "NEWS".
                If InStr(Naam.ToUpper, user.ForBiddenWebsites.Item(i).ToUpper) <> 0 Then
                    Return False
                End If
            Next
            site = Url
            Return True
        Else

            For i As Integer = 0 To user.ForBiddenWebsites.Count - 1
                If InStr(Naam.ToUpper, user.ForBiddenWebsites.Item(i).ToUpper) <> 0 Then
                    site = user.ForBiddenWebsites.Item(i)
                    Return True
                End If
            Next
        End If
        Return False
    End Function
    Private _NoChechForbodden As Boolean
    Public Property NoChechForbodden() As Boolean
        Get
            Return _NoChechForbodden
        End Get
        Set(ByVal value As Boolean)
            _NoChechForbodden = value
        End Set
    End Property
    ''' <summary>
    ''' Case-insensitive test for about:blank.
    ''' </summary>
    Function IsBlank(ByVal strurl As String) As Boolean
        If strurl.ToUpper = "about:blank".ToUpper Then
            Return True
        End If
        Return False
    End Function
    ''' <summary>
    ''' A cloud page is an address ending in .XML whose last path segment starts with
    ''' CommonLib.Words.PrefixWebCloud, ignoring case. An address without any "/" has an empty last
    ''' segment and does not qualify. Exceptions count as False.
    ''' </summary>
    Public Function iscloudWebsite(ByVal url As String)
        Try
            Dim st As Integer = InStrRev(url, "/")
            Dim Naam As String = ""
            If st <> 0 Then
                Naam = Mid(url, st + 1)
            End If
            If url.ToUpper.EndsWith(".XML") And Naam.ToUpper.StartsWith(CommonLib.Words.PrefixWebCloud.ToUpper) Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Gate for every navigation, checked in this order. First, EvaluateUrlString cancels silently.
    ''' Next, a forbidden site is cancelled and reported through Forbidden. Then cloud pages, and
    ''' foreign links when OpenLinksNewScreen is on, are cancelled and handed to the host as child
    ''' tabs, subject to PossibleForNewScreen. Then the one-shot CancelNavigation flag applies. Only
    ''' a navigation that passes every check raises Navigating.
    ''' </summary>
    Private Sub Brw_Navigating1(ByVal sender As Object, ByVal e As System.Windows.Forms.WebBrowserNavigatingEventArgs) Handles Brw.Navigating

        If GlobalInternet.EvaluateUrlString(e.Url.AbsoluteUri.ToString, "") Then
            e.Cancel = True
            CancelNavigation = False
            IsLoading = False
            LoadingEnd = False
            Exit Sub
        End If

        Dim UrlStrng As String = ""

        UrlStrng = e.Url.AbsoluteUri

        Dim site As String

        If isForbiddenWebsite(UrlStrng, site) Then
            e.Cancel = True
            IsLoading = False
            LoadingEnd = True
            RaiseEvent Forbidden(UniqueIdentifier, UrlStrng, EforbiddenType.Site)
            Exit Sub
        End If

        IsBlank(UrlStrng)

        ' javascript: URLs act inside the page, so they skip the redirect test.
        If Not UrlStrng.ToUpper.StartsWith("JAVASCRIPT") Then
            If ((Behavior.OpenLinksNewScreen And (BrotherLinks(UrlStrng, UrlStart) = False))) Or iscloudWebsite(UrlStrng) Then

                ' Cloud pages are always redirected at this point. Other foreign links are
                ' redirected only when PossibleForNewScreen returns True.
                If PossibleForNewScreen(UrlStrng) Or iscloudWebsite(UrlStrng) Then
                    e.Cancel = True
                    IsLoading = False
                    LoadingEnd = True
                    ChildExist = True
                    RaiseEvent RedirectNavigating(UrlStrng, "", "", UniqueIdentifier, Behavior.ConfirmationBeforeClose)

                    Exit Sub
                End If

            End If
        End If
        If CancelNavigation Then
            e.Cancel = True
            CancelNavigation = False
            IsLoading = False
            LoadingEnd = False
            Exit Sub
        End If

        RaiseEvent Navigating()


    End Sub

    ''' <summary>
    ''' Returns False, keeping the link in this tab, when any SCRIPT element of the current page
    ''' contains the target's scheme and host. When the page has scripts, it also returns False for
    ''' about:blank, googleads and webads addresses. Pages without scripts, and any exception such
    ''' as a missing document, give True.
    ''' </summary>
    Private Function PossibleForNewScreen(ByVal StrUrl As String) As Boolean
        Try


            Dim Possible As Boolean
            Possible = False
            Dim x As System.Windows.Forms.HtmlElementCollection
            x = Brw.Document.GetElementsByTagName("SCRIPT")
            If x.Count > 0 Then
                For i As Integer = 0 To x.Count - 1
                    Dim st As Integer = InStr(If(StrUrl.ToUpper.StartsWith("HTTPS://"), 9, 8), StrUrl, "/")
                    Dim NameUrl As String
                    If st <> 0 Then
                        NameUrl = Left(StrUrl, st - 1)
                    Else
                        st = InStr(1, StrUrl, "?")
                        If st <> 0 Then
                            NameUrl = Left(StrUrl, st - 1)
                        Else
                            NameUrl = StrUrl
                        End If
                    End If

                    If InStr(1, x(i).InnerHtml, NameUrl) <> 0 Then
                        Return False
                    End If
                Next
                If StrUrl.ToUpper = "ABOUT:BLANK".ToUpper Then Return False
                If InStr(1, StrUrl.ToUpper, "googleads".ToUpper) Then Return False
                If InStr(1, StrUrl.ToUpper, "webads".ToUpper) Then Return False
            End If

        Catch ex As Exception

        End Try

        Return True
    End Function

    Public Property TypePage() As ETypeBrowser
        Get
            Return _TypePage
        End Get
        Set(ByVal value As ETypeBrowser)
            _TypePage = value
        End Set
    End Property
    ''' <summary>
    ''' New tabs start as NormalPage; NaviageTo is what switches a tab to Folders.
    ''' </summary>
    Private _TypePage As ETypeBrowser = ETypeBrowser.NormalPage

    Public Property GuidBase() As System.Guid
        Get
            Return _GuidBase
        End Get
        Set(ByVal value As System.Guid)
            _GuidBase = value
        End Set
    End Property
    Private _GuidBase As New Guid
    Public Property GuidPartent() As System.Guid
        Get
            Return _GuidPartent
        End Get
        Set(ByVal value As System.Guid)
            _GuidPartent = value
        End Set
    End Property

    Private _GuidPartent As New Guid

    ''' <summary>
    ''' Forwards the icon helper's loaded notification to the host with this tab's identifier.
    ''' </summary>
    Private Sub IconLoad(ByVal FileNameSave) Handles Icon.Iconloaded
        RaiseEvent IconIsloaded(UniqueIdentifier, FileNameSave)
    End Sub

    Private Sub BtnSearch_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnSearch.Click
        search()
    End Sub
    ''' <summary>
    ''' Honours the dimmed state, so callers outside the toolbar cannot search a folder view either;
    ''' Print below follows the same rule.
    ''' </summary>
    Public Sub search()
        If BtnSearch.Opacity <> 1 Then Exit Sub
        Brw.ShowFindDialog()
    End Sub
    Private Sub BtnPrint_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnPrint.Click
        Print()
    End Sub
    Sub Print()
        If BtnPrint.Opacity <> 1 Then Exit Sub
        Brw.ShowPrintDialog()
    End Sub
    ''' <summary>
    ''' Does nothing until ChildExist has enabled the button.
    ''' </summary>
    Private Sub BtnCleaarChilder_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnClearChildeen.Click
        If BtnClearChildeen.Opacity <> 1 Then Exit Sub
        RaiseEvent CloseChilderen(UniqueIdentifier)
    End Sub


    ''' <summary>
    ''' Link list filled by BuildPage and sent with Finisched. The same list object is cleared and
    ''' reused on every build.
    ''' </summary>
    Public Property Links() As List(Of HLinks)
        Get
            Return _Links
        End Get
        Set(ByVal value As List(Of HLinks))
            _Links = value
        End Set
    End Property
    Private _Links As New List(Of HLinks)
    ''' <summary>
    ''' Finisched passes this tab's UniqueIdentifier as ParentID, so receivers treat this tab as the
    ''' parent of the links.
    ''' </summary>
    Public Event Finisched(ByVal links As List(Of HLinks), ByVal ParentID As String)

    ''' <summary>
    ''' Runs only when BrotherLinks judges Url to be on the start site. It parses the page source
    ''' with SearchPage and keeps results that have a title or link and whose link does not start
    ''' with "/". It then replaces Links with them, marks ChildExist and raises Finisched. Pages
    ''' judged foreign leave Links and ChildExist unchanged.
    ''' </summary>
    Public Sub BuildPage()

        Dim x As Integer
        If BrotherLinks(Url, UrlStart) Then

            Dim s As String = GetPageSource()

            ChildExist = True
            Dim Groupnr As Integer = 1
            Dim Sp As New SearchPage(s)
            Links.Clear()
            For i As Integer = 0 To Sp.items.Count - 1
                x += 1
                If x > 3 Then
                    Groupnr += 1
                    x = 1
                End If
                ' Site-relative links (leading "/") are dropped, as they cannot be opened without
                ' the page's base address.
                If Sp.items(i).Title <> "" Or Sp.items(i).TitleLink <> "" Then
                    If Not Left(Sp.items(i).TitleLink, 1) = "/" Then
                        Dim HL As New HLinks(Sp.items(i).Title, Sp.items(i).TitleLink)
                        Links.Add(HL)
                    End If
                End If
            Next
            RaiseEvent Finisched(Links, UniqueIdentifier)

        End If
    End Sub
    ''' <summary>
    ''' Helper objects built with this control. Icon's events come back through IconLoad, Logon
    ''' fills credentials, and Behavior holds the settings each tab reads throughout.
    ''' </summary>
    Public WithEvents Icon As New ClsIcon(Me)
    Public Logon As New ClsLogon(Me)
    Public Behavior As New ClsBehavior(Me)
    Public Event CloseAndGoToParent(ByVal uniqueIdentifier As String, ByVal parentID As String)

    ''' <summary>
    ''' RegularClose is set first so that, if DestroyWindow fires afterwards, it does not raise
    ''' CloseAndGoToParent again.
    ''' </summary>
    Private Sub BtnCloseAndBack_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnCloseAndBack.Click
        If BtnCloseAndBack.Opacity <> 1 Then Exit Sub
        RegularClose = True
        RaiseEvent CloseAndGoToParent(UniqueIdentifier, ParentID)
    End Sub
    Public Event RssFeedActivated(ByVal Rssfeed As String, ByVal Name As String, ByVal ScriptingObject As Boolean, ByVal autoOpen As String)
    ''' <summary>
    ''' Carries the tab parameters and TAB entries read from the page head by
    ''' GetExtraNavigateElements.
    ''' </summary>
    Public Event MetaDataLoad(ByVal metadata As metadatahtmlpage, ByVal UniqueIdentifier As String)

    ''' <summary>
    ''' On pages whose Url contains GOOGLE.HTML, focuses the first enabled INPUT element whose
    ''' markup lacks the word HIDDEN. Elements that throw while being checked are skipped.
    ''' </summary>
    Function focusGoolgeSearch()
        If InStr(1, Url.ToUpper, "GOOGLE.HTML") Then
            If Not Brw.Document Is Nothing Then
                Dim x As Windows.Forms.HtmlElementCollection = Brw.Document.All
                For i As Integer = 0 To x.Count - 1
                    If x(i).TagName.ToUpper = "INPUT" Then
                        Try
                            If x(i).Enabled AndAlso InStr(1, x(i).OuterHtml.ToUpper, "HIDDEN") = 0 Then
                                x(i).Focus()
                                Exit For
                            End If
                        Catch
                        End Try
                    End If
                Next

            End If
        End If
    End Function
    ''' <summary>
    ''' Switches the RSS button between active (news icon, full opacity, enabled) and inactive
    ''' (feedbuilder icon, half opacity, disabled).
    ''' </summary>
    Function SetRssFeedIcon(ByVal Active As Boolean)
        If (Active) Then
            Dim bimgs As New System.Windows.Media.Imaging.BitmapImage(New Uri("./Resources/news.png", UriKind.RelativeOrAbsolute))
            Dim imgro As New Image()
            imgRssFeeds.Source = bimgs
            BtnRssFeeds.Opacity = 1
            BtnRssFeeds.IsEnabled = True

        Else
            Dim bimgs As New System.Windows.Media.Imaging.BitmapImage(New Uri("./Resources/feedbuilder.png", UriKind.RelativeOrAbsolute))
            Dim imgro As New Image()
            imgRssFeeds.Source = bimgs
            BtnRssFeeds.Opacity = 0.5
            BtnRssFeeds.IsEnabled = False
        End If
    End Function
    ''' <summary>
    ''' Scans every child of each HEAD element. Elements of type application/rss+xml become feed
    ''' items, and name "ForceRss" forces feeds to open. Name "tabparameter" sets CloseThisPage or
    ''' CountItems, and name "TAB" adds a MetaItem. Afterwards it updates the RSS button, may raise
    ''' FeedsFound and raises MetaDataLoad. An exception anywhere skips all of these final steps.
    ''' </summary>
    Function GetExtraNavigateElements()
        Try
            Dim x As Windows.Forms.HtmlElementCollection
            Dim Count As Integer
            Dim Pg As metadatahtmlpage
            Dim Typex As String = ""
            Dim ForceRss As Boolean = False
            Pg = New metadatahtmlpage

            If Not Brw.Document Is Nothing Then
                x = Brw.Document.GetElementsByTagName("HEAD")
                If Not x Is Nothing Then
                    For i As Integer = 0 To x.Count - 1
                        For j As Integer = 0 To x.Item(i).Children.Count - 1
                            If x(i).Children.Item(j).GetAttribute("type").ToString.ToUpper = "application/rss+xml".ToUpper Then
                                Count += 1
                                ' The first feed found on the page clears the previous list, so
                                ' the list describes only this page. currentURl records which
                                ' domain the list belongs to.
                                If Count = 1 Then
                                    rsFeedsPage.RssFeedsItems.Clear()
                                    If Not Brw.Url Is Nothing Then
                                        Dim objUrl As New CommonLib.ClsUrl(Brw.Url.ToString, "")
                                        If objUrl.DomainName.ToUpper <> rsFeedsPage.currentURl.ToUpper Then
                                            rsFeedsPage.currentURl = objUrl.DomainName
                                            rsFeedsPage.RssFeedsItems.Clear()
                                        End If
                                    End If
                                End If
                                Dim rssfeeditem As New RssFeedsItem
                                ' An href without "HTTP" is joined to the page's DomainName, with
                                ' a "/" inserted only if the href lacks one. So "feed.xml" and
                                ' "/feed.xml" both give the domain followed by "/feed.xml".
                                If InStr(1, x(i).Children.Item(j).GetAttribute("href").ToString.ToUpper(), "HTTP") = 0 Then
                                    If Not Brw.Url Is Nothing Then
                                        Dim objUrl As New CommonLib.ClsUrl(Brw.Url.ToString, "")
                                        Dim Streep As String = ""
                                        If Not Left(x(i).Children.Item(j).GetAttribute("href").ToString, 1) = "/" Then Streep = "/"
                                        rssfeeditem.RssLink = objUrl.DomainName & Streep & x(i).Children.Item(j).GetAttribute("href").ToString
                                    End If
                                Else
                                    rssfeeditem.RssLink = x(i).Children.Item(j).GetAttribute("href").ToString
                                End If
                                rssfeeditem.RssName = x(i).Children.Item(j).GetAttribute("title").ToString
                                rsFeedsPage.RssFeedsItems.Add(rssfeeditem)
                            End If

                            If x(i).Children.Item(j).GetAttribute("name").ToString.ToUpper = "ForceRss".ToUpper Then
                                ForceRss = True
                            End If
                            If x(i).Children.Item(j).GetAttribute("name").ToString.ToUpper = "tabparameter".ToUpper Then
                                If x(i).Children.Item(j).GetAttribute("parameter").ToString = "closethis" Then
                                    If x(i).Children.Item(j).GetAttribute("value").ToString = "true" Then
                                        Pg.CloseThisPage = True
                                    End If
                                End If
                                If x(i).Children.Item(j).GetAttribute("parameter").ToString = "tabcount" Then
                                    If x(i).Children.Item(j).GetAttribute("value").ToString <> "" Then
                                        Try
                                            ' A tabcount value that CInt cannot convert is ignored
                                            ' and CountItems keeps its earlier value.
                                            Pg.CountItems = CInt(x(i).Children.Item(j).GetAttribute("value"))
                                        Catch ex As Exception
                                        End Try
                                    End If
                                End If
                            End If
                            If x(i).Children.Item(j).GetAttribute("name").ToString.ToUpper = "TAB" Then
                                Dim Tab As New MetaItem
                                Tab.MetaType = MetaType.RssFeed
                                Tab.url = x(i).Children.Item(j).GetAttribute("link").ToString
                                Tab.Name = x(i).Children.Item(j).GetAttribute("name").ToString
                                Tab.Caption = x(i).Children.Item(j).GetAttribute("caption").ToString
                                Tab.icon = x(i).Children.Item(j).GetAttribute("icon").ToString
                                Typex = x(i).Children.Item(j).GetAttribute("type").ToString
                                ' Only the exact type "Rssfeed" gives an RssFeed item; any other
                                ' value gives a web page item.
                                If Typex = "Rssfeed" Then
                                    Tab.MetaType = MetaType.RssFeed
                                Else
                                    Tab.MetaType = MetaType.WebPape
                                End If
                                Pg.MetaItem.Add(Tab)
                            End If
                        Next
                    Next
                End If
            End If
            If rsFeedsPage.RssFeedsItems.Count > 0 Then
                SetRssFeedIcon(True)
            Else
                SetRssFeedIcon(False)
            End If
            ' Feeds open automatically only when the page has feeds, Behavior.OpenRssfeeds or a
            ' ForceRss meta is set, and StartRss is False. The checksum test stops the same set
            ' from being raised again each time the page reloads.
            If (Behavior.OpenRssfeeds Or ForceRss) And Count > 0 AndAlso StartRss = False Then
                If Not rsFeedsPage.ChekSum = Behavior.RssCheckSum Then
                    RaiseEvent FeedsFound(rsFeedsPage, True)
                    Behavior.RssCheckSum = rsFeedsPage.ChekSum
                End If
            End If
            RaiseEvent MetaDataLoad(Pg, UniqueIdentifier)
        Catch ex As Exception
        End Try
    End Function


    ''' <summary>
    ''' Auto is True for automatic detection after a load and False when the RSS button is pressed.
    ''' </summary>
    Public Event FeedsFound(ByVal rsFeeds As RssFeedsFromPage, ByVal Auto As Boolean)
    ''' <summary>
    ''' Feeds of the current page: NaviageTo empties it, GetExtraNavigateElements refills it, and
    ''' the RSS button reads it.
    ''' </summary>
    Private rsFeedsPage As New RssFeedsFromPage

    Private Sub CtrlInternet_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles MyBase.Loaded
    End Sub
    Public Sub bigger()
    End Sub
    ''' <summary>
    ''' Removes the open-in-other-browser button; SetToolbar applies the same rule when
    ''' options.HideButtonOtherBrowser is set.
    ''' </summary>
    Public Sub HideButtonOtherBrowser()
        bigger()
        BtnDefefaultBrowser.Visibility = Windows.Visibility.Collapsed
    End Sub
    Public FileNameDownload As String
    Private Sub CtrlInternet_PreviewKeyDown(ByVal sender As Object, ByVal e As System.Windows.Input.KeyEventArgs) Handles MyBase.PreviewKeyDown
    End Sub
    Private Sub WindowsFormsHost1_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles WindowsFormsHost1.GotFocus
    End Sub
    Private Sub WindowsFormsHost1_GotMouseCapture(ByVal sender As Object, ByVal e As System.Windows.Input.MouseEventArgs) Handles WindowsFormsHost1.GotMouseCapture
    End Sub
    Private Sub WindowsFormsHost1_MouseEnter(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnUserData.Click
        PersonalData()
    End Sub
    Public CloudWebCurrent As Object
    Public CloudWebExam As Object
    ''' <summary>
    ''' Toggles the personal-data panel, rebuilding its contents from the database each time it
    ''' opens.
    ''' </summary>
    Public Sub PersonalData()
        If PnlPersonData.Visibility <> Visibility.Visible Then
            PnlPersonData.Visibility = Windows.Visibility.Visible
            FillinpersonalLog()
        Else
            PnlPersonData.Visibility = Windows.Visibility.Collapsed
        End If
    End Sub

    ''' <summary>
    ''' Each link in the personal-data panel carries its value in Tag, and a click types that value
    ''' through sendkeys.
    ''' </summary>
    Public Sub UserDataClick(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim link As Hyperlink = CType(sender, Hyperlink)
        sendkeys(CType(link.Tag, String))
    End Sub
    Private Sub HidePanel(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles FixHPHide.Click
        PnlPersonData.Visibility = Windows.Visibility.Collapsed
    End Sub
    ''' <summary>
    ''' Opens the current user's record for editing and rebuilds the panel when the dialog closes
    ''' with Tag "OK".
    ''' </summary>
    Private Sub editpersonalData(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles FixHPEdit.Click
        Dim Users As New Crm.ClsUsers
        Dim dg As New UserControls.ScrUsersDetail()
        dg.Users = Users
        dg.StatusUpdate(user.UserID)
        dg.Owner = Window.GetWindow(Me)
        dg.ShowDialog()
        If dg.Tag = "OK" Then
            FillinpersonalLog()
        End If
    End Sub
    Public XmlWebCloud As String = ""
    Public ContactIDLoaded As String = ""

    ''' <summary>
    ''' Rebuilds the personal-data panel. Children are removed in reverse because each removal
    ''' shifts later indices. TextBlocks whose name starts with "Fix" belong to the fixed layout and
    ''' are kept. Then one clickable link is added for each non-empty field of the current user, in
    ''' the order below, with a tooltip naming the field. If the user record cannot be fetched, only
    ''' the fixed parts remain.
    ''' </summary>
    Public Sub FillinpersonalLog()
        For i As Integer = WrapUserData.Children.Count - 1 To 0 Step -1
            Dim Typex As String = WrapUserData.Children.Item(i).GetType.ToString
            If Typex.EndsWith("TextBlock") Then
                Dim tb As TextBlock = CType(WrapUserData.Children.Item(i), TextBlock)
                If tb.Name.StartsWith("Fix") Then
                    Continue For
                Else
                    WrapUserData.Children.Remove(tb)
                End If
            End If
        Next
        Dim tx As New TextBlock
        Dim lnk As New Hyperlink
        Dim objuser As New Crm.ClsUsers
        If objuser.Fetch(user.UserID) Then
            ' The header shows first name and name joined by a space, even when one of them is
            ' empty.
            FixName.Text = objuser.FirstName & " " & objuser.Name
            If objuser.Logon <> "" Then
                tx = New TextBlock
                tx.Margin = New Thickness(5)
                lnk = New Hyperlink
                tx.VerticalAlignment = Windows.VerticalAlignment.Center
                tx.Focusable = False
                tx.Inlines.Add(lnk)
                ' Tag holds the raw value that UserDataClick types, and the visible inline shows
                ' the same text.
                lnk.Tag = objuser.Logon
                lnk.Focusable = False
                lnk.ToolTip = "Logon"
                lnk.Inlines.Add(objuser.Logon)
                AddHandler lnk.Click, AddressOf UserDataClick
                WrapUserData.Children.Add(tx)
            End If
            If objuser.Name <> "" Then
                tx = New TextBlock
                tx.Margin = New Thickness(5)
                lnk = New Hyperlink
                tx.VerticalAlignment = Windows.VerticalAlignment.Center
                tx.Focusable = False
                tx.Inlines.Add(lnk)
                lnk.Tag = objuser.Name
                lnk.Focusable = False
                lnk.ToolTip = "Name"
                lnk.Inlines.Add(objuser.Name)
                AddHandler lnk.Click, AddressOf UserDataClick
                WrapUserData.Children.Add(tx)
            End If
            If objuser.FirstName <> "" Then
                tx = New TextBlock
                tx.Margin = New Thickness(5)
                lnk = New Hyperlink
                tx.VerticalAlignment = Windows.VerticalAlignment.Center
                tx.Focusable = False
                tx.Inlines.Add(lnk)
                lnk.Tag = objuser.FirstName
                lnk.Focusable = False
                lnk.ToolTip = "Fiirst Name"
                lnk.Inlines.Add(objuser.FirstName)
                AddHandler lnk.Click, AddressOf UserDataClick
                WrapUserData.Children.Add(tx)
            End If
            ' The password is listed like every other field, in plain text, and clicking it types
            ' it into the focused field.
            If objuser.PassWord <> "" Then
                tx = New TextBlock
                tx.Margin = New Thickness(5)
                lnk = New Hyperlink
                tx.VerticalAlignment = Windows.VerticalAlignment.Center
                tx.Focusable = False
                tx.Inlines.Add(lnk)
                lnk.Tag = objuser.PassWord
                lnk.Focusable = False
                lnk.ToolTip = "PassWord"
                lnk.Inlines.Add(objuser.PassWord)
                AddHandler lnk.Click, AddressOf UserDataClick
                WrapUserData.Children.Add(tx)
            End If

            If objuser.Email <> "" Then
                tx = New TextBlock
                tx.Margin = New Thickness(5)
                lnk = New Hyperlink
                tx.VerticalAlignment = Windows.VerticalAlignment.Center
                tx.Focusable = False
                tx.Inlines.Add(lnk)
                lnk.Tag = objuser.Email
                lnk.Focusable = False
                lnk.ToolTip = "Email Home"
                lnk.Inlines.Add(objuser.Email)
                AddHandler lnk.Click, AddressOf UserDataClick
                WrapUserData.Children.Add(tx)
            End If
            If objuser.SecondEmail <> "" Then
                tx = New TextBlock
                tx.Margin = New Thickness(5)
                lnk = New Hyperlink
                tx.VerticalAlignment = Windows.VerticalAlignment.Center
                tx.Focusable = False
                tx.Inlines.Add(lnk)
                lnk.Tag = objuser.SecondEmail
                lnk.Focusable = False
                lnk.ToolTip = "Email Business"
                lnk.Inlines.Add(objuser.SecondEmail)
                AddHandler lnk.Click, AddressOf UserDataClick
                WrapUserData.Children.Add(tx)
            End If
            If objuser.Street <> "" Then
                tx = New TextBlock
                tx.Margin = New Thickness(5)
                lnk = New Hyperlink
                tx.VerticalAlignment = Windows.VerticalAlignment.Center
                tx.Focusable = False
                tx.Inlines.Add(lnk)
                lnk.Tag = objuser.Street
                lnk.Focusable = False
                lnk.ToolTip = "Street"
                lnk.Inlines.Add(objuser.Street)
                AddHandler lnk.Click, AddressOf UserDataClick
                WrapUserData.Children.Add(tx)
            End If
            If objuser.Zip <> "" Then
                tx = New TextBlock
                tx.Margin = New Thickness(5)
                lnk = New Hyperlink
                tx.VerticalAlignment = Windows.VerticalAlignment.Center
                tx.Focusable = False
                tx.Inlines.Add(lnk)
                lnk.Tag = objuser.Zip
                lnk.Focusable = False
                lnk.ToolTip = "Zip"
                lnk.Inlines.Add(objuser.Zip)
                AddHandler lnk.Click, AddressOf UserDataClick
                WrapUserData.Children.Add(tx)
            End If
            If objuser.City <> "" Then
                tx = New TextBlock
                tx.Margin = New Thickness(5)
                lnk = New Hyperlink
                tx.VerticalAlignment = Windows.VerticalAlignment.Center
                tx.Focusable = False
                tx.Inlines.Add(lnk)
                lnk.Tag = objuser.City
                lnk.Focusable = False
                lnk.ToolTip = "City"
                lnk.Inlines.Add(objuser.City)
                AddHandler lnk.Click, AddressOf UserDataClick
                WrapUserData.Children.Add(tx)
            End If
            If objuser.State <> "" Then
                tx = New TextBlock
                tx.Margin = New Thickness(5)
                lnk = New Hyperlink
                tx.VerticalAlignment = Windows.VerticalAlignment.Center
                tx.Focusable = False
                tx.Inlines.Add(lnk)
                lnk.Tag = objuser.State
                lnk.Focusable = False
                lnk.ToolTip = "State"
                lnk.Inlines.Add(objuser.State)
                AddHandler lnk.Click, AddressOf UserDataClick
                WrapUserData.Children.Add(tx)
            End If
            If objuser.Country <> "" Then
                tx = New TextBlock
                tx.Margin = New Thickness(5)
                lnk = New Hyperlink
                tx.VerticalAlignment = Windows.VerticalAlignment.Center
                tx.Focusable = False
                tx.Inlines.Add(lnk)
                lnk.Tag = objuser.Country
                lnk.Focusable = False
                lnk.ToolTip = "Country"
                lnk.Inlines.Add(objuser.Country)
                AddHandler lnk.Click, AddressOf UserDataClick
                WrapUserData.Children.Add(tx)
            End If
            If objuser.MobilePhone <> "" Then
                tx = New TextBlock
                tx.Margin = New Thickness(5)
                lnk = New Hyperlink
                tx.VerticalAlignment = Windows.VerticalAlignment.Center
                tx.Focusable = False
                tx.Inlines.Add(lnk)
                lnk.Tag = objuser.MobilePhone
                lnk.Focusable = False
                lnk.ToolTip = "Mobile Phone"
                lnk.Inlines.Add(objuser.MobilePhone)
                AddHandler lnk.Click, AddressOf UserDataClick
                WrapUserData.Children.Add(tx)
            End If
            If objuser.PhoneWork <> "" Then
                tx = New TextBlock
                tx.Margin = New Thickness(5)
                lnk = New Hyperlink
                tx.VerticalAlignment = Windows.VerticalAlignment.Center
                tx.Focusable = False
                tx.Inlines.Add(lnk)
                lnk.Tag = objuser.PhoneWork
                lnk.Focusable = False
                lnk.ToolTip = "Phone Work"
                lnk.Inlines.Add(objuser.PhoneWork)
                AddHandler lnk.Click, AddressOf UserDataClick
                WrapUserData.Children.Add(tx)
            End If
            If objuser.PhoneHome <> "" Then
                tx = New TextBlock
                tx.Margin = New Thickness(5)
                lnk = New Hyperlink
                tx.VerticalAlignment = Windows.VerticalAlignment.Center
                tx.Focusable = False
                tx.Inlines.Add(lnk)
                lnk.Tag = objuser.PhoneHome
                lnk.Focusable = False
                lnk.ToolTip = "Phone Home"
                lnk.Inlines.Add(objuser.PhoneHome)
                AddHandler lnk.Click, AddressOf UserDataClick
                WrapUserData.Children.Add(tx)
            End If
            If objuser.Fax <> "" Then
                tx = New TextBlock
                tx.Margin = New Thickness(5)
                lnk = New Hyperlink
                tx.VerticalAlignment = Windows.VerticalAlignment.Center
                tx.Focusable = False
                tx.Inlines.Add(lnk)
                lnk.Tag = objuser.Fax
                lnk.Focusable = False
                lnk.ToolTip = "Fax"
                lnk.Inlines.Add(objuser.Fax)
                AddHandler lnk.Click, AddressOf UserDataClick
                WrapUserData.Children.Add(tx)
            End If

            If objuser.Free1 <> "" Then
                tx = New TextBlock
                tx.Margin = New Thickness(5)
                lnk = New Hyperlink
                tx.VerticalAlignment = Windows.VerticalAlignment.Center
                tx.Focusable = False
                tx.Inlines.Add(lnk)
                lnk.Tag = objuser.Free1
                lnk.Focusable = False
                lnk.ToolTip = "Free1"
                lnk.Inlines.Add(objuser.Free1)
                AddHandler lnk.Click, AddressOf UserDataClick
                WrapUserData.Children.Add(tx)
            End If
            If objuser.Free2 <> "" Then
                tx = New TextBlock
                tx.Margin = New Thickness(5)
                lnk = New Hyperlink
                tx.VerticalAlignment = Windows.VerticalAlignment.Center
                tx.Focusable = False
                tx.Inlines.Add(lnk)
                lnk.Tag = objuser.Free2
                lnk.Focusable = False
                lnk.ToolTip = "Free2"
                lnk.Inlines.Add(objuser.Free2)
                AddHandler lnk.Click, AddressOf UserDataClick
                WrapUserData.Children.Add(tx)
            End If
            If objuser.Free3 <> "" Then
                tx = New TextBlock
                tx.Margin = New Thickness(5)
                lnk = New Hyperlink
                tx.VerticalAlignment = Windows.VerticalAlignment.Center
                tx.Focusable = False
                tx.Inlines.Add(lnk)
                lnk.Tag = objuser.Free3
                lnk.Focusable = False
                lnk.ToolTip = "Free3"
                lnk.Inlines.Add(objuser.Free3)
                AddHandler lnk.Click, AddressOf UserDataClick
                WrapUserData.Children.Add(tx)
            End If
            If objuser.Free4 <> "" Then
                tx = New TextBlock
                tx.Margin = New Thickness(5)
                lnk = New Hyperlink
                tx.VerticalAlignment = Windows.VerticalAlignment.Center
                tx.Focusable = False
                tx.Inlines.Add(lnk)
                lnk.Tag = objuser.Free4
                lnk.Focusable = False
                lnk.ToolTip = "Free4"
                lnk.Inlines.Add(objuser.Free4)
                AddHandler lnk.Click, AddressOf UserDataClick
                WrapUserData.Children.Add(tx)
            End If
            If objuser.Free5 <> "" Then
                tx = New TextBlock
                tx.Margin = New Thickness(5)
                lnk = New Hyperlink
                tx.VerticalAlignment = Windows.VerticalAlignment.Center
                tx.Focusable = False
                tx.Inlines.Add(lnk)
                lnk.Tag = objuser.Free5
                lnk.Focusable = False
                lnk.ToolTip = "Free5"
                lnk.Inlines.Add(objuser.Free5)
                AddHandler lnk.Click, AddressOf UserDataClick
                WrapUserData.Children.Add(tx)
            End If
            If objuser.WebsiteProf <> "" Then
                tx = New TextBlock
                tx.Margin = New Thickness(5)
                lnk = New Hyperlink
                tx.VerticalAlignment = Windows.VerticalAlignment.Center
                tx.Focusable = False
                tx.Inlines.Add(lnk)
                lnk.Tag = objuser.WebsiteProf
                lnk.Focusable = False
                lnk.ToolTip = "Website Work"
                lnk.Inlines.Add(objuser.WebsiteProf)
                AddHandler lnk.Click, AddressOf UserDataClick
                WrapUserData.Children.Add(tx)
            End If
            If objuser.WebsiteHome <> "" Then
                tx = New TextBlock
                tx.Margin = New Thickness(5)
                lnk = New Hyperlink
                tx.VerticalAlignment = Windows.VerticalAlignment.Center
                tx.Focusable = False
                tx.Inlines.Add(lnk)
                lnk.Tag = objuser.WebsiteHome
                lnk.Focusable = False
                lnk.ToolTip = "Website Home"
                lnk.Inlines.Add(objuser.WebsiteHome)
                AddHandler lnk.Click, AddressOf UserDataClick
                WrapUserData.Children.Add(tx)
            End If
            If objuser.CompanyName <> "" Then
                tx = New TextBlock
                tx.Margin = New Thickness(5)
                lnk = New Hyperlink
                tx.VerticalAlignment = Windows.VerticalAlignment.Center
                tx.Focusable = False
                tx.Inlines.Add(lnk)
                lnk.Tag = objuser.CompanyName
                lnk.Focusable = False
                lnk.ToolTip = "Company"
                lnk.Inlines.Add(objuser.CompanyName)
                AddHandler lnk.Click, AddressOf UserDataClick
                WrapUserData.Children.Add(tx)
            End If
            If objuser.JobTitle <> "" Then
                tx = New TextBlock
                tx.Margin = New Thickness(5)
                lnk = New Hyperlink
                tx.VerticalAlignment = Windows.VerticalAlignment.Center
                tx.Focusable = False
                tx.Inlines.Add(lnk)
                lnk.Tag = objuser.JobTitle
                lnk.Focusable = False
                lnk.ToolTip = "Job Title"
                lnk.Inlines.Add(objuser.JobTitle)
                AddHandler lnk.Click, AddressOf UserDataClick
                WrapUserData.Children.Add(tx)
            End If
        End If
    End Sub
    Public FromRss As Boolean
    ''' <summary>
    ''' Opens the current address in another browser. With no browsers configured, the address goes
    ''' to CommonFunctions.NavigateTo with the program's executable path. Otherwise the user picks a
    ''' browser, whose path is resolved from a registry key or its stored executable.
    ''' </summary>
    Private Sub BtnDefefaultBrowser_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnDefefaultBrowser.Click
        Dim db As New Crm.ClsBrowsers(Crm.ClsGlobal.ConnectionDatabase)
        If db.DvwBrowsers.Count = 0 Then
            If txtUrl.Text <> "" Then
                CommonFunctions.NavigateTo(txtUrl.Text, "", options.ExecutablePath)
            End If
            Exit Sub
        End If
        Dim SrcBrowserSelection As New UserControls.ScrBrowsersSelection(Crm.ClsGlobal.buidconnectionStringAccess(options.ConnectionDatabase))

        SrcBrowserSelection.setEditInvisible()
        SrcBrowserSelection.LoadAlfabet()
        SrcBrowserSelection.Owner = Window.GetWindow(Me)
        SrcBrowserSelection.ShowDialog()
        If SrcBrowserSelection.ReturnOk Then
            Dim s As String
            Dim i As Integer
            Dim x As Integer
            Dim PathBrowser As String = ""
            If db.Fetch(SrcBrowserSelection.BrowserID) Then
                If db.RegistryKey <> "" Then
                    Dim st As String
                    ' Keys starting with HKEY_CURRENT_USER\ are read from the current-user hive
                    ' with that prefix removed; every other key is read from the local-machine
                    ' hive. Both reads take the key's default value.
                    If db.RegistryKey.ToUpper.StartsWith("HKEY_CURRENT_USER\") Then
                        st = ClsRegistry.RegValue(Microsoft.Win32.RegistryHive.CurrentUser, Mid(db.RegistryKey, Len("HKEY_CURRENT_USER\") + 1), "", "")
                    Else
                        st = ClsRegistry.RegValue(Microsoft.Win32.RegistryHive.LocalMachine, db.RegistryKey, "", "")
                    End If
                    s = st
                    ' A value such as "C:\Apps\b.exe" -url "%1" (with the quotes) yields
                    ' C:\Apps\b.exe, taken from between the first two quotes. An unquoted value
                    ' such as C:\Apps\b.exe %1 yields the text before the first space, and a value
                    ' without spaces is used whole.
                    If InStr(1, st, """") Then
                        i = InStr(1, st, """")
                        x = InStr(i + 1, st, """")
                        If i <> 0 And x <> 0 Then
                            PathBrowser = Mid(st, i + 1, x - i - 1)

                        End If
                    Else
                        i = InStr(1, st, " ")
                        If i <> 0 Then
                            PathBrowser = Left(st, i - 1)
                        Else
                            PathBrowser = st
                        End If
                    End If

                Else
                    PathBrowser = db.Executable
                End If
                ' When no executable could be found, the browser's download page is opened in a
                ' new tab, if one is stored, using the browser name chosen in the dialog.
                If PathBrowser = "" Then

                    If db.Download <> "" Then
                        RaiseEvent RedirectNavigating(db.Download, SrcBrowserSelection.Name, UniqueIdentifier, UniqueIdentifier, False)
                    End If
                Else
                    Try
                        Dim prs As New Process
                        ' Launches the chosen browser with the address bar text as its argument;
                        ' any failure is shown in a message box.
                        Process.Start(PathBrowser, txtUrl.Text)
                    Catch ex As Exception
                        MsgBox(ex.Message)
                    End Try

                End If
            End If

        End If
    End Sub

    Private Sub Brw_Navigated(ByVal sender As Object, ByVal e As System.Windows.Forms.WebBrowserNavigatedEventArgs) Handles Brw.Navigated
    End Sub

    Private Sub BtnClossAllExceptThis_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnClossAllExceptThis.Click
        RaiseEvent ClossAllTabsExceptThis(UniqueIdentifier)
    End Sub

    Private Sub BtnNewTab_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnNewTab.Click
        ' Asks the host for a new tab starting at the browser's current address.
        RaiseEvent NewTab(UniqueIdentifier, Brw.Url.ToString)
    End Sub

    Private Sub BtnPassWord_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnPassWord.Click
        ShowPassWord()
    End Sub
    ''' <summary>
    ''' If Logon already knows a logon ID that was not picked by hand, this just shows the logon
    ''' box. Otherwise the user picks one of their own stored passwords, filtered on UserId. Its ID,
    ''' password, hint and account name are copied into Logon before the page fields are filled.
    ''' </summary>
    Sub ShowPassWord()
        If Logon.LogonID <> "" And Logon.FromSelection = False Then
            Logon.ShowLogonBox = True
        Else
            Dim SrcPsWds As New UserControls.ScrPsWdsSelection
            SrcPsWds.Extrafilter("UserId = '" & user.UserID.ToString & "'")
            SrcPsWds.setEditInvisible()
            SrcPsWds.LoadAlfabet()
            SrcPsWds.Owner = Window.GetWindow(Me)
            SrcPsWds.ShowDialog()
            If SrcPsWds.ReturnOk Then
                Dim PsWds As New Crm.ClsPsWds
                If PsWds.Fetch(SrcPsWds.PsWdID) Then
                    Logon.FromSelection = True
                    Logon.PsWdID = PsWds.PsWdID
                    Logon.LogonID = PsWds.LogonID
                    Logon.LogonPassWord = PsWds.Pswd
                    Logon.LogonPassHint = ""
                    Logon.AccountName = PsWds.PassWordName

                    Logon.LogonPassHint = PsWds.Hint
                    Logon.ShowLogonBox = True
                    Logon.FillInLogon()
                End If
            End If
        End If
    End Sub
    Public Sub logicWebCloud()
    End Sub
    Public Event OneContactCloud(ByVal contactId As Guid)
    Private Sub WebCloudMakeCloudWebsite(ByVal ContactID As Guid)
        RaiseEvent OneContactCloud(ContactID)
    End Sub
    Private Sub WebCloudClose()
        brdWebCloud.Visibility = Windows.Visibility.Collapsed
    End Sub
    Private Sub WebCloudLoadOnline(ByVal Url As String)

    End Sub

    Private Sub WebCloudClick(ByVal Wb As Guid)

    End Sub
    ''' <summary>
    ''' Visibility switches for the web-cloud panel, used by the host.
    ''' </summary>
    Public Sub PanelWebCloudInVisible()
        brdWebCloud.Visibility = Windows.Visibility.Collapsed
    End Sub
    Public Sub PanelWebCloudVisible()
        brdWebCloud.Visibility = Windows.Visibility.Visible
    End Sub
    Private Sub BtnWebCloud_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        WaitingCtl.Start()
        logicWebCloud()
    End Sub

    Private Sub CtrlInternet_PreviewMouseDown(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles Me.PreviewMouseDown
    End Sub
    Private ModusMaxtabs As Boolean
    ''' <summary>
    ''' Toolbar layout depends on width, so it is recomputed on every resize.
    ''' </summary>
    Private Sub CtrlInternet_SizeChanged(ByVal sender As Object, ByVal e As System.Windows.SizeChangedEventArgs) Handles MyBase.SizeChanged
        SetToolbar()
    End Sub
    ''' <summary>
    ''' Toggles between two layout icons and asks the host to toggle full screen. ModusMaxtabs only
    ''' tracks which icon is showing.
    ''' </summary>
    Private Sub BtnMaxTabs_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnMaxTabs.Click
        If Not ModusMaxtabs Then
            Dim bimgs As New System.Windows.Media.Imaging.BitmapImage(New Uri("./Resources/LayoutMore.png", UriKind.RelativeOrAbsolute))
            Dim imgro As New Image()
            imgro.Source = bimgs
            BtnMaxTabs.Content = imgro
            ModusMaxtabs = True
        Else
            Dim bimgs As New System.Windows.Media.Imaging.BitmapImage(New Uri("./Resources/LayoutFull.png", UriKind.RelativeOrAbsolute))
            Dim imgro As New Image()
            imgro.Source = bimgs
            BtnMaxTabs.Content = imgro
            ModusMaxtabs = False
        End If
        RaiseEvent FullScreenClick(UniqueIdentifier)
    End Sub

    ''' <summary>
    ''' Edits the password entry currently in use. After saving, the entry is re-read and Logon's
    ''' PassWordOk and LogOk flags are cleared before the page fields are refilled with the edited
    ''' values.
    ''' </summary>
    Private Sub HPEdit_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles HPEdit.Click
        Dim PsWds As New Crm.ClsPsWds
        If PsWds.Fetch(Logon.PsWdID) Then
            Dim dg As New UserControls.ScrPsWdsDetail()
            dg.PsWds = PsWds
            dg.StatusUpdate(PsWds.PsWdID)

            dg.Owner = Window.GetWindow(Me)
            dg.ShowDialog()
            If dg.Tag = "OK" Then
                If PsWds.Fetch(Logon.PsWdID) Then
                    Logon.LogonID = PsWds.LogonID
                    Logon.LogonPassWord = PsWds.Pswd
                    Logon.LogonPassHint = PsWds.Hint
                    Logon.ShowLogonBox = True
                    Logon.PassWordOk = False
                    Logon.LogOk = False
                    Logon.FillInLogon()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Manual open: turns on OpenRssfeeds for this tab and raises FeedsFound with Auto False.
    ''' Unlike the automatic path, it skips the checksum and StartRss checks.
    ''' </summary>
    Private Sub BtnRssFeeds_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnRssFeeds.Click
        If rsFeedsPage.RssFeedsItems.Count > 0 Then
            Behavior.OpenRssfeeds = True
            RaiseEvent FeedsFound(rsFeedsPage, False)
        End If
    End Sub

End Class
