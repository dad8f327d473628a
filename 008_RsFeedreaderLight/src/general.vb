Imports System.IO.IsolatedStorage

Public Class General

End Class

Module TextUtilities

    Public ChildAction As Boolean
    Public FeedMenu As ClsRssFeed
    Public ChildUrl As String

    ''' <summary>
    ''' Every "#IS#" placeholder becomes "=", so "a#IS#b" returns "a=b"; a Nothing argument would
    ''' throw on the Replace call.
    ''' </summary>
    Public Function replaceIs(ByVal txt As String) As String
        txt = txt.Replace("#IS#", "=")
        Return txt
    End Function

    ''' <summary>
    ''' Any value not matched, including Nothing, falls back to UTF8.
    ''' </summary>
    Public Function ConvertEncode(ByVal EncodingString) As Encoding
        ' The parameter is untyped, so the match is made on whatever value is passed in. The case
        ' labels are uppercase strings, for example "UNICODE" and "NOENCODING".
        Select Case EncodingString
            Case "UTF8"
                Return Encoding.UTF8
            Case "UTF7"
                Return Encoding.UTF7
            Case "UTF32"
                Return Encoding.UTF32
            Case "Unicode".ToUpper
                Return Encoding.Unicode
            Case "ASCII"
                Return Encoding.ASCII
            Case "NoEncoding".ToUpper
                Return Encoding.NoEncoding
            Case Else
                Return Encoding.UTF8
        End Select

    End Function

    ''' <summary>
    ''' Does the same "#IS#" to "=" step as replaceIs before stripping line feeds.
    ''' </summary>
    Public Function Replace10(ByVal txt As String) As String
        txt = txt.Replace("#IS#", "=")
        ' Only LF is removed; CR stays.
        txt = txt.Replace(ControlChars.Lf, "")
        Return txt

    End Function

    Public Function getnameHistoryfile(ByVal FeedUrl) As String
        Dim zeichen As Integer
        Dim ausgabe As String = ""

        For i = Len(FeedUrl) To 1 Step -1

            If AscW(UCase(Mid(FeedUrl, i, 1))) >= 65 And AscW(UCase(Mid(FeedUrl, i, 1))) < 90 Then
                zeichen = zeichen + 1
                ausgabe = ausgabe & UCase(Mid(FeedUrl, i, 1))
                ' The counter passes 15 on the sixteenth kept letter, which caps the name at 16
                ' characters.
                If zeichen > 15 Then Return ausgabe
            End If
        Next
        Return ausgabe
    End Function

    Public Function GetStateID() As Integer


    End Function

    ''' <summary>
    ''' Matching ignores case, so "yes" and "True" both pass, and anything unmatched gives False.
    ''' </summary>
    Public Function ConvertToBoolaen(ByVal txt As String) As Boolean

        If UCase(txt) = "TRUE" Then Return True
        If UCase(txt) = "YES" Then Return True
        ' "-1" is accepted because VB's True converts to -1.
        If UCase(txt) = "1" Or txt = "-1" Then Return True
        Return False

    End Function
    Public Function ConvertUf8(ByVal txt As String) As String

        ' The three-character sequence must be replaced first, or the shorter one would match
        ' inside it and leave a stray character.
        txt = txt.Replace("â€™", "'")
        ' Two-character leftovers of the same mis-decoded quote also become an apostrophe.
        txt = txt.Replace("â€", "'")
        ' Carriage returns, line feeds and null characters are then removed, joining the text onto
        ' one line.
        txt = Replace(txt, vbCr, "")
        txt = Replace(txt, vbLf, "")
        txt = Replace(txt, vbNullChar, "")
        Return txt

    End Function


End Module

Public Class IsoStorage


    Public Shared Function fileExist(ByVal File As String)


    End Function


End Class
