' Keeps an ordered collection of application tab entries and mirrors it into a WPF TabControl.
' Each entry gets a header (icon, title and close image) and content chosen by its control type,
' and then becomes the last TabControl item. Multiple-view tabs have their events wired to the
' handlers here (navigation, closing, icons, titles, new tabs, RSS and database requests), and
' those handlers are unwired again before the tab is removed. The shared MultiViewType and
' MultiViewGuid fields must be set before AddAndLoad, because building the tab copies them into
' the new view and picks its icon from them. The code uses a position in List and a position in
' BasicTabControl.Items as the same tab, so every add and remove touches both.
Imports System.Windows.Media.Imaging
Imports System.Windows.Controls
Imports System.Windows.Media.Effects
Imports System.IO
Imports CommonLib
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Windows.Controls.Primitives
Imports System.Windows.Input
Imports System.Windows.Forms
Imports UserControls
Imports System.Windows.Forms.Integration
Imports LorsaVex
Imports System.Windows.Automation
Imports SHDocVw
Imports Crm

''' <summary>
''' Typed wrapper over CollectionBase: entries live in the inherited List, and the default Item
''' property casts them back to TabItem.
''' </summary>
Public Class TabItemsCol
    Inherits CollectionBase
    Implements IDisposable

    ''' <summary>
    ''' Must be assigned before Init, AddAndLoad or any close call, because these add to or remove
    ''' from its Items; only clearAll checks it for Nothing. Its SelectionChanged event is handled
    ''' near the end of the class.
    ''' </summary>
    Public WithEvents BasicTabControl As System.Windows.Controls.TabControl
    Private _IsLoading As Boolean
    Private _HasJobToDo As Boolean
    ''' <summary>
    ''' Raised by clearAll when the TabControl has no items left, and by CloseTabFromUnique when the
    ''' list becomes empty.
    ''' </summary>
    Public Event Notabs()
#Region " IDisposable Support "
    ''' <summary>
    ''' Standard dispose pattern: the overridable Dispose(True) overload does the releasing, and
    ''' SuppressFinalize then keeps the finalizer from running for an object already disposed.
    ''' </summary>
    Public Overloads Sub Dispose() _
            Implements IDisposable.Dispose

        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
    End Sub
#End Region


    ''' <summary>
    ''' Values start at 1, so a default (zero) value of this enum matches none of its members.
    ''' </summary>
    Public Enum TypeTabControl
        Normal = 1
        SearchMultiple = 2
        SearchSolo = 3
    End Enum

    Public Property IsLoading() As Boolean
        Get
            Dim I As Integer
            For I = 0 To List.Count - 1

            Next I

            Return False

        End Get
        Set(ByVal value As Boolean)
            _IsLoading = value
        End Set
    End Property
    ''' <summary>
    ''' Scans tabs in list order and stops at the first deciding tab. A web-browser tab with an
    ''' empty caption answers False at once; a multiple-view tab whose view reports RefreshNeeded
    ''' answers True. Example: [MultiView(refresh), WebBrowser("")] gives True, but [WebBrowser(""),
    ''' MultiView(refresh)] gives False, because the empty caption is met first.
    ''' </summary>
    Public Property HasJobToDo() As Boolean
        Get
            Dim I As Integer
            For I = 0 To List.Count - 1
                If Item(I).ControlType = modCloudConstants.TypeControl.WebBrowser Then
                    If Item(I).Caption = "" Then
                        Return False
                    End If
                End If
                If Item(I).ControlType = modCloudConstants.TypeControl.NewsPage Then

                End If
                If Item(I).ControlType = modCloudConstants.TypeControl.MultipleView Then
                    If Item(I).MultiView.RefreshNeeded Then Return True
                End If
            Next I
            Return False
        End Get

        Set(ByVal value As Boolean)
            _FirstToDo = value
        End Set
    End Property
    Public Sub CloseChilderen(parentiD As String)
        For I = Me.Count - 1 To 0 Step -1
            Dim Tb As Clouds.TabItem = Me.Item(I)
            If Tb.ControlType = modCloudConstants.TypeControl.MultipleView Then
                If Tb.MultiView.parentID = parentiD Then
                    Tb.close()
                    Me.BasicTabControl.Items.Remove(Tb.TB)
                    Me.List.Remove(Tb)
                End If
            End If
        Next
    End Sub


    ''' <summary>
    ''' Returns True only if every tab could be closed; a tab refused by PosibletoCloseTab stays and
    ''' turns the result False. Iterates backwards for the same index-shift reason as
    ''' CloseChilderen. An exception while closing one tab is swallowed and the loop moves on, so
    ''' that tab may be left partly torn down.
    ''' </summary>
    Public Function clearAll(CloseApp As Boolean) As Boolean
        clearAll = True
        For I = Count - 1 To 0 Step -1
            Dim Tb As TabItem = Item(I)
            If PosibletoCloseTab(Tb) Then
                Try
                    ' Handlers are removed before MultiView is set to Nothing, because
                    ' RemoveHandler needs the view object to detach from.
                    If Tb.ControlType = TypeControl.MultipleView Then
                        Tb.MultiView.CloseMultiview()

                    End If
                    removeHandlers(Tb)
                    Tb.MultiView = Nothing
                    Tb.close()

                    ' The TabControl item and the list entry are removed together so the two index
                    ' spaces stay aligned.
                    Me.BasicTabControl.Items.Remove(Tb.TB)
                    List.Remove(Tb)
                    Tb = Nothing
                Catch
                End Try
            Else
                clearAll = False
            End If

        Next
        ' Notabs is raised only when nothing survived; a tab refused above keeps the control
        ' non-empty.
        If Not BasicTabControl Is Nothing Then
            If Me.BasicTabControl.Items.Count = 0 Then
                RaiseEvent Notabs()
            End If

        End If

    End Function

    Public Sub setPriority(Element As Integer)

        If Element = -1 Then Exit Sub

    End Sub

    Private _FirstToDo As Integer
    ''' <summary>
    ''' Index of the first multiple-view tab whose view reports RefreshNeeded, or -1. Unlike
    ''' HasJobToDo it does not stop at a web-browser tab with an empty caption, so for
    ''' [WebBrowser(""), MultiView(refresh)] it returns 1.
    ''' </summary>
    Public Property FirstToDo() As Integer
        Get
            Dim I As Integer
            For I = 0 To List.Count - 1

                If Item(I).ControlType = modCloudConstants.TypeControl.WebBrowser Then

                End If
                If Item(I).ControlType = modCloudConstants.TypeControl.MultipleView Then
                    If Item(I).MultiView.RefreshNeeded Then Return I
                End If

            Next I

            Return -1

        End Get

        Set(ByVal value As Integer)
            _FirstToDo = value
        End Set
    End Property

    Public Event navigateToURl(url As String)
    ''' <summary>
    ''' Backing field of MultiViewGuid, the shared GUID handed to the next multiple-view tab that is
    ''' built.
    ''' </summary>
    Private _MultiViewGuid As Guid

    ''' <summary>
    ''' Pairs with Add, which only stores entries. Init builds and attaches the UI for every stored
    ''' entry in list order, so TabControl positions match list positions. AddAndLoad does both
    ''' steps for a single entry.
    ''' </summary>
    Public Sub Init()
        Dim index As Integer
        For index = 0 To List.Count - 1

            AddToTabControl(index)
        Next

    End Sub

    ''' <summary>
    ''' Builds one entry's header, fills its content according to its control type, then appends its
    ''' WPF TabItem as the last TabControl item. The index must already be valid in List.
    ''' </summary>
    Private Sub AddToTabControl(index As Integer)
        Dim sp As System.Windows.Controls.StackPanel = HeaderTab(Item(index))
        Item(index).TB.Header = sp
        Select Case Item(index).ControlType
            Case modCloudConstants.TypeControl.MultipleView
                ' Copies the collection-wide type and GUID into this view. Callers set these
                ' fields just before AddAndLoad, so they describe the tab being built.
                Item(index).MultiView.MultiViewType = Me.MultiViewType
                Item(index).MultiView.MultiViewGuid = Me.MultiViewGuid
                Item(index).TB.Content = Item(index).MultiView

                ' Every AddHandler here has a matching RemoveHandler in removeHandlers; adding or
                ' dropping an event means changing both lists, or closed views keep calling into
                ' this collection.
                AddHandler Item(index).MultiView.RedirectNavigating, AddressOf ActivateOrLoad
                AddHandler Item(index).MultiView.RedirectNavigating3, AddressOf ActivateOrLoad3
                AddHandler Item(index).MultiView.DoCloseChilderen, AddressOf CloseChilderen
                AddHandler Item(index).MultiView.IconIsloaded, AddressOf IconLoaded
                AddHandler Item(index).MultiView.ClosingTabBrowser, AddressOf CloseTabBrowser

                AddHandler Item(index).MultiView.RssFeedOpen, AddressOf rssFeedOpen
                AddHandler Item(index).MultiView.PageIsLoad, AddressOf pageIsLoaded
                AddHandler Item(index).MultiView.NewTabOpenend, AddressOf NewTab
                AddHandler Item(index).MultiView.DoDatabaseOpen, AddressOf databaseOpen
                AddHandler Item(index).MultiView.DoClossAllTabsExceptThis, AddressOf ClossAllTabsExceptThis
                AddHandler Item(index).MultiView.DoCloseAndGoToParent, AddressOf CloseAndGoToParent
                AddHandler Item(index).MultiView.RssFeedsFound, AddressOf FeedsFound
                ' The view is loaded only after all handlers are attached, so events raised during
                ' loading reach this collection.
                Item(index).MultiView.load()

            Case modCloudConstants.TypeControl.EditControl
                SpecificEdit(Item(index).EditType, index)

            ' A web-browser entry gets only its header here; its content is left as it already is.
            Case modCloudConstants.TypeControl.WebBrowser

            Case modCloudConstants.TypeControl.TabsOverview
                ' The overview is given this collection itself, so it works on the live list of
                ' tabs.
                Item(index).OverviewTabs = New OverviewTabs(Me)
                Item(index).OverviewTabs.Load()
                Item(index).TB.Content = Item(index).OverviewTabs


        End Select
        Me.BasicTabControl.Items.Add(Item(index).TB)
    End Sub

    ''' <summary>
    ''' Header layout is image, title, spacer, close image, and the order matters. IconLoaded only
    ''' inspects the first child, expecting this image. pageIsLoaded finds the title by the
    ''' TextBlock name TITLE. The close image carries the tab's UniqueIdentifier in its Tag for
    ''' CloseTab.
    ''' </summary>
    Public Function HeaderTab(Tb As TabItem) As System.Windows.Controls.StackPanel
        Dim sp As New System.Windows.Controls.StackPanel
        sp.Orientation = System.Windows.Controls.Orientation.Horizontal
        sp.HorizontalAlignment = System.Windows.HorizontalAlignment.Left

        Dim img As New System.Windows.Controls.Image
        img.Height = 20
        img.Width = 20
        img.Margin = New System.Windows.Thickness(2)
        img.Tag = "ImgWebsite"
        img.HorizontalAlignment = System.Windows.HorizontalAlignment.Left

        Select Case Tb.ControlType
            Case TypeControl.EditControl
                ' History edit tabs always show the history icon. Other edit types use their
                ' EditIcon as a resource name, e.g. EditIcon "x" loads ./Resources/x.png.
                If Tb.EditType = EnmEditType.Historory Then
                    Tb.EditIcon = "history"
                End If
                Dim bmpEdit As New BitmapImage(New Uri("./Resources/" & Tb.EditIcon & ".png", UriKind.Relative))
                img.Source = bmpEdit
            ' Web-browser, search and news tabs get no icon here; IconLoaded can set one later.
            Case TypeControl.WebBrowser, TypeControl.SearchPage

            Case TypeControl.NewsPage

            Case Else
                Dim iconName As String = ""
                Dim iconFound As Boolean = False
                Select Case Tb.ControlType
                    Case TypeControl.History
                        iconName = "history.png"
                    Case TypeControl.TabsOverview
                        iconName = "overview.png"
                    Case TypeControl.SearchPage
                        iconName = "search.png"
                    Case TypeControl.SearchPageMultiSeach
                        iconName = "searchplus.png"
                    Case TypeControl.MultipleView
                        ' Uses the collection's current MultiViewType rather than reading the
                        ' view, which is right for the tab being built because callers set the
                        ' field immediately before AddAndLoad.
                        Select Case MultiViewType
                            Case MultiviewType.Map
                                iconName = "folder.png"
                            Case MultiviewType.MultipleLink
                                iconName = "group.png"
                            Case MultiviewType.RssFeedReader
                                iconName = "news.png"
                            Case MultiviewType.SearchPageMultiSeach
                                iconName = "searchplus.png"
                            Case MultiviewType.SearchPage, MultiviewType.SoloPage, MultiviewType.SoloPageCloud
                                ' Single-page types look for a cached site icon named after
                                ' MultiViewGuid with a .jpg extension in the options.Mapicons
                                ' folder; if that file is missing they fall back to link.png.
                                Dim iconFile As String = options.Mapicons & MultiViewGuid.ToString() & ".jpg"
                                If File.Exists(iconFile) Then
                                    Dim bmpSite As New BitmapImage(New Uri(iconFile, UriKind.Absolute))
                                    img.Source = bmpSite
                                    iconFound = True
                                Else
                                    iconName = "link.png"
                                End If
                        End Select
                End Select
                ' A resource icon is loaded only when no site icon was found and some name was
                ' chosen; other control types keep an empty image.
                If Not iconFound AndAlso iconName <> "" Then
                    Dim bmpIcon As New BitmapImage(New Uri("./Resources/" & iconName, UriKind.Relative))
                    img.Source = bmpIcon
                End If
        End Select

        sp.Children.Add(img)

        Dim title As New TextBlock
        ' Shows the full caption here; pageIsLoaded later replaces the text with a version cut to
        ' 25 characters.
        title.Inlines.Add(CType(ConversionLines.Convert(Tb.Caption), System.Windows.Documents.Inline))
        title.VerticalAlignment = System.Windows.VerticalAlignment.Bottom
        title.HorizontalAlignment = System.Windows.HorizontalAlignment.Left
        title.Name = "TITLE"
        sp.Children.Add(title)

        Dim spacer As New TextBlock
        spacer.Text = " "
        sp.Children.Add(spacer)

        Dim closeImg As New System.Windows.Controls.Image
        Dim closeBmp As New BitmapImage(New Uri("./Resources/Delete.png", UriKind.Relative))
        ' Storing the identifier in Tag lets CloseTab find the owning entry from the clicked image
        ' alone.
        closeImg.Tag = Tb.UniqueIdentifier
        closeImg.Source = closeBmp
        closeImg.Width = 15
        closeImg.Height = 15
        closeImg.VerticalAlignment = System.Windows.VerticalAlignment.Top
        closeImg.HorizontalAlignment = System.Windows.HorizontalAlignment.Left
        AddHandler closeImg.MouseLeftButtonDown, AddressOf CloseTab
        sp.Children.Add(closeImg)

        Return sp
    End Function

    ''' <summary>
    ''' Only multiple-view tabs can refuse. A tab is kept if the user answers No to the confirmation
    ''' dialog (shown when ConfirmationBeforeClose is set) or if its view has neverclose set. Every
    ''' other tab type may always close.
    ''' </summary>
    Public Function PosibletoCloseTab(Tb As TabItem) As Boolean
        If Tb.ControlType = TypeControl.MultipleView Then
            If Tb.MultiView.ConfirmationBeforeClose Then
                If Not NorviTia.clsMessageBox.MessageBoxYesNo("Do you realy want close this browser tab '" & Tb.Caption & "'", "Close Tab") Then
                    Return False
                End If
            End If
            If Tb.MultiView.neverclose Then
                Return False
            End If
        End If
        Return True
    End Function

    ''' <summary>
    ''' The click handler is detached only when the close succeeded; if the close was refused, the
    ''' image stays wired for another try.
    ''' </summary>
    Public Sub CloseTab(sender As Object, e As System.Windows.Input.MouseButtonEventArgs)
        Dim img As System.Windows.Controls.Image = CType(sender, System.Windows.Controls.Image)
        If CloseTabFromUnique(img.Tag) Then RemoveHandler img.MouseLeftButtonDown, AddressOf CloseTab
    End Sub

    ''' <summary>
    ''' Mirrors the AddHandler list in AddToTabControl; for tabs that are not multiple-view it does
    ''' nothing.
    ''' </summary>
    Public Function removeHandlers(tb As TabItem)
        If tb.ControlType = TypeControl.MultipleView Then
            RemoveHandler tb.MultiView.DoCloseAndGoToParent, AddressOf CloseAndGoToParent
            RemoveHandler tb.MultiView.RedirectNavigating, AddressOf ActivateOrLoad
            RemoveHandler tb.MultiView.RedirectNavigating3, AddressOf ActivateOrLoad3
            RemoveHandler tb.MultiView.DoCloseChilderen, AddressOf CloseChilderen
            RemoveHandler tb.MultiView.IconIsloaded, AddressOf IconLoaded
            RemoveHandler tb.MultiView.ClosingTabBrowser, AddressOf CloseTabBrowser
            RemoveHandler tb.MultiView.RssFeedOpen, AddressOf rssFeedOpen
            RemoveHandler tb.MultiView.PageIsLoad, AddressOf pageIsLoaded
            RemoveHandler tb.MultiView.NewTabOpenend, AddressOf NewTab
            RemoveHandler tb.MultiView.DoDatabaseOpen, AddressOf databaseOpen
            RemoveHandler tb.MultiView.DoClossAllTabsExceptThis, AddressOf ClossAllTabsExceptThis
            RemoveHandler tb.MultiView.RssFeedsFound, AddressOf FeedsFound
        End If
    End Function

    ''' <summary>
    ''' Returns False only when PosibletoCloseTab refuses. An unknown identifier returns True and
    ''' changes nothing. After closing, the entry holds a fresh, unloaded Multiview rather than
    ''' Nothing. Notabs is raised when the list is empty afterwards.
    ''' </summary>
    Public Function CloseTabFromUnique(Identifier As String) As Boolean
        Dim Tb As TabItem = GetTabItemFromUniqueIdentifier(Identifier)
        If Tb IsNot Nothing Then
            If Not PosibletoCloseTab(Tb) Then
                Return False
            End If
            Tb.MultiView.CloseMultiview()
            removeHandlers(Tb)
            Tb.MultiView = Nothing
            Tb.MultiView = New Multiview
            Tb.close()
            Me.BasicTabControl.Items.Remove(Tb.TB)
            List.Remove(Tb)
            If List.Count = 0 Then
                RaiseEvent Notabs()
            End If
        End If
        Return True
    End Function

    Public Sub RedirectNavigating(url As String)

    End Sub

    ''' <summary>
    ''' Stops if the close was refused. Otherwise ActivateOrLoad is called with an empty URL and the
    ''' parent id as identifier: it selects the tab whose Tag equals that id, and because the URL is
    ''' empty it never creates a tab when no tab matches.
    ''' </summary>
    Public Sub CloseAndGoToParent(TheCloseGuid As String, TheparentID As String)
        If Not CloseTabFromUnique(TheCloseGuid) Then
            Exit Sub
        End If
        ActivateOrLoad("", "", TheparentID, "", False)
    End Sub

    Public Sub forbidden(UniqueIdentifier As String, Word As String, Forbiddentype As EforbiddenType)

    End Sub

#Region " TreeViews & Strings "
    Private _maximized As Boolean = False
    ''' <summary>
    ''' One full-screen window instance is reused for every toggle, so its ContentC holds at most
    ''' one tab's content at a time.
    ''' </summary>
    Dim objFullScreen As New FullScreen
    Property maximized() As Boolean
        Get
            Return _maximized
        End Get
        Set(ByVal Value As Boolean)
            _maximized = Value
        End Set
    End Property
    ''' <summary>
    ''' Toggles one tab between the tab and the full-screen window by moving its content object. The
    ''' content is cleared from one holder before being set on the other, because a WPF element can
    ''' only have one parent. ShowDialog blocks until the window closes or is hidden. The call that
    ''' restores the content must pass the same tab. Any exception, such as an unknown identifier,
    ''' is swallowed before anything moves.
    ''' </summary>
    Public Sub FullScreen(UniqeIdentifier As String)
        Try
            Dim Tb As Clouds.TabItem = GetTabItemFromUniqueIdentifier(UniqeIdentifier)
            If maximized = False Then
                Dim sw As Object = Tb.TB.Content
                Tb.TB.Content = Nothing
                objFullScreen.ContentC.Content = sw
                maximized = True
                objFullScreen.ShowDialog()
            Else
                Dim sw As Object = objFullScreen.ContentC.Content
                objFullScreen.ContentC.Content = Nothing
                Tb.TB.Content = sw
                objFullScreen.Hide()
                maximized = False
            End If
        Catch ex As Exception

        End Try


    End Sub
    ''' <summary>
    ''' Finds the header TextBlock named TITLE (the unnamed spacer is also a TextBlock) and stores
    ''' the full name in Caption. Only 25 characters are displayed: a 30-character title shows its
    ''' first 25 characters plus "..." as 28 characters. An unknown identifier is ignored.
    ''' </summary>
    Public Sub pageIsLoaded(UniqeIdentifier As String, Name As String)
        Dim Tb As Clouds.TabItem = GetTabItemFromUniqueIdentifier(UniqeIdentifier)
        If Tb IsNot Nothing Then
            Dim sp As System.Windows.Controls.StackPanel = Tb.TB.Header
            sp = Tb.TB.Header
            Dim I1 As Integer
            For I1 = 0 To sp.Children.Count - 1
                Dim ch As Type
                ch = sp.Children(I1).GetType
                If ch.Name = "TextBlock" Then
                    Dim img As TextBlock = CType(sp.Children(I1), TextBlock)
                    If img.Name = "TITLE" Then
                        Name = Name
                        Tb.Caption = Name
                        If Len(Name) > 25 Then Name = Left(Name, 25) & "..."
                        img.Text = Name
                    End If
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Handles a browser new-window request. If a TabControl item's Tag equals the identifier, that
    ''' tab is selected and nothing is created. Otherwise, for a non-empty, non-special URL, a new
    ''' CtrlInternet's browser Application is handed back through e.ppDisp so the new window opens
    ''' inside it. It is then placed in a pagerUrl3 multiple-view tab that is added and selected.
    ''' Special links return before ppDisp is set.
    ''' </summary>
    Public Sub ActivateOrLoad3(e As WebBrowserNewWindow2EventArgs, Name As String, uniqueIdentifier As String, Parent As String, confirmation As Boolean, Url As String)
        For I = 0 To BasicTabControl.Items.Count - 1
            Dim Tb As System.Windows.Controls.TabItem = BasicTabControl.Items(I)

            If Tb.Tag = uniqueIdentifier Then
                Me.BasicTabControl.SelectedIndex = I
                Exit Sub
            End If
        Next
        For I = 0 To List.Count - 1
            Dim Tb As TabItem = List(I)
            If Tb.ControlType = TypeControl.WebBrowser Then

                If Tb.SearchPageRedirect Or Tb.MultipleSearchRedirect Then
                End If
                Dim ok As Boolean
                If ok Then

                    Me.BasicTabControl.SelectedIndex = I
                    Exit Sub
                End If
            End If
        Next
        If Url.ToString() <> "" Then


            If SpecialLink(Url.ToString()) = True Then
                Exit Sub
            End If

            Dim newWebBrowser As CtrlInternet = New CtrlInternet()
            e.ppDisp = newWebBrowser.Brw.Application

            newWebBrowser.LoadingEnd = True
            newWebBrowser.UrlStart = Url.ToString()
            newWebBrowser.Behavior.ConfirmationBeforeClose = confirmation
            newWebBrowser.ParentID = Parent
            Dim Tb As New TabItem
            Tb.MultiView.ViewItem3As = newWebBrowser
            Tb.ControlType = modCloudConstants.TypeControl.MultipleView

            ' The shared type and GUID must be set before AddAndLoad, which copies them into the
            ' new view and uses them for its icon.
            MultiViewType = MultiviewType.pagerUrl3
            Me.MultiViewGuid = Nothing

            Tb.MultiView.StartUrl = Url
            Tb.MultiView.parentID = Parent
            Tb.Caption = Name
            AddAndLoad(Tb)
            ' The new tab was appended last, so the last TabControl item is the one selected.
            If List.Count > 0 Then
                Me.BasicTabControl.SelectedIndex = Me.BasicTabControl.Items.Count - 1
            End If
        End If
    End Sub
    ''' <summary>
    ''' Case-insensitive prefix check against the Words.Phone, Words.Mail and Words.Speak prefixes;
    ''' URLs starting with any of them get no tab.
    ''' </summary>
    Function SpecialLink(urltext As String)
        If urltext.ToUpper.StartsWith(Words.Phone.ToUpper) Then
            Return (True)
        End If
        If urltext.ToUpper.StartsWith(Words.Mail.ToUpper) Then
            Return (True)
        End If
        If urltext.ToUpper.StartsWith(Words.Speak.ToUpper) Then
            Return (True)
        End If
        Return False
    End Function

    Event moreasOne()

    ''' <summary>
    ''' Index of the first edit tab of the given edit type, or -1 when none is open, so an existing
    ''' edit tab can be reused instead of duplicated.
    ''' </summary>
    Function getEditScreen(TypEdit As EnmEditType) As Integer

        Dim I As Integer
        For I = 0 To List.Count - 1
            Dim Tb As TabItem = List(I)
            If Tb.ControlType = TypeControl.EditControl Then
                If Tb.EditType = TypEdit Then
                    Return I
                End If


            End If
        Next
        Return -1
    End Function
    Function IsTheSameUrl(Url1 As String, Url2 As String) As Boolean

        Try

            If Url1.EndsWith("/") = False Then
                Url1 = Url1 & "/"
            End If
            If Url2.EndsWith("/") = False Then
                Url2 = Url2 & "/"
            End If
            If Url1.ToUpper = Url2.ToUpper Then
                Return True

            End If

        Catch
        End Try

    End Function

    Function getLoadIndex(url As String, typeControl As TypeControl) As Integer
        Dim I As Integer
        For I = 0 To List.Count - 1
            Dim Tb As TabItem = List(I)
            Select Case typeControl

                Case TypeControl.WebBrowser
                    If Tb.ControlType = TypeControl.WebBrowser Then

                    End If
                Case TypeControl.NewsPage
                    If Tb.ControlType = TypeControl.NewsPage Then

                    End If

            End Select

        Next
        Return -1

    End Function


    ''' <summary>
    ''' The URL "!!!" means do nothing. An open tab whose TabControl Tag equals the identifier is
    ''' selected first. Otherwise a non-empty URL creates a pagerUrl multiple-view tab with the
    ''' given parent and caption, then selects it. An empty URL with no match changes nothing. Grids
    ''' and history views raise their click events into this method.
    ''' </summary>
    Public Sub ActivateOrLoad(Url As String, Name As String, uniqueIdentifier As String, Parent As String, confirmation As Boolean)
        If Url = "!!!" Then
            Exit Sub
        End If

        For I = 0 To BasicTabControl.Items.Count - 1
            Dim Tb As System.Windows.Controls.TabItem = BasicTabControl.Items(I)

            If Tb.Tag = uniqueIdentifier Then
                Me.BasicTabControl.SelectedIndex = I
                Exit Sub
            End If
        Next
        For I = 0 To List.Count - 1
            Dim Tb As TabItem = List(I)
            If Tb.ControlType = TypeControl.WebBrowser Then

                If Tb.SearchPageRedirect Or Tb.MultipleSearchRedirect Then
                End If
                Dim ok As Boolean
                If ok Then

                    Me.BasicTabControl.SelectedIndex = I
                    Exit Sub
                End If
            End If
        Next
        If Url <> "" Then

            Dim Tb As New TabItem
            Tb.ControlType = modCloudConstants.TypeControl.MultipleView
            MultiViewType = MultiviewType.pagerUrl
            Me.MultiViewGuid = Nothing

            Tb.MultiView.StartUrl = Url
            Tb.MultiView.parentID = Parent
            Tb.Caption = Name
            AddAndLoad(Tb)
            If List.Count > 0 Then
                Me.BasicTabControl.SelectedIndex = Me.BasicTabControl.Items.Count - 1
            End If
        End If
    End Sub
    ''' <summary>
    ''' Same creation steps as ActivateOrLoad without the lookup, so a new tab is added even if a
    ''' tab for this URL or parent is already open.
    ''' </summary>
    Public Sub CreateMultiviewfromUrl(url As String, parent As String, name As String)

        Dim Tb As New TabItem
        Tb.ControlType = modCloudConstants.TypeControl.MultipleView
        MultiViewType = MultiviewType.pagerUrl
        Me.MultiViewGuid = Nothing

        Tb.MultiView.StartUrl = url
        Tb.MultiView.parentID = parent
        Tb.Caption = name
        AddAndLoad(Tb)
        If List.Count > 0 Then
            Me.BasicTabControl.SelectedIndex = Me.BasicTabControl.Items.Count - 1
        End If
    End Sub
    Public Sub ExecuteAllJobsToDo()
        Dim I As Integer
        For I = 0 To List.Count - 1
            If Item(I).ControlType = modCloudConstants.TypeControl.WebBrowser Then
            End If
        Next I
    End Sub
    ''' <summary>
    ''' Linear search that returns the first entry with this identifier, so with duplicates the
    ''' earliest wins. With no match it falls off the end and returns Nothing, which the callers
    ''' test for or catch.
    ''' </summary>
    Function GetTabItemFromUniqueIdentifier(UniqueIdentifier As String)
        Dim I As Integer
        For I = 0 To List.Count - 1
            Dim Tb As TabItem = List(I)
            If Tb.UniqueIdentifier = UniqueIdentifier Then
                Return (Tb)
            End If
        Next I
    End Function
    ''' <summary>
    ''' Runs at most one job per call. HasJobToDo is True only when some multiple-view tab needs a
    ''' refresh, and FirstToDo then points to the first such tab, whose view reloads its websites.
    ''' Callers must call again for the remaining tabs.
    ''' </summary>
    Public Sub ExecuteJobs()
        If IsLoading = False Then
            If HasJobToDo Then
                Select Case Item(FirstToDo).ControlType

                    Case modCloudConstants.TypeControl.MultipleView
                        Item(FirstToDo).MultiView.LoadWebsites()

                    Case modCloudConstants.TypeControl.WebBrowser

                    Case modCloudConstants.TypeControl.NewsPage

                End Select
            End If
        End If
    End Sub
    ''' <summary>
    ''' Appends the entry and builds its UI at the last index, so its TabControl item is also last
    ''' and the two positions match.
    ''' </summary>
    Public Sub AddAndLoad(TabItem As TabItem)
        List.Add(TabItem)

        AddToTabControl(List.Count - 1)
        RaiseEvent moreasOne()
    End Sub
    Event DoDatabaseOpen(database As String, Encription As Boolean)
    ''' <summary>
    ''' Stores the entry without any UI; Init must run later to create and attach its tab.
    ''' </summary>
    Public Sub Add(TabItem As TabItem)
        List.Add(TabItem)
        RaiseEvent moreasOne()
    End Sub

    ''' <summary>
    ''' Removes only the list entry and leaves any TabControl item in place. An out-of-range index
    ''' only writes a console message.
    ''' </summary>
    Public Sub Remove(index As Integer)
        If index > Count - 1 Or index < 0 Then
            Console.WriteLine("Can't add this item")
        Else
            List.RemoveAt(index)
        End If
    End Sub
    ''' <summary>
    ''' Casts the raw list item back to TabItem; an out-of-range index throws from the underlying
    ''' list.
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal index As Integer) As TabItem
        Get
            Return (CType(List.Item(index), TabItem))
        End Get
    End Property
