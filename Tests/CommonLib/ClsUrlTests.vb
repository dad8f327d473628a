Imports CommonLib
Imports Xunit

''' <summary>
''' How ClsUrl takes an address apart, for the jobs that rest on it: the forbidden sites of a user,
''' the links a search page keeps to itself, the feeds a page announces with a relative address
''' and the download address of a program.
''' </summary>
Public Class ClsUrlTests

    <Fact>
    Public Sub ForbiddenSiteIsFoundInEveryPageOfThatSiteOnly()
        ' user.ForBiddenWebsites holds NameNaked of the stored address; CtrlInternet looks for it
        ' in NameNaked of the page asked for.
        Dim Forbidden As String = New ClsUrl("http://www.badsite.example/", "").NameNaked
        Assert.Equal("badsite.example", Forbidden)
        Assert.NotEqual(0, InStr(New ClsUrl("https://badsite.example/news/today.html", "").NameNaked.ToUpper, Forbidden.ToUpper))
        Assert.Equal(0, InStr(New ClsUrl("http://www.goodsite.example/badsite", "").NameNaked.ToUpper, Forbidden.ToUpper))
    End Sub

    <Fact>
    Public Sub NakedDomainDropsWwwAndTheLastPartSoSubSitesShareTheirLastName()
        ' CtrlInternet.BrotherLinks compares these with "GOOGLE", "YAHOO" and "SEARCH".
        Dim Google As New ClsUrl("http://www.google.com/search?q=cloud", "")
        Assert.Equal("GOOGLE", Google.DomainNameNaked)
        Dim Search As New ClsUrl("http://search.yahoo.com/search?p=cloud", "")
        Dim Start As New ClsUrl("www.yahoo.com", "")
        Assert.Equal("SEARCH.YAHOO", Search.DomainNameNaked)
        Assert.Equal("YAHOO", Start.DomainNameNaked)
        Assert.Equal(Start.DomainNameNakedLast, Search.DomainNameNakedLast)
    End Sub

    <Fact>
    Public Sub DomainNameIsSchemeAndHostSoARelativeFeedLinkBecomesAbsolute()
        ' CtrlInternet.GetExtraNavigateElements puts DomainName before a feed's relative href.
        Dim Page As New ClsUrl("https://news.example.org/world/index.html?page=2", "")
        Assert.Equal("https://news.example.org", Page.DomainName)
        Assert.Equal("http://www.example.org", New ClsUrl("www.example.org/a", "").DomainName)
    End Sub

    <Fact>
    Public Sub OnlyWebAddressesAreUrls()
        ' A program's installation file that is not on disk is offered as a download page only
        ' when it is a web address.
        Assert.True(New ClsUrl("https://download.example.com/setup.exe", "").isURl)
        Assert.True(New ClsUrl("www.example.com/setup.exe", "").isURl)
        Assert.False(New ClsUrl("C:\Programs\setup.exe", "").isURl)
    End Sub

End Class
