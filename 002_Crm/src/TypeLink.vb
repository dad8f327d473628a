''' <summary>
''' What a MultipleLink_To_Link row points at, as its TypeLinkID column stores it.
''' </summary>
Public Enum TypeLink
    Favorites = 1
    RssFeed = 2
    SearchRobot_Rss = 3
End Enum
