' Runs the main window's selection column and its menu actions. Seven selection lists each have a
' show routine, reached from a menu image or a Ctrl shortcut, that builds the list on first use,
' puts it in BrdNavigate and restores the column width. Each list's Close, Edit and item events
' then collapse the column, open an editor tab or open the chosen item. ActiveSearch, MenuWidth
' and the Refresh flags are the state these routines share. ColTabItems, created in Subnew, holds
' the open tabs that the splitter and connection routines work on, and the connection routines
' load a stored connection record into options and reopen the database.
Imports Interfaces
Imports Clouds.Menus
Imports DataAccess
Imports System.Windows.Input

Partial Public Class Main
    Inherits System.Windows.Window

#Region "Property declaration"

#Region "RssFeedAction"
    ''' <summary>
    ''' Names the list that last took over BrdNavigate. Each MakeViewState routine compares against
    ''' it before updating it, so it decides both the early return and whether the navigation child
    ''' must be swapped.
    ''' </summary>
    Public ActiveSearch As ActiveSearchSelectction

    ''' <summary>
    ''' Width saved by each Close handler just before it collapses ColSelection to 0, and written
    ''' back by each MakeViewState routine. For example, a column dragged to 240 pixels and then
    ''' closed reopens at 240.
    ''' </summary>
    Public MenuWidth As System.Windows.GridLength
    ''' <summary>
    ''' Created lazily by MakeViewStateRssFeedAction; because it is WithEvents, the Handles clauses
    ''' below start receiving its events once it is assigned.
    ''' </summary>
    Private WithEvents RssFeedActionSelection As ISelection


    ''' <summary>
    ''' Tab collection built in Subnew and Nothing until then, so Subnew must run before the
    ''' splitter, connection or shortcut routines use it.
    ''' </summary>
    Public WithEvents ColTabItems As TabItemsCol

    ''' <summary>
    ''' Shows the feed list in the selection column. It returns at once when that list is already
    ''' active and visible with no refresh pending. Otherwise it creates and loads the control on
    ''' first use, or reloads it only when Refresh.Refresh_RssFeed is set.
    ''' </summary>
    Public Sub MakeViewStateRssFeedAction()
        If ActiveSearch = ActiveSearchSelectction.RssFeedAction And DpSelection.Visibility = Windows.Visibility.Visible And Refresh.Refresh_RssFeed = False Then
            Return
        End If

        'when it does not exist, initialise it
        If IsNothing(RssFeedActionSelection) = True Then
            RssFeedActionSelection = New UserControls.CtrlRssFeedActionSelection()
            RssFeedActionSelection.Hidden = True
            RssFeedActionSelection.Load()
        Else
            ' The flag is cleared right after the reload, so the next call with the list still
            ' visible hits the early return instead of loading again.
            If Refresh.Refresh_RssFeed = True Then RssFeedActionSelection.Load() : Refresh.Refresh_RssFeed = False
        End If

        'Make panel visible
        DpSelection.Visibility = Windows.Visibility.Visible
        ' The dock panel and the list each carry their own visibility, and both must be Visible
        ' for the list to appear.
        RssFeedActionSelection.SetVisibility(Windows.Visibility.Visible)

        'load Navigation
        If ActiveSearch <> ActiveSearchSelectction.RssFeedAction Then
            ' ActiveSearch still holds the previous list here because it is updated only at the
            ' end. The child is therefore swapped only when another list was showing; reopening
            ' the same list after a Close keeps the child that is already in place.
            BrdNavigate.Child = RssFeedActionSelection
        End If
        ' Restores the width saved by the last Close, which undoes that handler's collapse to 0.
        ColSelection.Width = MenuWidth
        If DpSelection.Visibility = Windows.Visibility.Hidden Then DpSelection.Visibility = System.Windows.Visibility.Visible

        RssFeedActionSelection.SetFocusText()
        ' Recorded last so that every check above compared against the previous list.
        ActiveSearch = ActiveSearchSelectction.RssFeedAction
    End Sub


    ''' <summary>
    ''' Saves the current width into MenuWidth before collapsing the column to 0, so the next
    ''' MakeViewState call can restore it; the list control itself stays alive for reuse.
    ''' </summary>
    Public Sub RssFeedActionClose() Handles RssFeedActionSelection.ClickClose
        MenuWidth = ColSelection.Width
        DpSelection.Visibility = Windows.Visibility.Hidden
        RssFeedActionSelection.SetVisibility(Windows.Visibility.Hidden)
        ColSelection.Width = New System.Windows.GridLength(0)
    End Sub
    ''' <summary>
    ''' Opens an editor through AddUserControl with the feed edit type, a caption and a key string.
    ''' </summary>
    Private Sub RssFeedActionEdit() Handles RssFeedActionSelection.ClickEdit
        AddUserControl(EnmEditType.RssFeed, "News Pages", "news")
    End Sub
    ''' <summary>
    ''' When options.HidePanels is on, the column collapses as soon as an item is picked. MenuWidth
    ''' is not saved here, so the next show restores the width from the last Close instead.
    ''' </summary>
    Private Sub RssFeedActionSelect(ByVal RssFeedActionID As Guid) Handles RssFeedActionSelection.ClickItem
        If options.HidePanels = True Then
            ColSelection.Width = New System.Windows.GridLength(0)
            DpSelection.Visibility = Windows.Visibility.Hidden
            RssFeedActionSelection.SetVisibility(Windows.Visibility.Hidden)
        End If
        openRssFeedActionSelection(RssFeedActionID)
    End Sub
    ''' <summary>
    ''' Menu image that acts on mouse press; it does the same as Ctrl+S.
    ''' </summary>
    Private Sub ImgMnumnuRssFeedBuilder_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles ImgmnuRssFeedBuilder.PreviewMouseDown
        Rssfeedbuilder()
    End Sub

    ''' <summary>
    ''' Same action as Ctrl+F2.
    ''' </summary>
    Private Sub ImgMnuMnuDefaultSearch_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles ImgMnuDefaultSearch.MouseDown
        OpenDefaultSearch()
    End Sub

    ''' <summary>
    ''' Same action as Ctrl+F3.
    ''' </summary>
    Private Sub ImgMnuMnuClearAll_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles ImgMnuClearAll.MouseDown
        clearAll()
    End Sub
#End Region

#Region "SearchRobots"
    Private WithEvents SearchRobotsSelection As ISelection
    ''' <summary>
    ''' Menu entry point; the same as Ctrl+F5.
    ''' </summary>
    Public Sub ImgMakeVisibleSearchRobots()
        MakeViewStateSearchRobots()
    End Sub

    ''' <summary>
    ''' Follows the same steps as MakeViewStateRssFeedAction, keyed on
    ''' ActiveSearchSelectction.SearchRobots and Refresh.Refresh_SearchRobots.
    ''' </summary>
    Public Sub MakeViewStateSearchRobots()
        If ActiveSearch = ActiveSearchSelectction.SearchRobots And DpSelection.Visibility = Windows.Visibility.Visible And Refresh.Refresh_SearchRobots = False Then
            Return
        End If
        'when it does not exist, initialise it
        If IsNothing(SearchRobotsSelection) = True Then
            SearchRobotsSelection = New UserControls.CtrlSearchRobotsSelection()
            SearchRobotsSelection.Hidden = True
            SearchRobotsSelection.Load()
        Else
            If Refresh.Refresh_SearchRobots = True Then SearchRobotsSelection.Load() : Refresh.Refresh_SearchRobots = False
        End If

        'Make panel visible
        DpSelection.Visibility = Windows.Visibility.Visible
        SearchRobotsSelection.SetVisibility(Windows.Visibility.Visible)

        'load Navigation
        If ActiveSearch <> ActiveSearchSelectction.SearchRobots Then
            ' Swapped only when a different list was active, because ActiveSearch is updated at
            ' the end.
            BrdNavigate.Child = SearchRobotsSelection
        End If
        ColSelection.Width = MenuWidth
        If DpSelection.Visibility = Windows.Visibility.Hidden Then DpSelection.Visibility = System.Windows.Visibility.Visible

        SearchRobotsSelection.SetFocusText()
        ActiveSearch = ActiveSearchSelectction.SearchRobots
    End Sub


    ''' <summary>
    ''' Keeps the column width in MenuWidth for the next show, then collapses the column.
    ''' </summary>
    Public Sub SearchRobotsClose() Handles SearchRobotsSelection.ClickClose
        MenuWidth = ColSelection.Width
        DpSelection.Visibility = Windows.Visibility.Hidden
        SearchRobotsSelection.SetVisibility(Windows.Visibility.Hidden)
        ColSelection.Width = New System.Windows.GridLength(0)
    End Sub

    Private Sub SearchRobotsEdit() Handles SearchRobotsSelection.ClickEdit
        ' Opens the search robot editor tab through AddUserControl.
        AddUserControl(EnmEditType.SearchRobots, "Search Robot", "search")
    End Sub

    ''' <summary>
    ''' Collapses the column first when options.HidePanels is set, without saving MenuWidth, and
    ''' then opens the item.
    ''' </summary>
    Private Sub SearchRobotsSelect(ByVal SearchRobotsID As Guid) Handles SearchRobotsSelection.ClickItem
        If options.HidePanels = True Then
            ColSelection.Width = New System.Windows.GridLength(0)
            DpSelection.Visibility = Windows.Visibility.Hidden
            SearchRobotsSelection.SetVisibility(Windows.Visibility.Hidden)
        End If
        openSearchRobotsSelection(SearchRobotsID)
    End Sub
#End Region

#Region "Favorites"
    Private WithEvents FavoritesSelection As ISelection
    ''' <summary>
    ''' Menu entry point; the same as Ctrl+F8.
    ''' </summary>
    Public Sub ImgMakeVisibleFavorites()
        MakeViewStateFavorites()
    End Sub

    ''' <summary>
    ''' Follows the same steps as the other show routines, keyed on Favorites and
    ''' Refresh.Refresh_Favorites: an early return when already showing, lazy creation, a reload on
    ''' a pending refresh, and then the swap and width restore.
    ''' </summary>
    Public Sub MakeViewStateFavorites()
        If ActiveSearch = ActiveSearchSelectction.Favorites And DpSelection.Visibility = Windows.Visibility.Visible And Refresh.Refresh_Favorites = False Then
            Return
        End If

        'when it does not exist, initialise it
        If IsNothing(FavoritesSelection) = True Then
            FavoritesSelection = New UserControls.CtrlFavoritesSelection()
            FavoritesSelection.Hidden = True
            FavoritesSelection.Load()
        Else
            ' The reload is tied to the refresh flag, which is cleared in the same line.
            If Refresh.Refresh_Favorites = True Then FavoritesSelection.Load() : Refresh.Refresh_Favorites = False
        End If

        'Make panel visible
        DpSelection.Visibility = Windows.Visibility.Visible
        FavoritesSelection.SetVisibility(Windows.Visibility.Visible)

        'load Navigation
        If ActiveSearch <> ActiveSearchSelectction.Favorites Then
            BrdNavigate.Child = FavoritesSelection
        End If
        ColSelection.Width = MenuWidth
        If DpSelection.Visibility = Windows.Visibility.Hidden Then DpSelection.Visibility = System.Windows.Visibility.Visible

        FavoritesSelection.SetFocusText()
        ActiveSearch = ActiveSearchSelectction.Favorites
    End Sub

    ''' <summary>
    ''' Stores the width before zeroing it so that reopening the column restores it.
    ''' </summary>
    Public Sub FavoritesClose() Handles FavoritesSelection.ClickClose
        MenuWidth = ColSelection.Width
        DpSelection.Visibility = Windows.Visibility.Hidden
        FavoritesSelection.SetVisibility(Windows.Visibility.Hidden)
        ColSelection.Width = New System.Windows.GridLength(0)
    End Sub

    Private Sub FavoritesEdit() Handles FavoritesSelection.ClickEdit
        AddUserControl(EnmEditType.favorites, "Favorite", "link")
    End Sub

    ''' <summary>
    ''' Picking a favorite may hide the column, depending on options.HidePanels, before
    ''' openFavoritesSelection runs.
    ''' </summary>
    Private Sub FavoritesSelect(ByVal FavoritesID As Guid) Handles FavoritesSelection.ClickItem
        If options.HidePanels = True Then
            ColSelection.Width = New System.Windows.GridLength(0)
            DpSelection.Visibility = Windows.Visibility.Hidden
            FavoritesSelection.SetVisibility(Windows.Visibility.Hidden)
        End If
        openFavoritesSelection(FavoritesID)
    End Sub

