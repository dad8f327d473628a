''' <summary>
''' The kinds of tab the program opens. A tab's ControlType decides what TabItemsCol builds for it.
''' Not to be confused with Crm.TypeControl, the kinds of link a link group holds.
''' </summary>
Public Module modCloudConstants
    Public Enum TypeControl
        WebBrowser = 1
        MultipleView = 2
        EditControl = 3
        History = 4
        TabsOverview = 5
        NewsPage = 6
        NewsPageSolo = 7
        SearchPage = 8
        SearchPageMultiSeach = 9
    End Enum
End Module

''' <summary>
''' The maintenance screen an EditControl tab shows (TabItemsCol.SpecificEdit).
''' </summary>
Public Enum EnmEditType
    Browsers = 1
    ClickRegistration = 2
    ClickRegistrationStatistics = 3
    Clouds = 4
    Connections = 5
    favorites = 6
    Groups = 7
    GroupsSecurity = 8
    Historory = 9
    Maintenance_Contacts = 10
    Maintenance_Groups = 11
    Map = 12
    PageSpecial = 13
    PsWds = 14
    RssFeed = 15
    RssFeedBuilder = 16
    SearchFeedsDefinition = 17
    SearchRobots = 18
    Translations = 19
    WebSiteBuilder = 20
    WindowsProgram = 21
End Enum

''' <summary>
''' What a Multiview loads: one page (pagerUrl, or pagerUrl3 around a browser made beforehand), a
''' folder, a favorite, a cloud, an RSS feed, a link group or a search robot.
''' </summary>
Public Enum MultiviewType
    pagerUrl = 1
    pagerUrl3 = 2
    Map = 3
    SoloPage = 4
    SoloPageCloud = 5
    RssFeedReader = 6
    MultipleLink = 7
    SearchPage = 8
    SearchPageMultiSeach = 9
End Enum

''' <summary>
''' How a Multiview lays out its pages: side by side.
''' </summary>
Public Enum ViewType
    ViewHorizontal = 1
End Enum

''' <summary>
''' The browser commands of the menu, carried out on the selected tab by TabItemsCol.BrowserAction.
''' </summary>
Public Enum BrowserFunction
    NewTab = 1
    ClossTab = 2
    Print = 3
    AddToFavorites = 4
    Find = 5
    PrintPreview = 6
    Refresh = 7
    SaveAs = 8
    Personal = 9
    PassWord = 10
End Enum

''' <summary>
''' Why a page was blocked: its site is forbidden, or it holds a forbidden word.
''' </summary>
Public Enum EforbiddenType
    Site = 1
    Word = 2
End Enum
