''' <summary>
''' Plain pair of a feed URL and its numeric feed ID.
''' </summary>
Public Class RssFeedLink

    Public Url As String
    Public RssFeedID As Long


End Class
