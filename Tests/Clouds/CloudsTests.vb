Imports Clouds
Imports Xunit

''' <summary>
''' The search page that fills the result columns, and the Internet shortcuts the import of the
''' browser's favourites reads.
''' </summary>
Public Class CloudsTests

    <Fact>
    Public Sub SearchPageKeepsEveryResultUpToTheLast()
        ' SearchPage parses this HTML string. Each H3 heading that wraps an anchor becomes one
        ' result, and the text after it belongs to that result. The second result is followed only
        ' by the closing html tag, so the test shows that the last result is kept too.
        Dim Page As New SearchPage("<html><H3><A href=""http://a.example/"">First</A></H3>one" &
                                   "<H3><A href=""http://b.example/"">Second</A></H3>two</html>")
        ' Two headings give two items. Index 1 is the last one: its Title comes from the anchor
        ' text and its TitleLink from the href.
        Assert.Equal(2, Page.items.Count)
        Assert.Equal("Second", Page.items(1).Title)
        Assert.Equal("http://b.example/", Page.items(1).TitleLink)
    End Sub

    <Fact>
    Public Sub ShortcutGivesItsUrlWhateverTheCaseOfSectionAndKey()
        Dim File As String = IO.Path.GetTempFileName()
        Try
            ' The file spells the section "InternetShortcut" and puts spaces around the "=" of
            ' URL. DEFAULT also holds a key that ends in URL.
            IO.File.WriteAllText(File, "[DEFAULT]" & vbCrLf & "BASEURL=http://other.example/" & vbCrLf &
                                       "[InternetShortcut]" & vbCrLf & "URL = http://www.example.com/page" & vbCrLf & "IconIndex=0" & vbCrLf)
            Dim Ini As New tlxIni(File)
            ' An upper-case section and key still find the value, and the spaces around "=" are
            ' trimmed away.
            Assert.Equal("http://www.example.com/page", Ini.GetString("INTERNETSHORTCUT", "URL", String.Empty))
            ' BASEURL sits only in DEFAULT, so asking for it under INTERNETSHORTCUT gives the
            ' default. A lookup stays inside the section it names.
            Assert.Equal(String.Empty, Ini.GetString("INTERNETSHORTCUT", "BASEURL", String.Empty))
        Finally
            ' The temp file is deleted even when an assertion fails.
            IO.File.Delete(File)
        End Try
    End Sub

End Class
