Imports RsFeedreaderLight
Imports Xunit

''' <summary>
''' The text rules of 008's TextUtilities that the parser, FillinExtraField and MainPage rely on.
''' </summary>
Public Class TextUtilitiesTests

    ' MainPage upper-cases the stored name ("Unicode", "NoEncoding" ...) before it converts it.
    <Theory>
    <InlineData("UTF8", RsFeedreaderLight.Encoding.UTF8)>
    <InlineData("UTF7", RsFeedreaderLight.Encoding.UTF7)>
    <InlineData("UTF32", RsFeedreaderLight.Encoding.UTF32)>
    <InlineData("UNICODE", RsFeedreaderLight.Encoding.Unicode)>
    <InlineData("ASCII", RsFeedreaderLight.Encoding.ASCII)>
    <InlineData("NOENCODING", RsFeedreaderLight.Encoding.NoEncoding)>
    <InlineData("DEFAULT", RsFeedreaderLight.Encoding.UTF8)>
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
    <InlineData("-1", True)>
    <InlineData("False", False)>
    <InlineData("0", False)>
    <InlineData("", False)>
    Public Sub ConvertToBoolaenAcceptsTrueYesAndOne(txt As String, expected As Boolean)
        Assert.Equal(expected, TextUtilities.ConvertToBoolaen(txt))
    End Sub

End Class
