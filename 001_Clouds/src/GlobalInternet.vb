''' <summary>
''' Rules on web addresses that the browser tabs share.
''' </summary>
Public Module GlobalInternet

    ''' <summary>
    ''' Carries out the links that are no web pages and returns True for them, so no page is
    ''' opened: a speak link (Words.Speak) reads its text aloud, or when it has none the
    ''' description; a mail link (Words.Mail) or a phone link (Words.Phone) goes to the program
    ''' Windows has for it. Any other address returns False.
    ''' </summary>
    Public Function EvaluateUrlString(ByVal Url As String, ByVal Description As String) As Boolean
        If UCase(Url).StartsWith(UCase(CommonLib.Words.Speak)) Then
            Dim Text As String = Uri.UnescapeDataString(Mid(Url, Len(CommonLib.Words.Speak) + 1))
            If Text = "" Then Text = Description
            speaker.SpeakAlways(Text)
            Return True
        End If
        If UCase(Url).StartsWith(UCase(CommonLib.Words.Mail)) Or UCase(Url).StartsWith(UCase(CommonLib.Words.Phone)) Then
            CommonLib.CommonFunctions.NavigateTo(Url)
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' True for a site made for phones: its host starts with "m." or "mobile.", or it ends in
    ''' ".mobi".
    ''' </summary>
    Public Function isMobileLink(ByVal Url As String) As Boolean
        Dim Host As String = UCase(New CommonLib.ClsUrl(Url, "").DomainName)
        Host = Mid(Host, InStr(Host, "://") + 3)
        Return Host.StartsWith("M.") Or Host.StartsWith("MOBILE.") Or Host.EndsWith(".MOBI")
    End Function

End Module
