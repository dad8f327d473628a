Imports System.Web
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Forms
Imports System.Data.OleDb
Imports Clouds.Global
Imports CAR = Clouds.LorsaVex.Languages.Translate

Partial Public Class Main
    Inherits System.Windows.Window

    ''' <summary>
    ''' Routes the main window's user input to routines of the Main class. Each menu icon press,
    ''' menu item click, image menu click and hyperlink click forwards straight to one routine, and
    ''' the handler itself does no work of its own. Several routines are reachable from two entry
    ''' points, a top menu item and an image menu handler, so changing one routine changes both
    ''' paths. The few handlers with their own logic set the shared ScreenControls.TileSize or keep
    ''' the navigation border's height matched to the selection panel. hpApTools is declared
    ''' WithEvents so that the Handles clause on hpApTools_Click can bind to it, and assigning a new
    ''' Hyperlink to the field moves that handler to the new object.
    ''' </summary>
    Friend WithEvents hpApTools As System.Windows.Documents.Hyperlink

#Region " Show MEnus Mainform "
    ''' <summary>
    ''' PreviewMouseDown fires when any mouse button is pressed, before it is released (a tab keeps
    ''' the plain MouseDown for itself). A right or middle click on a menu icon therefore opens its
    ''' section too. Each icon handler only forwards to its
    ''' ImgMakeVisible routine and ignores sender and e, so the behaviour lives in that routine.
    ''' </summary>
    Private Sub ImgMnu_NewsPages_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles ImgMnu_NewsPages.PreviewMouseDown
        ' e.Handled is left False, so after the RSS feed section is shown, the press still tunnels
        ' down to the image and then bubbles as a normal MouseDown through its ancestors.
        ImgMakeVisibleRssFeedAction()
    End Sub
    Private Sub ImgMnuSearchPage_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles ImgMnuSearchPage.PreviewMouseDown
        ' Like every icon handler in this region, it relies on its Handles clause, so renaming the
        ' image in the markup without updating that clause stops the section opening.
        ImgMakeVisibleSearchRobots()
    End Sub
    Private Sub ImgMnuFavorite_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles ImgMnuFavorite.PreviewMouseDown
        ImgMakeVisibleFavorites()
    End Sub
    Private Sub ImgMnuClouds_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles ImgMnuClouds.PreviewMouseDown
        ImgMakeVisibleClouds()
    End Sub
    Private Sub ImgMnuFavoriteGroup_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles ImgMnuFavoriteGroup.PreviewMouseDown
        ImgMakeVisibleMultipleLink()
    End Sub
    Private Sub ImgMnuMap_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles ImgMnuMap.PreviewMouseDown
        ImgMakeVisibleMap()
    End Sub
    Private Sub ImgmnuProgram_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles ImgmnuProgram.PreviewMouseDown
        ImgMakeVisibleWindowsProgram()
    End Sub
#End Region

#Region " Show Browse List "
    ''' <summary>
    ''' Each menu handler forwards to a routine of the same purpose and ignores sender and e.
    ''' MenuItem.Click is raised for keyboard activation as well as mouse clicks, so these routines
    ''' run either way.
    ''' </summary>
    Private Sub MnuSelectconnection_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles MnuSelectconnection.Click
        ' SelectConnection is also reached from ImgmnuSelectConnection_Click, so the menu item and
        ' the image menu share one behaviour.
        SelectConnection()
    End Sub
    Private Sub MnuDefaulConnection_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles MnuDefaulConnection.Click
        ' The same DefaulConnection routine runs for ImgmnuLoadDefaultServer_Click, so both
        ' entries load the default connection identically.
        DefaulConnection()
    End Sub
    Private Sub MnuMaintenanceConnection_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles MnuMaintenanceConnection.Click
        ' MaintenanceConnection is shared with ImgMnumnuConnectionsEdit_Click.
        MaintenanceConnection()
    End Sub
    Private Sub MnuOpendatabaseAlbatross_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles MnuOpendatabaseAlbatross.Click
        OpendatabaseAlbatross()
    End Sub
    Private Sub MnuNewDataBase_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles MnuNewDataBase.Click
        ' newdatabase is shared with ImgmnuCreateConnection_Click, so creating a database and
        ' creating a connection from the image menu run the same code.
        newdatabase()
    End Sub
    Private Sub MnuOpenDefaultGroup_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles MnuOpenDefaultGroup.Click
        OpenDefaultGroup()
    End Sub
    Private Sub MnuClearAll_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles MnuClearAll.Click
        clearAll()
    End Sub
    Private Sub MnuOverview_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles MnuOverview.Click
        overview()
    End Sub
    Private Sub MnuBrowerNewTab_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles MnuBrowerNewTab.Click
        BrowerNewTab()
    End Sub
    Private Sub MnuBrowerCloseTab_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles MnuBrowerCloseTab.Click
        BrowerCloseTab()
    End Sub
    ''' <summary>
    ''' Closing runs through closeApp rather than closing the window directly here, so whatever
    ''' closeApp does is the only close path for this menu item.
    ''' </summary>
    Private Sub MnuCloseApp_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles MnuCloseApp.Click
        closeApp()
    End Sub
    Private Sub MnuBrowserPrint_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles MnuBrowserPrint.Click
        ' The same BrowserPrint routine also serves the PDF export image menu handler, so any
        ' change to printing affects that export entry too.
        BrowserPrint()
    End Sub
    Private Sub MnuBrowserPrintPreview_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles MnuBrowserPrintPreview.Click
        BrowserPrintPreview()
    End Sub
    Private Sub MnuBrowserSaveAs_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles MnuBrowserSaveAs.Click
        BrowserSaveAs()
    End Sub
    Private Sub MnuBrowserFind_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles MnuBrowserFind.Click
        BrowserFind()
    End Sub
    Private Sub MnuBrowserRefresh_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles MnuBrowserRefresh.Click
        BrowserRefresh()
    End Sub
    Private Sub MnuBrowserAddToFavorites_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles MnuBrowserAddToFavorites.Click
        BrowserAddToFavorites()
    End Sub
    Private Sub MnuBrowserPassWord_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles MnuBrowserPassWord.Click
        BrowserPassWord()
    End Sub
    Private Sub MnuBrowserPersonal_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles MnuBrowserPersonal.Click
        BrowserPersonal()
    End Sub
    Private Sub MnuLogonUser_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles MnuLogonUser.Click
        LogonUser()
    End Sub
    Private Sub MnuAdministrationUsers_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles MnuAdministrationUsers.Click
        AdministrationUsers()
    End Sub
    Private Sub MnuopenPassWordScreen_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles MnuopenPassWordScreen.Click
        openPassWordScreen()
    End Sub
    Private Sub MnuMaintenanceCategories_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles MnuMaintenanceCategories.Click
        MaintenanceCategories()
    End Sub
    Private Sub MnuShowBrowserList_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles MnuShowBrowserList.Click
        ShowBrowserList()
    End Sub
    Private Sub MnuTranslations_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles MnuTranslations.Click
        Translations()
    End Sub
    Private Sub MnuWebsiteBuilder_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles MnuWebsiteBuilder.Click
        WebsiteBuilder()
    End Sub
    Private Sub MnuMaintenanceSearchFeed_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles MnuMaintenanceSearchFeed.Click
        MaintenanceSearchFeed()
    End Sub
    Private Sub MnuRssFeedsMaintenance_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles MnuRssFeedsMaintenance.Click
        RssFeedsMaintenance()
    End Sub
    Private Sub MnuShowRssFeedBuilder_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles MnuShowRssFeedBuilder.Click
        ShowRssFeedBuilder()
    End Sub
    Private Sub MnuClickRegistration_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles MnuClickRegistration.Click
        ClickRegistration()
    End Sub
    Private Sub MnuClickRegistrationStatistics_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles MnuClickRegistrationStatistics.Click
        ClickRegistrationStatistics()
    End Sub
    Private Sub MnuDeleteHistoryRssfeeds_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles MnuDeleteHistoryRssfeeds.Click
        ' The routine name differs in case from the menu item's, which Visual Basic ignores
        ' because identifiers are case-insensitive.
        DeleteHistoryRssFeeds()
    End Sub
    Private Sub MnuUSBStickVersion_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles MnuUSBStickVersion.Click
        USBStickVersion()
    End Sub
    Private Sub MnuLoadfavorites_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles MnuLoadfavorites.Click
        Loadfavorites()
    End Sub
    Private Sub MnuRegistration_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles MnuRegistration.Click
        registration()
    End Sub
    Private Sub MnuInternetOptions_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles MnuInternetOptions.Click
        InternetOptions()
    End Sub
    Private Sub MnuPrivacyReport_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles MnuPrivacyReport.Click
        PrivacyReport()
    End Sub
#End Region

#Region " Menus of the window "
    ''' <summary>
    ''' This handler and the ones after it in this region carry no Handles clause, so each runs only
    ''' where the window's markup or code names it as a Click handler. Here, PDF export goes through
    ''' BrowserPrint, the same routine the Print menu item uses.
    ''' </summary>
    Private Sub ImgMnuPdfexport_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        BrowserPrint()
    End Sub
    Private Sub ImgMnumnuServerExport_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        ' No Handles-wired menu item in this class leads to ExportDatabase, so this handler is its
        ' entry point here.
        ExportDatabase()
    End Sub
    Private Sub ImgMnumnuServerImport_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        ' Importing from XML is likewise reached through this image menu handler rather than a
        ' Handles-wired menu item.
        ImportXMLFile()
    End Sub
    Private Sub ImgmnuDayServer_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        ' DayDatabase is entered through this handler, with sender and e ignored like the others.
        DayDatabase()
    End Sub
    Private Sub ImgmnuCompactserver_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        ' CompactDatabase has this handler as its entry in this class.
        CompactDatabase()
    End Sub
    Private Sub ImgmnuCreateConnection_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        ' Image menu counterpart of MnuNewDataBase_Click, running the same newdatabase routine.
        newdatabase()
    End Sub
    Private Sub ImgMnumnuConnectionsEdit_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        ' Image menu counterpart of MnuMaintenanceConnection_Click.
        MaintenanceConnection()
    End Sub
    Private Sub ImgmnuLoadDefaultServer_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        ' Image menu counterpart of MnuDefaulConnection_Click.
        DefaulConnection()
    End Sub
    Private Sub ImgmnuSelectConnection_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        ' Image menu counterpart of MnuSelectconnection_Click.
        SelectConnection()
    End Sub
    Private Sub ImgmnuAbout_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        ' AboutAP has no top menu item in this class. This image handler is how it is opened here.
        AboutAP()
    End Sub
    Private Sub ImgMnumnuSettings_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        ' Settings is likewise opened only through this image handler within this class.
        Settings()
    End Sub
    Private Sub hpApTools_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles hpApTools.Click
        ' sender and e are passed on unchanged, so hpNorvoTia_Click sees the hpApTools hyperlink
        ' as its sender and works on the same event data. If e.Handled is set there, it is set for
        ' this click as well.
        hpNorvoTia_Click(sender, e)
    End Sub
    ''' <summary>
    ''' The size of the tiles that show while no page is open.
    ''' </summary>
    Private Sub mnuTabDisplaySmall_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        ' ScreenControls.TileSize is shared state. Each of the three tile handlers overwrites it,
        ' so the last one clicked wins, with no check of the previous value.
        ScreenControls.TileSize = ScrNewTile.TileSizes.Small
    End Sub
    Private Sub mnuTabDisplayBig_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        ' The menu item named Big maps to TileSizes.Default, not Large. The LargeTitle item is the
        ' one that selects Large.
        ScreenControls.TileSize = ScrNewTile.TileSizes.Default
    End Sub
    Private Sub mnuTabDisplayLargeTitle_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        ' Selecting Large here after Small earlier simply replaces the value. No handler restores
        ' an earlier size.
        ScreenControls.TileSize = ScrNewTile.TileSizes.Large
    End Sub
    Private Sub DpSelection_SizeChanged(ByVal sender As System.Object, ByVal e As System.Windows.SizeChangedEventArgs)
        ' ActualHeight already holds the new rendered height when SizeChanged fires, so the border
        ' follows it exactly. For example, if DpSelection grows to 480 pixels tall,
        ' BrdNavigate.Height becomes 480. A change in width alone also raises this event and
        ' simply reassigns the same height.
        BrdNavigate.Height = DpSelection.ActualHeight
    End Sub
#End Region

End Class
