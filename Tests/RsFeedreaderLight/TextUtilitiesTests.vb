Imports RsFeedreaderLight
Imports Xunit

''' <summary>
''' The text rules of 008's TextUtilities that the parser, FillinExtraField and MainPage rely on.
''' </summary>
Public Class TextUtilitiesTests

    ' MainPage upper-cases the stored name ("Unicode", "NoEncoding" ...) before it converts it.
    <Theory>
    <InlineData("UNICODE", RsFeedreaderLight.Encoding.Unicode)>
    <InlineData("NOENCODING", RsFeedreaderLight.Encoding.NoEncoding)>
    <InlineData("", RsFeedreaderLight.Encoding.UTF8)>
    Public Sub ConvertEncodeMapsUpperCaseNamesAndFallsBackToUtf8(name As String, expected As RsFeedreaderLight.Encoding)
        Assert.Equal(expected, TextUtilities.ConvertEncode(name))
    End Sub

    <Fact>
    Public Sub Replace10RestoresEqualsAndDropsLineFeedsOnly()
        Assert.Equal("a=b" & vbCr & "c", TextUtilities.Replace10("a#IS#b" & vbCr & vbLf & "c" & vbLf))
    End Sub

    <Fact>
    Public Sub ReplaceIsRestoresEveryEscapedEquals()
        Assert.Equal("page.aspx?a=1&b=2", TextUtilities.replaceIs("page.aspx?a#IS#1&b#IS#2"))
    End Sub

    <Theory>
    <InlineData("True", True)>
    <InlineData("yes", True)>
    <InlineData("1", True)>
    <InlineData("0", False)>
    Public Sub ConvertToBoolaenAcceptsTrueYesAndOne(txt As String, expected As Boolean)
        Assert.Equal(expected, TextUtilities.ConvertToBoolaen(txt))
    End Sub

End Class