#End Region

#Region "Clouds"
    Private WithEvents CloudsSelection As ISelection
    ''' <summary>
    ''' Menu entry point; the same as Ctrl+F7.
    ''' </summary>
    Public Sub ImgMakeVisibleClouds()
        MakeViewStateClouds()
    End Sub

    ''' <summary>
    ''' Show routine for the clouds list, keyed on ActiveSearchSelectction.Clouds and
    ''' Refresh.Refresh_Clouds, with the same order of steps as the other lists.
    ''' </summary>
    Public Sub MakeViewStateClouds()
        If ActiveSearch = ActiveSearchSelectction.Clouds And DpSelection.Visibility = Windows.Visibility.Visible And Refresh.Refresh_Clouds = False Then
            Return
        End If

        'when it does not exist, initialise it
        If IsNothing(CloudsSelection) = True Then
            CloudsSelection = New UserControls.CtrlCloudsSelection()
            CloudsSelection.Hidden = True
            CloudsSelection.Load()
        Else
            If Refresh.Refresh_Clouds = True Then CloudsSelection.Load() : Refresh.Refresh_Clouds = False
        End If

        'Make panel visible
        DpSelection.Visibility = Windows.Visibility.Visible
        CloudsSelection.SetVisibility(Windows.Visibility.Visible)

        'load Navigation
        If ActiveSearch <> ActiveSearchSelectction.Clouds Then
            ' The child changes only when switching from another list.
            BrdNavigate.Child = CloudsSelection
        End If
        ColSelection.Width = MenuWidth
        If DpSelection.Visibility = Windows.Visibility.Hidden Then DpSelection.Visibility = System.Windows.Visibility.Visible

        CloudsSelection.SetFocusText()
        ActiveSearch = ActiveSearchSelectction.Clouds
    End Sub


    ''' <summary>
    ''' Same close sequence: save the width, hide the panel and the list, then collapse the column.
    ''' </summary>
    Public Sub CloudsClose() Handles CloudsSelection.ClickClose
        MenuWidth = ColSelection.Width
        DpSelection.Visibility = Windows.Visibility.Hidden
        CloudsSelection.SetVisibility(Windows.Visibility.Hidden)
        ColSelection.Width = New System.Windows.GridLength(0)
    End Sub
    Private Sub CloudsEdit() Handles CloudsSelection.ClickEdit
        AddUserControl(EnmEditType.Clouds, "Clouds", "clouds")
    End Sub
    ''' <summary>
    ''' Same selection sequence, ending in openCloudsSelection.
    ''' </summary>
    Private Sub CloudsSelect(ByVal CloudsID As Guid) Handles CloudsSelection.ClickItem
        If options.HidePanels = True Then
            ColSelection.Width = New System.Windows.GridLength(0)
            DpSelection.Visibility = Windows.Visibility.Hidden
            CloudsSelection.SetVisibility(Windows.Visibility.Hidden)
        End If
        openCloudsSelection(CloudsID)
    End Sub
#End Region

#Region "Multiplelinks"
    Private WithEvents MultipleLinkSelection As ISelection
    ''' <summary>
    ''' Menu entry point; the same as Ctrl+F9.
    ''' </summary>
    Public Sub ImgMakeVisibleMultipleLink()
        MakeViewStateMultipleLink()
    End Sub

    ''' <summary>
    ''' Show routine for the favorite group list, keyed on MultipleLink and
    ''' Refresh.Refresh_MultipleLink.
    ''' </summary>
    Public Sub MakeViewStateMultipleLink()
        If ActiveSearch = ActiveSearchSelectction.MultipleLink And DpSelection.Visibility = Windows.Visibility.Visible And Refresh.Refresh_MultipleLink = False Then
            Return
        End If

        'when it does not exist, initialise it
        If IsNothing(MultipleLinkSelection) = True Then
            ' On first creation the list is loaded at once, so the refresh flag only matters for
            ' later calls.
            MultipleLinkSelection = New UserControls.CtrlMultipleLinkSelection()
            MultipleLinkSelection.Load()
        Else
            If Refresh.Refresh_MultipleLink = True Then MultipleLinkSelection.Load() : Refresh.Refresh_MultipleLink = False
        End If

        'Make panel visible
        DpSelection.Visibility = Windows.Visibility.Visible
        MultipleLinkSelection.SetVisibility(Windows.Visibility.Visible)

        'load Navigation
        If ActiveSearch <> ActiveSearchSelectction.MultipleLink Then
            BrdNavigate.Child = MultipleLinkSelection
        End If
        ColSelection.Width = MenuWidth
        If DpSelection.Visibility = Windows.Visibility.Hidden Then DpSelection.Visibility = System.Windows.Visibility.Visible

        MultipleLinkSelection.SetFocusText()
        ActiveSearch = ActiveSearchSelectction.MultipleLink
    End Sub


    ''' <summary>
    ''' Width saved before the collapse, as in the other Close handlers.
    ''' </summary>
    Public Sub MultipleLinkClose() Handles MultipleLinkSelection.ClickClose
        MenuWidth = ColSelection.Width
        DpSelection.Visibility = Windows.Visibility.Hidden
        MultipleLinkSelection.SetVisibility(Windows.Visibility.Hidden)
        ColSelection.Width = New System.Windows.GridLength(0)

    End Sub

    ''' <summary>
    ''' Editing this list opens the favorite group maintenance editor.
    ''' </summary>
    Private Sub MultipleLinkEdit() Handles MultipleLinkSelection.ClickEdit
        AddUserControl(EnmEditType.Maintenance_Groups, "Favorite Group", "group")
    End Sub

    ''' <summary>
    ''' Hides the column when options.HidePanels is set, then opens the group with False as its
    ''' second argument.
    ''' </summary>
    Private Sub MultipleLinkSelect(ByVal MultipleLinkID As Guid) Handles MultipleLinkSelection.ClickItem
        If options.HidePanels = True Then
            ColSelection.Width = New System.Windows.GridLength(0)
            DpSelection.Visibility = Windows.Visibility.Hidden
            MultipleLinkSelection.SetVisibility(Windows.Visibility.Hidden)
        End If

        openMultipleLinkSelection(MultipleLinkID, False)
    End Sub
