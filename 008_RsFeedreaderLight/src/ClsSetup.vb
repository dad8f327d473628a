''' <summary>
''' The settings of one feed page, handed to MainPage.SetParameters. Encoding is the name stored
''' with the feed ("UTF8", "Unicode", ...).
''' </summary>
Public Class SetupItem
    Property FeedUrl As String = ""
    Property Password As String = ""
    Property Logon As String = ""
    Property Encoding As String = ""
    Property feedName As String = ""
    Property VisibleAutor As Boolean
    Property VisibleDate As Boolean
    Property MinState As Boolean
    Property SchemaColors As String = ""
    Property HiddenMenu As Boolean
    Property Search As Boolean
    Property KeepItem As Boolean
    Property ChannelFeed As Boolean
End Class

Public Class ClsSetup
    Property ColSetup As New List(Of SetupItem)
End Class
