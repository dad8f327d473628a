Namespace CommonLib

    ''' <summary>
    ''' Small helpers for paths, links and dates that every part uses.
    ''' </summary>
    Partial Public Class CommonFunctions

        ''' <summary>True while the program runs as an unregistered, limited version.</summary>
        Public Shared Property Limmited As Boolean

        ''' <summary>A folder path ending in a backslash.</summary>
        Public Shared Function plusbar(ByVal Path As String) As String
            If Path Is Nothing Then Path = ""
            If Path.EndsWith("\") OrElse Path.EndsWith("/") Then Return Path
            Return Path & "\"
        End Function

        ''' <summary>A web address ending in a slash.</summary>
        Public Shared Function plusbarWeb(ByVal Url As String) As String
            If Url Is Nothing Then Url = ""
            If Url.EndsWith("/") Then Return Url
            Return Url & "/"
        End Function

        ''' <summary>The first Length characters in capitals.</summary>
        Public Shared Function LeftNormal(ByVal Text As String, ByVal Length As Integer) As String
            Return Left(Text, Length).ToUpper
        End Function

        ''' <summary>Opens the address in the default browser, or in the given program.</summary>
        Public Shared Sub NavigateTo(ByVal Url As String, Optional ByVal Arguments As String = "", Optional ByVal Executable As String = "")
            If Executable = "" Then
                Process.Start(Url)
            Else
                Process.Start(Executable, Trim(Arguments & " " & Url))
            End If
        End Sub

        ''' <summary>Now in Greenwich time, as RSS writes it ("Tue, 15 Dec 2026 16:25:00 GMT").</summary>
        Public Shared Function getGTMDateTime() As String
            Return Date.UtcNow.ToString("r", Globalization.CultureInfo.InvariantCulture)
        End Function

        ''' <summary>Today's date in Greenwich time.</summary>
        Public Shared Function getGTMDate() As Date
            Return Date.UtcNow.Date
        End Function

    End Class

End Namespace