#End Region

#Region "Maps"
    Private WithEvents MapSelection As ISelection
    ''' <summary>
    ''' Menu entry point; the same as Ctrl+F11.
    ''' </summary>
    Public Sub ImgMakeVisibleMap()
        MakeViewStateMap()
    End Sub
    ''' <summary>
    ''' Show routine for the map list, keyed on ActiveSearchSelectction.Map and Refresh.Refresh_Map.
    ''' </summary>
    Public Sub MakeViewStateMap()

        If ActiveSearch = ActiveSearchSelectction.Map And DpSelection.Visibility = Windows.Visibility.Visible And Refresh.Refresh_Map = False Then
            Return
        End If

        'when it does not exist, initialise it
        If IsNothing(MapSelection) = True Then
            MapSelection = New UserControls.CtrlMapSelection()
            MapSelection.Hidden = True
            MapSelection.Load()
        Else
            If Refresh.Refresh_Map = True Then MapSelection.Load() : Refresh.Refresh_Map = False
        End If

        'Make panel visible
        DpSelection.Visibility = Windows.Visibility.Visible
        MapSelection.SetVisibility(Windows.Visibility.Visible)

        'load Navigation
        If ActiveSearch <> ActiveSearchSelectction.Map Then
            ' Swap only on a change of list.
            BrdNavigate.Child = MapSelection
        End If
        ColSelection.Width = MenuWidth
        If DpSelection.Visibility = Windows.Visibility.Hidden Then DpSelection.Visibility = System.Windows.Visibility.Visible

        MapSelection.SetFocusText()
        ActiveSearch = ActiveSearchSelectction.Map
    End Sub
    ''' <summary>
    ''' Saves the width and collapses the column.
    ''' </summary>
    Public Sub MapClose() Handles MapSelection.ClickClose
        MenuWidth = ColSelection.Width
        DpSelection.Visibility = Windows.Visibility.Hidden
        MapSelection.SetVisibility(Windows.Visibility.Hidden)
        ColSelection.Width = New System.Windows.GridLength(0)
    End Sub

    Private Sub MapEdit() Handles MapSelection.ClickEdit
        AddUserControl(EnmEditType.Map, "Map", "folder")
    End Sub
    ''' <summary>
    ''' Hides the column when options.HidePanels is set, then opens the chosen map.
    ''' </summary>
    Private Sub MapSelect(ByVal MapID As Guid) Handles MapSelection.ClickItem
        If options.HidePanels = True Then
            ColSelection.Width = New System.Windows.GridLength(0)
            DpSelection.Visibility = Windows.Visibility.Hidden
            MapSelection.SetVisibility(Windows.Visibility.Hidden)
        End If
        openMapSelection(MapID)
    End Sub
