' Contract for a news control set up through properties such as URL, connection string and refresh
' interval, which reports screen changes, hyperlink clicks and lists of items through events.
Imports System.Windows

Public Interface NewscontrolX

    Event CloseScreen(parentiD As String)
    Event FullScreen(parentiD As String)
    Event CloseChilderen(parentiD As String)
    Event HyperlinkClick(Url As String, Name As String, uniqueIdentifier As String, Parent As String, confirmation As Boolean)
    ''' <summary>
    ''' Each RssFeedLink pairs a URL with a numeric feed ID.
    ''' </summary>
    Event ListOfReadItems(LstUrlUnread As List(Of RssFeedLink))

    Property UniqueIdentifier As Object
    Property RssFeedID As Guid
    Property Url As String
    Property RefreshNews As Boolean
    Property AutoOpenNewsPage As Boolean
    Property DatabaseConnection As String
    Property RefreshSeconds As Integer
    Property AutoLoadStart As Boolean
    Property LoadingEnd As Boolean
    Property RefreshNeeded As Boolean
    Property IsLoading As Boolean
    Sub SetMargin(IntMarging As Integer)
    Sub showScreen()

    Sub LoadScreen()
    Sub HideAutoOpen()

    ''' <summary>
    ''' Takes a Long item ID, while the RssFeedID property is a Guid.
    ''' </summary>
    Sub SetRead(rsfeedItemID As Long)

End Interface