#End Region
#Region "NewRssHandling"
    Event RssFeedsFound(feeds As RssFeedsFromPage)
    ''' <summary>
    ''' Passes a view's discovered feeds on to this collection's own subscribers.
    ''' </summary>
    Public Sub FeedsFound(feeds As RssFeedsFromPage)
        RaiseEvent RssFeedsFound(feeds)
    End Sub
#End Region


#Region "PageEvents"
    ''' <summary>
    ''' If the tab's view shows RSS content, the news resource replaces the given file. Otherwise
    ''' the file is used only if it exists, loaded as an absolute URI, with load errors ignored. An
    ''' unknown identifier makes the first access throw inside the Try, and the Is Nothing test then
    ''' skips the rest. Only the first header child is examined; if it is not an Image, the loop
    ''' exits unchanged.
    ''' </summary>
    Public Sub IconLoaded(unique As String, Filename As String)
        Dim ret As Boolean = False
        Dim Tb As TabItem = GetTabItemFromUniqueIdentifier(unique)
        Try
            If Tb.MultiView.RssFeedContent = True Then
                Filename = "./Resources/news.png"
                ret = True
            End If
        Catch ex As Exception

        End Try

        If Tb Is Nothing Then

        Else

            Dim sp As System.Windows.Controls.StackPanel = Tb.TB.Header
            For I1 = 0 To sp.Children.Count - 1
                Dim oType As Type
                oType = sp.Children(I1).GetType
                If oType.Name = "Image" Then
                    Dim img As System.Windows.Controls.Image = CType(sp.Children(I1), System.Windows.Controls.Image)

                    If ret Then
                        ' RelativeOrAbsolute is needed here because the news resource path is
                        ' relative.
                        Dim img3 As New BitmapImage(New Uri(Filename, UriKind.RelativeOrAbsolute))
                        img.Source = img3
                    Else
                        If File.Exists(Filename) Then
                            Try

                                Dim img2 As New BitmapImage(New Uri(Filename, UriKind.Absolute))
                                img.Source = img2

                            Catch ex As Exception

                            End Try
                        End If
                    End If
                    Exit Sub
                Else
                    Exit For
                End If
            Next

        End If
    End Sub


    ''' <summary>
    ''' The exact string "about:blanc" leaves StartUrl unset; BrowserAction passes it for a blank
    ''' new tab. Any other URL becomes the start page of a pagerUrl tab captioned "New", which is
    ''' then selected.
    ''' </summary>
    Public Sub NewTab(Unique As String, url As String)
        Dim Tb As New Clouds.TabItem
        Tb.ControlType = modCloudConstants.TypeControl.MultipleView
        MultiViewType = MultiviewType.pagerUrl
        Me.MultiViewGuid = Nothing
        If url <> "about:blanc" Then
            Tb.MultiView.StartUrl = url

        End If

        Tb.Caption = "New"
        AddAndLoad(Tb)
        If Me.List.Count > 0 Then Me.BasicTabControl.SelectedIndex = Me.BasicTabControl.Items.Count - 1
        RaiseEvent moreasOne()
    End Sub


    ''' <summary>
    ''' The close result is ignored; a refused close simply leaves the tab open.
    ''' </summary>
    Public Sub CloseTabBrowser(Unique As String)
        CloseTabFromUnique(Unique)
    End Sub

    ''' <summary>
    ''' Sets neverclose on the kept tab for the duration of clearAll, so PosibletoCloseTab refuses
    ''' it, and then restores the earlier value. Only a multiple-view tab can be shielded this way;
    ''' a kept tab of any other type is closed too. An unknown identifier throws and is swallowed
    ''' before anything closes.
    ''' </summary>
    Public Sub ClossAllTabsExceptThis(Unique As String)
        Try
            Dim Tb As Clouds.TabItem = GetTabItemFromUniqueIdentifier(Unique)
            Dim retConfirm As Boolean
            If Tb.ControlType = TypeControl.MultipleView Then
                retConfirm = Tb.MultiView.neverclose
                Tb.MultiView.neverclose = True
            End If
            clearAll(False)
            If Tb.ControlType = TypeControl.MultipleView Then
                Tb.MultiView.neverclose = retConfirm
            End If

        Catch
        End Try
    End Sub


    ''' <summary>
    ''' Creates an empty-start pagerUrl tab with the given caption and selects it.
    ''' </summary>
    Public Sub SimpleBrowserTab(Header As String)
        Dim Tb As New Clouds.TabItem
        Tb.ControlType = modCloudConstants.TypeControl.MultipleView
        MultiViewType = MultiviewType.pagerUrl
        Me.MultiViewGuid = Nothing
        Tb.MultiView.StartUrl = ""
        Tb.Caption = Header
        AddAndLoad(Tb)
        If Me.List.Count > 0 Then Me.BasicTabControl.SelectedIndex = Me.BasicTabControl.Items.Count - 1
    End Sub

#End Region
#Region "EditTabScreens"

    ''' <summary>
    ''' Puts the entry's EditScreen into the tab first, then fills EditScreen with the control for
    ''' the edit type. Most controls take the tab's Tag as UniqueIdentifier, call initCtrl, and wire
    ''' NavigateClick to ActivateOrLoad so their links open or select tabs. PageSpecial and
    ''' Maintenance_Contacts leave EditScreen empty, and unknown edit types fall back to favorites.
    ''' </summary>
    Sub SpecificEdit(Tp As EnmEditType, index As Integer)
        Me.Item(index).TB.Content = Me.Item(index).EditScreen
        Select Case Tp
            Case EnmEditType.SearchFeedsDefinition
                Dim ctr As New UserControls.GridSearchFeed
                ctr.UniqueIdentifier = Me.Item(index).TB.Tag
                ctr.initCtrl()
                Me.Item(index).EditScreen.Content = ctr
            Case EnmEditType.Translations
                Dim ctr As New UserControls.GridTranslations
                ctr.UniqueIdentifier = Me.Item(index).TB.Tag
                ctr.initCtrl()
                Me.Item(index).EditScreen.Content = ctr

            Case EnmEditType.WebSiteBuilder
                Dim ctr As New UserControls.GridWebsite
                ctr.UniqueIdentifier = Me.Item(index).TB.Tag
                AddHandler ctr.NavigateClick, AddressOf Me.ActivateOrLoad
                ctr.initCtrl()
                Me.Item(index).EditScreen.Content = ctr


            Case EnmEditType.ClickRegistrationStatistics

                Dim ctr As New UserControls.Statistics

                Me.Item(index).EditScreen.Content = ctr
            Case EnmEditType.ClickRegistration
                Dim ctr As New UserControls.GridClickRegistration

                ctr.UniqueIdentifier = Me.Item(index).TB.Tag
                ctr.initCtrl()
                Me.Item(index).EditScreen.Content = ctr

            Case EnmEditType.RssFeedBuilder
                Dim strSql As String
                ' Before the RSS feed editor opens, item rows whose RssFeedRootID no longer exists
                ' in RssFeedRoot are deleted.
                strSql = "Delete * from RssFeedItem where RssFeedRootID not in ( Select RssFeedRootID from RssFeedRoot)"
                ClsGlobal.QueryNoView(strSql, "")
                Dim ctr As New UserControls.MasterDetail_RssFeedRoot
                AddHandler ctr.NavigateClick, AddressOf Me.ActivateOrLoad
                Me.Item(index).EditScreen.Content = ctr
            Case EnmEditType.Browsers

                Dim ctr As New UserControls.GridBrowsers(ClsGlobal.buidconnectionStringAccess(options.ConnectionDatabase))
                ctr.UniqueIdentifier = Me.Item(index).TB.Tag
                AddHandler ctr.NavigateClick, AddressOf Me.ActivateOrLoad
                ctr.initCtrl()
                Me.Item(index).EditScreen.Content = ctr


            Case EnmEditType.Connections

                Dim ctr As New UserControls.GridConnections(ClsGlobal.buidconnectionStringAccess(options.ConnectionDatabase))
                ctr.UniqueIdentifier = Me.Item(index).TB.Tag
                AddHandler ctr.NavigateClick, AddressOf Me.ActivateOrLoad
                ctr.initCtrl()
                Me.Item(index).EditScreen.Content = ctr




            Case EnmEditType.Historory
                Dim ctr As New UserControls.CtrlHistory2
                ctr.load()
                Me.Item(index).EditScreen.Content = ctr

                ' HistoryClick opens or selects tabs through ActivateOrLoad, and CloseChilderen
                ' lets the history view close multiple-view tabs by parent id.
                AddHandler ctr.HistoryClick, AddressOf Me.ActivateOrLoad
                AddHandler ctr.CloseChilderen, AddressOf CloseChilderen
                ctr.UniqueIdentifier = Me.Item(index).TB.Tag
            Case EnmEditType.favorites
                Dim ctr As New UserControls.GridFavorites
                ctr.UniqueIdentifier = Me.Item(index).TB.Tag
                AddHandler ctr.NavigateClick, AddressOf Me.ActivateOrLoad
                ctr.initCtrl()
                Me.Item(index).EditScreen.Content = ctr
            Case EnmEditType.Clouds
                Dim ctr As New UserControls.GridClouds
                ctr.UniqueIdentifier = Me.Item(index).TB.Tag
                AddHandler ctr.NavigateClick, AddressOf Me.ActivateOrLoad
                ctr.initCtrl()
                Me.Item(index).EditScreen.Content = ctr
            Case EnmEditType.Map
                Dim ctr As New UserControls.GridMap
                ctr.UniqueIdentifier = Me.Item(index).TB.Tag
                AddHandler ctr.NavigateClick, AddressOf Me.ActivateOrLoad
                ctr.initCtrl()
                Me.Item(index).EditScreen.Content = ctr
            Case EnmEditType.WindowsProgram
                Dim ctr As New UserControls.GridWindowsProgram
                ctr.UniqueIdentifier = Me.Item(index).TB.Tag
                ctr.initCtrl()
                Me.Item(index).EditScreen.Content = ctr
            Case EnmEditType.PageSpecial
            Case EnmEditType.RssFeed
                Dim ctr As New UserControls.GridRssFeed
                ctr.UniqueIdentifier = Me.Item(index).TB.Tag
                AddHandler ctr.NavigateClick, AddressOf Me.ActivateOrLoad
                ctr.initCtrl()
                Me.Item(index).EditScreen.Content = ctr
            Case EnmEditType.SearchRobots
                Dim ctr As New UserControls.GridSearchRobots
                ctr.UniqueIdentifier = Me.Item(index).TB.Tag
                AddHandler ctr.NavigateClick, AddressOf Me.ActivateOrLoad
                ctr.initCtrl()
                Me.Item(index).EditScreen.Content = ctr
            Case EnmEditType.Maintenance_Contacts
            Case EnmEditType.Maintenance_Groups
                Dim ctr As New UserControls.Ctrl_MultipeLinkToLink
                Me.Item(index).EditScreen.Content = ctr
            Case EnmEditType.PsWds
                Dim PsWds As New UserControls.GridPsWds
                PsWds.initCtrl()
                ' Shows only the current user's rows and defaults UserID on new rows to that user.
                PsWds.BindDataFilter("UserID = '" & Trim(user.UserID.ToString) & "'")
                PsWds.DefaulValues.Item("UserID") = user.UserID.ToString
                Me.Item(index).EditScreen.Content = PsWds

            Case EnmEditType.GroupsSecurity
                Dim uc As New UserControls.Ctrl_GroupsSecurity
                Me.Item(index).EditScreen.Content = uc
            Case EnmEditType.Groups
                Dim ctr As New UserControls.GridGroups

                ctr.initCtrl()
                Me.Item(index).EditScreen.Content = ctr


            Case Else
                Dim ctr As New UserControls.GridFavorites
                ctr.initCtrl()
                Me.Item(index).EditScreen.Content = ctr

        End Select

    End Sub
    ''' <summary>
    ''' A tab is created only when the feed record is found. The shared type becomes RssFeedReader
    ''' and the GUID becomes the feed id before AddAndLoad, so the view receives the feed and the
    ''' header shows news.png.
    ''' </summary>
    Sub rssFeedOpen(RssFeedId As Guid)

        Dim crmRssFeed As New ClsRssFeed(ClsGlobal.ConnectionDatabase)
        If crmRssFeed.Fetch(RssFeedId) Then
            Dim Tb As New TabItem
            Tb.ControlType = modCloudConstants.TypeControl.NewsPageSolo
            Tb.Caption = crmRssFeed.Name
            Tb.ControlType = modCloudConstants.TypeControl.MultipleView

            MultiViewType = MultiviewType.RssFeedReader
            MultiViewGuid = RssFeedId
            Tb.MultiView.RsFeedConnection = ClsGlobal.ConnectionDatabase
            AddAndLoad(Tb)
            If List.Count > 0 Then
                Me.BasicTabControl.SelectedIndex = Me.BasicTabControl.Items.Count - 1
            End If
        End If
    End Sub
    ''' <summary>
    ''' Relays a view's database-open request to this collection's subscribers.
    ''' </summary>
    Sub databaseOpen(database As String, Encription As Boolean)
        RaiseEvent DoDatabaseOpen(database, Encription)

    End Sub

#End Region

    Event TabChanged(TypeTab As modCloudConstants.TypeControl, Mtype As MultiviewType)

    ''' <summary>
    ''' Last selected TabControl index, or -1 when nothing is selected; BrowserAction uses it as a
    ''' list index.
    ''' </summary>
    Public lastActivatedTab As Integer
    ''' <summary>
    ''' Uses the selected TabControl index directly as the List index and reports that entry's
    ''' control type and view type. Any failure, such as mismatched positions, is swallowed.
    ''' </summary>
    Private Sub BasicTabControl_SelectionChanged(sender As Object, e As System.Windows.Controls.SelectionChangedEventArgs) Handles BasicTabControl.SelectionChanged
        Try
            lastActivatedTab = BasicTabControl.SelectedIndex
            If lastActivatedTab <> -1 Then
                Dim Tb As TabItem = List.Item(lastActivatedTab)

                RaiseEvent TabChanged(Tb.ControlType, Tb.MultiView.MultiViewType)

            End If
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' NewTab is handled before the selection check, so it works with no tab selected. All other
    ''' actions apply to the tab at lastActivatedTab and expect the first child of the view's
    ''' GrdBasic to be a CtrlInternet. Any cast or lookup failure is swallowed by the outer Catch,
    ''' so the action then does nothing.
    ''' </summary>
    Function BrowserAction(action As BrowserFunction)
        Try


            If action = BrowserFunction.NewTab Then
                NewTab("", "about:blanc")
            Else
                If lastActivatedTab <> -1 Then
                    Dim Tb As TabItem = List.Item(lastActivatedTab)
                    Select Case action
                        Case BrowserFunction.ClossTab
                            CloseTabFromUnique(Tb.UniqueIdentifier)
                        Case BrowserFunction.Print
                            If Tb.ControlType = TypeControl.MultipleView Then
                                Dim Wb As CtrlInternet = Tb.MultiView.GrdBasic.Children(0)
                                Wb.Print()
                            End If

                        Case BrowserFunction.AddToFavorites
                            If Tb.ControlType = TypeControl.MultipleView Then
                                Dim Wb As CtrlInternet = Tb.MultiView.GrdBasic.Children(0)
                                Wb.AddToFavorites()
                            End If

                        Case BrowserFunction.Find
                            Dim Wb As CtrlInternet = Tb.MultiView.GrdBasic.Children(0)
                            Wb.search()
                        Case BrowserFunction.NewTab
                            NewTab("", "about:blanc")

                        Case BrowserFunction.PrintPreview
                            Dim Wb As CtrlInternet = Tb.MultiView.GrdBasic.Children(0)
                            Wb.PrintPreview()
                        Case BrowserFunction.Refresh
                            Dim Wb As CtrlInternet = Tb.MultiView.GrdBasic.Children(0)
                            Wb.refersh()
                        Case BrowserFunction.SaveAs
                            Dim Wb As CtrlInternet = Tb.MultiView.GrdBasic.Children(0)
                            Wb.SaveAs()
                        Case BrowserFunction.Personal
                            Dim Wb As CtrlInternet = Tb.MultiView.GrdBasic.Children(0)
                            Wb.PersonalData()
                        Case BrowserFunction.PassWord
                            Dim Wb As CtrlInternet = Tb.MultiView.GrdBasic.Children(0)
                            Wb.ShowPassWord()


                    End Select
                End If
            End If
        Catch ex As Exception

        End Try
    End Function

    ''' <summary>
    ''' Shared GUID read by AddToTabControl and HeaderTab for the next tab built. URL-based creators
    ''' reset it to the default Guid by assigning Nothing, and rssFeedOpen sets it to the feed id.
    ''' </summary>
    Friend Property MultiViewGuid As Guid
        Get

            Return (_MultiViewGuid)

        End Get
        Set(ByVal value As Guid)
            _MultiViewGuid = value
        End Set
    End Property
    ''' <summary>
    ''' Shared view type for the next tab built; each tab-creating method assigns it immediately
    ''' before AddAndLoad.
    ''' </summary>
    Friend MultiViewType As MultiviewType

End Class