#End Region

#Region "WindowsProgram"
    Private WithEvents WindowsProgramSelection As ISelection
    ''' <summary>
    ''' Menu entry point; the same as Ctrl+F12.
    ''' </summary>
    Public Sub ImgMakeVisibleWindowsProgram()
        MakeViewStateWindowsProgram()
    End Sub

    ''' <summary>
    ''' Show routine for the program list, keyed on WindowsProgram and
    ''' Refresh.Refresh_WindowsProgram.
    ''' </summary>
    Public Sub MakeViewStateWindowsProgram()
        If ActiveSearch = ActiveSearchSelectction.WindowsProgram And DpSelection.Visibility = Windows.Visibility.Visible And Refresh.Refresh_WindowsProgram = False Then
            Return
        End If

        'when it does not exist, initialise it
        If IsNothing(WindowsProgramSelection) = True Then
            WindowsProgramSelection = New UserControls.CtrlWindowsProgramSelection()
            WindowsProgramSelection.Hidden = True
            WindowsProgramSelection.Load()
        Else
            If Refresh.Refresh_WindowsProgram = True Then WindowsProgramSelection.Load() : Refresh.Refresh_WindowsProgram = False
        End If

        'Make panel visible
        DpSelection.Visibility = Windows.Visibility.Visible
        WindowsProgramSelection.SetVisibility(Windows.Visibility.Visible)

        'load Navigation
        If ActiveSearch <> ActiveSearchSelectction.WindowsProgram Then
            ' Swapped only when a different list was active before.
            BrdNavigate.Child = WindowsProgramSelection
        End If
        ColSelection.Width = MenuWidth
        If DpSelection.Visibility = Windows.Visibility.Hidden Then DpSelection.Visibility = System.Windows.Visibility.Visible

        WindowsProgramSelection.SetFocusText()
        ActiveSearch = ActiveSearchSelectction.WindowsProgram
    End Sub

    ''' <summary>
    ''' Saves the width and collapses the column.
    ''' </summary>
    Public Sub WindowsProgramClose() Handles WindowsProgramSelection.ClickClose
        MenuWidth = ColSelection.Width
        DpSelection.Visibility = Windows.Visibility.Hidden
        WindowsProgramSelection.SetVisibility(Windows.Visibility.Hidden)
        ColSelection.Width = New System.Windows.GridLength(0)
    End Sub

    Private Sub WindowsProgramEdit() Handles WindowsProgramSelection.ClickEdit
        AddUserControl(EnmEditType.WindowsProgram, "Program", "window")
    End Sub

    ''' <summary>
    ''' Hides the column when options.HidePanels is set, then opens the program.
    ''' </summary>
    Private Sub WindowsProgramSelect(ByVal WindowsProgramID As Guid) Handles WindowsProgramSelection.ClickItem
        If options.HidePanels = True Then
            ColSelection.Width = New System.Windows.GridLength(0)
            DpSelection.Visibility = Windows.Visibility.Hidden
            WindowsProgramSelection.SetVisibility(Windows.Visibility.Hidden)
        End If
        openWindowsProgramSelection(WindowsProgramID)
    End Sub
#End Region

    ''' <summary>
    ''' Menu images for Ctrl+H, Ctrl+F4 and Ctrl+X.
    ''' </summary>
    Private Sub ImgMnumnuHistory_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles ImgmnuHistory.PreviewMouseDown
        History()
    End Sub
    Private Sub ImgMnumnuOverview_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles ImgmnuOverview.PreviewMouseDown
        overview()
    End Sub
    Private Sub ImgMnumnuClose_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles ImgmnuClose.MouseDown
        closeApp()
    End Sub
    ''' <summary>
    ''' Ctrl shortcuts. Because Modifiers is compared with =, only Ctrl on its own matches, so
    ''' Ctrl+Shift+N does nothing here. Each test checks a different key, so at most one branch
    ''' runs; for example, Ctrl+F7 shows the clouds list. e.Handled is never set, so the key still
    ''' reaches the focused control.
    ''' </summary>
    Private Sub Main_PreviewKeyDown(ByVal sender As Object, ByVal e As System.Windows.Input.KeyEventArgs) Handles Me.PreviewKeyDown
        If (e.KeyboardDevice.Modifiers = ModifierKeys.Control) Then
            If (e.Key = Key.N) Then
                MakeViewStateRssFeedAction()
            End If
            If (e.Key = Key.S) Then
                Rssfeedbuilder()
            End If
            If (e.Key = Key.F2) Then
                OpenDefaultSearch()
            End If
            If (e.Key = Key.F3) Then
                clearAll()
            End If
            If (e.Key = Key.F5) Then
                MakeViewStateSearchRobots()
            End If
            If (e.Key = Key.F8) Then
                MakeViewStateFavorites()
            End If
            If (e.Key = Key.F7) Then
                MakeViewStateClouds()
            End If
            If (e.Key = Key.F9) Then
                MakeViewStateMultipleLink()
            End If
            If (e.Key = Key.F11) Then
                MakeViewStateMap()
            End If
            If (e.Key = Key.F12) Then
                MakeViewStateWindowsProgram()
            End If
            If (e.Key = Key.H) Then
                History()
            End If
            If (e.Key = Key.F4) Then
                overview()
            End If
            If (e.Key = Key.X) Then
                closeApp()
            End If
        End If
    End Sub
    ''' <summary>
    ''' Passes a single feed address picked in the feed list on to NavigateToURlRssFeed.
    ''' </summary>
    Private Sub RssFeedSelectUrl(ByVal Url As String) Handles RssFeedActionSelection.ClickItemUrl
        NavigateToURlRssFeed(Url)
    End Sub
    ''' <summary>
    ''' Passes a list of feed addresses on to NavigateToURlRssFeedList.
    ''' </summary>
    Private Sub RssFeedSelectUrlList(ByVal Url As List(Of String)) Handles RssFeedActionSelection.ClickItemListUrl
        NavigateToURlRssFeedList(Url)
    End Sub
