''' <summary>
''' The RSS feeds a page announces in its head (link elements of type application/rss+xml), as
''' CtrlInternet collects them for the site currentURl.
''' </summary>
Public Class RssFeedsFromPage
    Public RssFeedsItems As New List(Of RssFeedsItem)
    Public currentURl As String = ""

    ''' <summary>
    ''' The feed links in order, joined. It changes whenever the set of feeds changes, so a page
    ''' that shows the same feeds again is not announced twice.
    ''' </summary>
    Public ReadOnly Property ChekSum As String
        Get
            Dim Links As New List(Of String)
            For Each Item As RssFeedsItem In RssFeedsItems
                Links.Add(Item.RssLink)
            Next
            Return String.Join(vbLf, Links)
        End Get
    End Property

    ''' <summary>
    ''' Forgets the feeds and the site, before a new page is opened.
    ''' </summary>
    Public Sub Clear()
        RssFeedsItems.Clear()
        currentURl = ""
    End Sub
End Class

''' <summary>
''' One announced feed: its address and its title.
''' </summary>
Public Class RssFeedsItem
    Public RssLink As String = ""
    Public RssName As String = ""
End Class
