''' <summary>
''' Flags that tell the screens their data changed and must be read again.
''' </summary>
Partial Public Class Refresh

    Public Shared Property Refresh_ClickRegistration As Boolean
    Public Shared Property Refresh_Clouds As Boolean
    Public Shared Property Refresh_Favorites As Boolean
    Public Shared Property Refresh_Map As Boolean
    Public Shared Property Refresh_MultipleLink As Boolean
    Public Shared Property Refresh_RssFeed As Boolean
    Public Shared Property Refresh_RssFeedItem As Boolean
    Public Shared Property Refresh_RssFeedRoot As Boolean
    Public Shared Property Refresh_SearchFeed As Boolean
    Public Shared Property Refresh_SearchRobots As Boolean
    Public Shared Property Refresh_Translations As Boolean
    Public Shared Property Refresh_Website As Boolean
    Public Shared Property Refresh_WindowsProgram As Boolean

    ''' <summary>Marks every screen's data as changed.</summary>
    Public Shared Sub AllRefresh()
        Refresh_ClickRegistration = True
        Refresh_Clouds = True
        Refresh_Favorites = True
        Refresh_Map = True
        Refresh_MultipleLink = True
        Refresh_RssFeed = True
        Refresh_RssFeedItem = True
        Refresh_RssFeedRoot = True
        Refresh_SearchFeed = True
        Refresh_SearchRobots = True
        Refresh_Translations = True
        Refresh_Website = True
        Refresh_WindowsProgram = True
    End Sub

End Class

''' <summary>Whether the news panel loads its feeds by itself.</summary>
Public Class GeneralRssFeed
    Public Shared Property RssAutoLoad As Boolean
End Class