#End Region

#Region "Close"
    ''' <summary>
    ''' closeApplication decides whether the app may close. On True, End stops the process at once;
    ''' on False the call does nothing.
    ''' </summary>
    Public Sub closeApp()
        If (closeApplication()) Then
            End
        End If
    End Sub
    ''' <summary>
    ''' The same check guards the window's own close. True ends the process with End, and False sets
    ''' e.Cancel so the window stays open.
    ''' </summary>
    Private Sub Main_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        If (closeApplication()) Then
            End
        Else
            e.Cancel = True
        End If
    End Sub
    Private Sub Main_Unloaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Unloaded

    End Sub

#End Region

#Region "Help"
    Private Sub hpNorvoTia_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles hpNorvoTia.Click
        AddToTabUrl("HTTP://WWW.VENDOR.EXAMPLE", "")
    End Sub

    Private Sub Image_MouseLeftButtonDown(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)

    End Sub

    Private Sub ImgScroll_MouseLeftButtonDown(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)
        overview()
    End Sub

#End Region

#Region "grid resize"

    Private Sub StackPnl_SizeChanged(ByVal sender As Object, ByVal e As System.Windows.SizeChangedEventArgs) Handles StackPnl.SizeChanged

    End Sub

    Private Sub GrdSplitter_DragStarted(ByVal sender As Object, ByVal e As System.Windows.Controls.Primitives.DragStartedEventArgs) Handles GrdSplitter.DragStarted
        'Set all multiview views to resizing modus
        Try
            ' Marks each open multiple view tab as resizing while the splitter is being dragged;
            ' other tab types are left alone.
            For index As Integer = 0 To ColTabItems.Count - 1
                If ColTabItems.Item(index).ControlType = TypeControl.MultipleView Then
                    ColTabItems.Item(index).MultiView.ResizeBusy = True
                End If
            Next
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Clears the resizing mark on each multiple view tab and calls resizeing, so each one lays
    ''' itself out for the final splitter position.
    ''' </summary>
    Public Sub unsetBusyResize()
        'Take all multiview views out of resizing modus
        Try
            For index As Integer = 0 To ColTabItems.Count - 1
                If ColTabItems.Item(index).ControlType = TypeControl.MultipleView Then
                    ColTabItems.Item(index).MultiView.ResizeBusy = False
                    ColTabItems.Item(index).MultiView.resizeing()
                End If
            Next
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Ends the resizing state started in GrdSplitter_DragStarted.
    ''' </summary>
    Private Sub GrdSplitter_DragCompleted(ByVal sender As Object, ByVal e As System.Windows.Controls.Primitives.DragCompletedEventArgs) Handles GrdSplitter.DragCompleted
        unsetBusyResize()
    End Sub
    Private Sub GrdSplitter_PreviewMouseLeftButtonUp(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles GrdSplitter.PreviewMouseLeftButtonUp

    End Sub

#End Region

#Region "DoRegistriation"
    ''' <summary>
    ''' Address that hpHelp opens in a tab captioned Help.
    ''' </summary>
    Private urlHelp As String

    Private Sub hpHelp_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles hpHelp.Click
        AddToTabUrl(urlHelp, "Help")
    End Sub

    ''' <summary>
    ''' Passes ShowScreen on to RegistrationAlbatross.
    ''' </summary>
    Public Sub DoRegistriation(ByVal ShowScreen As Boolean)
        RegistrationAlbatross(ShowScreen)
    End Sub
#End Region

#Region "subnew"
    ''' <summary>
    ''' Readies the window after its creation: the pages open in TblBasic, the tiles (stpBox) show
    ''' while none is open, the fields of the older menu bar name the tabs that took their place,
    ''' and the timer loads the pages that wait.
    ''' </summary>
    Public Sub Subnew()
        ' Must run before any routine here touches ColTabItems; the tab control TblBasic becomes
        ' the collection's host.
        ColTabItems = New TabItemsCol
        ColTabItems.BasicTabControl = TblBasic
        stpBox = ScreenControls
        ImgMnuSearchPage = ImgMnuSearchRobots
        ImgMnuFavorite = ImgMnuFavorites
        ImgMnuFavoriteGroup = ImgMnuMultipleLink
        ImgMnuMap = ImgMnuMaps
        ImgmnuProgram = ImgMnuWindowsProgram
        ' The timer fires Tmr_Elapsed every second once started; Subnew creates it but does not
        ' start it.
        Tmr = New System.Windows.Threading.DispatcherTimer
        Tmr.Interval = TimeSpan.FromSeconds(1)
        AddHandler Tmr.Tick, AddressOf Tmr_Elapsed
        ' The tile panel and the history control both send their clicks to
        ' ColTabItems.ActivateOrLoad, so both go through the same tab logic.
        AddHandler ScreenControls.NavigateClick, AddressOf ColTabItems.ActivateOrLoad
        AddHandler CtrlNavHistory.HistoryClick, AddressOf ColTabItems.ActivateOrLoad
    End Sub

    ''' <summary>Whether the menus File and Search show.</summary>
    Public Shared ReadOnly CheckMainVisibility As System.Windows.Visibility = System.Windows.Visibility.Visible
    ''' <summary>Whether the item Export PDF shows.</summary>
    Public Shared ReadOnly CheckEditDefault As System.Windows.Visibility = System.Windows.Visibility.Visible

    ''' <summary>options.MainSettings, for the window's language binding.</summary>
    Public Shared ReadOnly Property MainSettings As MainSettings
        Get
            Return options.MainSettings
        End Get
    End Property
#End Region

#Region "Translations"
    ''' <summary>
    ''' This and the editors below open only when HasUserRights returns True; otherwise the call
    ''' does nothing.
    ''' </summary>
    Public Sub Translations()
        If HasUserRights() Then
            AddUserControl(EnmEditType.Translations, "Translation", "translations")
        End If
    End Sub
#End Region

#Region "Website Builder"
    Public Sub WebsiteBuilder()
        If HasUserRights() Then
            AddUserControl(EnmEditType.WebSiteBuilder, "Website Builder", "HTMLDocument")
        End If
    End Sub
#End Region

#Region "Click Registration"
    ''' <summary>
    ''' Opens the click statistics editor for users with rights.
    ''' </summary>
    Public Sub ClickRegistrationStatistics()
        If HasUserRights() Then
            AddUserControl(EnmEditType.ClickRegistrationStatistics, "Click Registration Statistics", "clicksstat")
        End If
    End Sub


    ''' <summary>
    ''' Opens the click registration editor for users with rights.
    ''' </summary>
    Public Sub ClickRegistration()
        If HasUserRights() Then
            AddUserControl(EnmEditType.ClickRegistration, "Click Registration", "clicks")
        End If
    End Sub
#End Region

#Region "Connection"
    ''' <summary>
    ''' Opens the default stored connection in the current session. clearAll(True) must return True
    ''' first; if it does not, nothing else happens.
    ''' </summary>
    Public Sub DefaulConnection()
        If (ColTabItems.clearAll(True)) Then
            Dim Connections As Crm.ClsConnections
            Connections = New Crm.ClsConnections((Crm.ClsGlobal.ConnectionDatabase))
            Dim conid As Guid
            conid = Connections.GetDefaultID()
            ' GetDefaultID gives Guid.Empty when the list has no default, and the user is then
            ' told so in a message box.
            If (conid <> Guid.Empty) Then
                openconnection(conid)
            Else
                NorviTia.clsMessageBox.MessageBoxOK("No default connection defined in connection list", _
                                                      "No default connection defined", Me)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Loads the record conid from the connection list into options and reopens the database with
    ''' setDatabase. A failed Fetch leaves options and the open database unchanged. Callers in this
    ''' window ignore the result.
    ''' </summary>
    Public Function openconnection(ByVal conid As Guid) As Object
        Dim objconnection As Crm.ClsConnections
        objconnection = New Crm.ClsConnections()
        ' The connection list is read from the Access file named by options.ConnectionDatabase,
        ' the same source SelectConnection uses.
        objconnection.ConnectionStringDatabase = (Crm.ClsGlobal.buidconnectionStringAccess(options.ConnectionDatabase))
        If (objconnection.Fetch(conid)) Then
            ' The first non-empty source wins: AccesDatabase, then ConnectionString, then the
            ' Encryption field. For example, a record with no Access path but a connection string
            ' sets Database to that string with Encryption False.
            If (objconnection.AccesDatabase <> "") Then
                options.Database = objconnection.AccesDatabase
                options.Encryption = False
            Else
                If (objconnection.ConnectionString <> "") Then
                    options.Database = objconnection.ConnectionString
                    options.Encryption = False
                Else
                    ' Only this last branch sets options.Encryption to True, so setDatabase gets
                    ' the Encryption field rather than a plain path or connection string.
                    options.Database = objconnection.Encryption
                    options.Encryption = True
                End If
            End If
            setDatabase(False, "")
        End If
    End Function

    ''' <summary>
    ''' Lets the user pick a stored connection in a modal dialog owned by this window. Yes opens it
    ''' here once all tabs are cleared, and nothing opens if clearing fails. No passes the ID to
    ''' startnewsession, and leaving the dialog without ReturnOk does nothing.
    ''' </summary>
    Public Sub SelectConnection()
        Dim CtrConnectionSelect As UserControls.ScrConnectionsSelection
        CtrConnectionSelect = New UserControls.ScrConnectionsSelection((Crm.ClsGlobal.buidconnectionStringAccess(options.ConnectionDatabase)))
        CtrConnectionSelect.setEditInvisible()
        CtrConnectionSelect.LoadAlfabet()
        CtrConnectionSelect.Owner = Windows.Window.GetWindow(Me)
        CtrConnectionSelect.ShowDialog()
        If (CtrConnectionSelect.ReturnOk) Then
            If (NorviTia.clsMessageBox.MessageBoxYesNo("Do you want to open the database in the current session? ", "Start Database")) Then
                If (ColTabItems.clearAll(True)) Then
                    openconnection(CtrConnectionSelect.ConnectionID)
                End If
            Else
                startnewsession(CtrConnectionSelect.ConnectionID)
            End If
        End If
    End Sub
#End Region

End Class
