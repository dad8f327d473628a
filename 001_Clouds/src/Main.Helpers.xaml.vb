' Turns link lists and marked-up text into HTML and WPF pieces for the browser window, and picks
' icon paths for links. metadatahtmlpage collects MetaItem entries and BuildPage writes them out
' as tab meta tags inside a small HTML page. ConversionLines.Convert turns a few HTML-like tags
' into a WPF Span. GlobalMod maps a URL to an icon path, first by scheme prefix and then by a file
' named after the host under options.Mapicons. TreeviewHelp maps a numeric kind to a resource icon
' and builds bordered or stacked icon-and-caption panels; none of these keep state between calls.
Imports System.Speech
Imports System.Speech.Synthesis
Imports System.Speech.Recognition
Imports System.Data.DataTable
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Security
Imports System.IO
Imports System.IO.Ports
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Documents
Imports System.Windows.Media
Imports System.Windows.Shapes
Imports Microsoft.VisualBasic

Partial Public Class Main
    Inherits Window

    ''' <summary>
    ''' Numbered from 1; these numbers do not line up with the kind numbers taken by
    ''' TreeviewHelp.GetMixicon (Clouds is 4 here but 2 there).
    ''' </summary>
    Public Enum ActiveSearchSelectction
        RssFeedAction = 1
        SearchRobots = 2
        Favorites = 3
        Clouds = 4
        MultipleLink = 5
        Map = 6
        WindowsProgram = 7

    End Enum

    Public Delegate Sub loadappEventHandler()

End Class
#Region "Build meta for webkit"

''' <summary>
''' Holds the links for one multi-tab page; fill MetaItem and Title, then call BuildPage.
''' </summary>
Public Class metadatahtmlpage
    Public MetaItem As List(Of MetaItem)
    Public CloseThisPage As Boolean
    Public Title As String
    Public CountItems As Integer
    ''' <summary>
    ''' Rebuilt on every BuildPage call with one javascript anchor per RssFeed item; it is left in
    ''' this field and is not part of the returned HTML.
    ''' </summary>
    Public PageSolo As String

    Sub New()
        MetaItem = New List(Of MetaItem)
    End Sub


    ''' <summary>
    ''' Joins three parts: SB opens html and head, SM holds the meta tags and SE closes head and
    ''' adds the title and a fallback body. CountView goes into the tabcount meta tag as given, with
    ''' no range check.
    ''' </summary>
    Public Function BuildPage(ByVal CountView As Integer) As String
        Dim SB As String
        Dim SE As String
        SB = ""
        SE = ""
        SB = "<html>" & vbCrLf
        SB = SB & "<head>" & vbCrLf
        ' Cleared here so anchors from an earlier call do not pile up.
        PageSolo = ""
        SE = SE & "</head>" & vbCrLf
        SE = SE & "<title>" & System.Net.WebUtility.HtmlEncode(Title) & "</title>" & vbCrLf
        SE = SE & "<body>" & vbCrLf
        SE = SE & "You must have a browser that supports multiple view tabs to watch this page" & vbCrLf
        SE = SE & "<br/>" & vbCrLf
        SE = SE & "<a href='http://www.browserdownload.example'>Download " & vbCrLf
        SE = SE & "Albatross Clouds Browser</a>" & vbCrLf
        SE = SE & "</body>" & vbCrLf
        SE = SE & "</html>" & vbCrLf

        Dim SM As String
        SM = ""
        ' Attribute values are written with single quotes so the whole string can be built easily;
        ' the final Replace turns them into double quotes.
        SM = SM & "<meta name='tabparameter' parameter ='closethis' value ='true'>" & vbCrLf
        SM = SM & "<meta name='tabparameter' parameter ='tabcount' value ='" & CountView.ToString & "'>" & vbCrLf
        Dim X As Integer
        For X = 0 To Me.MetaItem.Count - 1
            ' HtmlEncode turns any apostrophe in the URL into a character reference, so the quote
            ' swap at the end cannot break the attribute.
            SM = SM & "<meta name='tab' link='" & System.Net.WebUtility.HtmlEncode(Me.MetaItem.Item(X).url) & "'"

            Select Case Me.MetaItem.Item(X).MetaType
                Case MetaType.RssFeed
                    ' The meta caption comes from Name while the anchor text below comes from
                    ' Caption. The caption value keeps a trailing space before its closing quote.
                    SM = SM & " caption ='" & System.Net.WebUtility.HtmlEncode(Me.MetaItem.Item(X).Name) & " ' type = 'Rssfeed'>" & vbCrLf
                    ' URL and caption go through JsString so that quotes or backslashes in them
                    ' cannot end the javascript string literal; the anchor text itself is
                    ' HtmlEncoded.
                    PageSolo = PageSolo & "<A HREF=""javascript:window.external.RssFeed('" & JsString(Me.MetaItem.Item(X).url) & "','" & JsString(Me.MetaItem.Item(X).Caption) & "' , '1')"">" & System.Net.WebUtility.HtmlEncode(Me.MetaItem.Item(X).Caption) & "</A> <br>" & vbCrLf
                Case Else
                    ' Any other MetaType gets a bare tab tag holding only the link.
                    SM = SM & ">" & vbCrLf
            End Select

        Next

        ' Every single quote in the joined text becomes a double quote. Values were encoded first,
        ' so only the quotes written in this method are changed.
        Return Replace(SB & SM & SE, "'", """")
    End Function

    Private Shared Function JsString(ByVal value As String) As String
        Dim sb As New System.Text.StringBuilder()
        If value IsNot Nothing Then
            For Each c As Char In value
                Dim code As Integer = System.Convert.ToInt32(c)
                If code < 128 AndAlso Char.IsLetterOrDigit(c) Then
                    sb.Append(c)
                Else
                    sb.Append("\u").Append(code.ToString("x4"))
                End If
            Next
        End If
        Return sb.ToString()
    End Function
End Class

''' <summary>
''' Plain holder for one tab entry; each property stores and returns its backing field unchanged.
''' </summary>
Public Class MetaItem
    Private _url As String
    Private _MetaType As MetaType
    Private _Name As String
    Private _Caption As String
    Private _icon As String

    Public Property url() As String
        Get
            Return _url
        End Get
        Set(ByVal value As String)
            _url = value
        End Set
    End Property

    Public Property MetaType() As MetaType
        Get
            Return _MetaType
        End Get
        Set(ByVal value As MetaType)
            _MetaType = value
        End Set
    End Property

    Public Property Name() As String
        Get
            Return _Name
        End Get
        Set(ByVal value As String)
            _Name = value
        End Set
    End Property

    Public Property Caption() As String
        Get
            Return _Caption
        End Get
        Set(ByVal value As String)
            _Caption = value
        End Set
    End Property

    Public Property icon() As String
        Get
            Return _icon
        End Get
        Set(ByVal value As String)
            _icon = value
        End Set
    End Property
End Class

''' <summary>
''' What a link on a page stands for: a news feed or a web page.
''' </summary>
Public Enum MetaType
    RssFeed
    WebPape
End Enum
#End Region

#Region "Lines of text"

Module ConversionLines

    ''' <summary>
    ''' Turns a line of text with a few HTML-like tags into a WPF Span. Line breaks are removed and
    ''' the text trimmed first, then the loop walks tag by tag, each time cutting the handled part
    ''' off the front of txt.
    ''' </summary>
    Public Function Convert(ByVal txt As String) As Span

        Dim spn As New Span()
        Dim FoundText As Boolean
        txt = Replace(txt, vbCr, "")
        txt = Replace(txt, vbLf, "")
        txt = Trim(txt)
        spn.Inlines.Clear()

        Dim foreCol As New Color()
        ' Stays 1 because txt is shortened after every tag, so each search starts again at the
        ' front.
        Dim start As Integer = 1
        While (True)
            ' VB InStr is 1-based and returns 0 when nothing is found, which the If statements
            ' below treat as False.
            Dim tagStartInd As Integer = InStr(start, txt, "<")
            If (tagStartInd) Then
                Dim tagEndInd As Integer = InStr(tagStartInd + 1, txt, ">")
                Dim closeTagStartInd As Integer = InStr(tagEndInd + 1, txt, "</")
                ' With no closing tag this is set to the text length below, so the catch-all case
                ' drops the rest of the text.
                Dim closeTagEndInd As Integer = InStr(closeTagStartInd + 1, txt, ">")
                If closeTagEndInd = 0 Then closeTagEndInd = Len(txt)
                If (tagEndInd) Then
                    ' Text before the tag is kept as plain text. Example: for "Hi <b>you</b>
                    ' there" the tag starts at 4, so "Hi " becomes a Run.
                    If (tagStartInd > 1) Then
                        FoundText = True
                        spn.Inlines.Add(New Run(Left(txt, tagStartInd - 1)))
                    End If

                    Select Case HTMLHelper.GetTagName(Mid(txt, tagStartInd)).ToString.ToUpper()

                        Case "P", "BR"
                            ' A break is only added once some text has been written, so leading P
                            ' or BR tags add nothing.
                            If FoundText Then
                                spn.Inlines.Add(New Line)
                            End If
                            ' Only the opening tag is removed; the text after it is handled on the
                            ' next pass.
                            txt = Mid(txt, tagEndInd + 1)

                        ' BR is caught by the case above, so this branch handles EM, /EM and B.
                        ' The text is shown bold and blue.
                        Case "BR", "EM", "/EM", "B"
                            FoundText = True
                            Dim element As New Run()
                            ' apply formatting here for the text
                            element.Foreground = Brushes.Blue
                            If closeTagStartInd Then
                                ' In the example the tag ends at 6 and the closing tag starts at
                                ' 10, so Mid(txt, 7, 3) gives "you". The closing tag ends at 13,
                                ' so txt becomes " there" and the next pass adds it as a plain
                                ' Run.
                                element.Text = Mid(txt, tagEndInd + 1, closeTagStartInd - tagEndInd - 1)
                            Else
                                element.Text = Mid(txt, tagEndInd + 1)
                                closeTagEndInd = Len(txt)
                            End If
                            spn.Inlines.Add(New Bold(element))
                            txt = Mid(txt, closeTagEndInd + 1)
                        Case Else
                            ' Any other tag is dropped together with everything up to the end of
                            ' the next closing tag.
                            txt = Mid(txt, closeTagEndInd + 1)
                    End Select

                    If (txt = "") Then
                        Exit While
                    End If
                Else
                    ' A "<" with no ">" after it is kept as literal text together with the rest of
                    ' the line.
                    spn.Inlines.Add(New Run(txt))
                    Exit While
                End If
            Else
                ' With no more tags the rest is added as is; an empty input ends here with one
                ' empty Run.
                spn.Inlines.Add(New Run(txt))
                Exit While
            End If
        End While
        Return spn
    End Function
End Module
#End Region

#Region "common used programs"
Public Module GlobalMod
    ''' <summary>
    ''' Returns a fixed resource icon for special link prefixes, matched without regard to case, or
    ''' "" when none applies. The "maps.google" test is case-sensitive and looks anywhere in the
    ''' text.
    ''' </summary>
    Public Function GetPictureFromUrlTag(ByVal _domainNameClean As String) As String
        ' speaker
        If _domainNameClean.ToString.ToUpper.StartsWith("SPEAK:") Then
            Return "./Resources/Speaker.png"
        End If
        ' mail
        If _domainNameClean.ToString.ToUpper.StartsWith("MAILTO:") Then
            Return "./Resources/MailNew.png"
        End If
        ' image
        If _domainNameClean.ToString.ToUpper.StartsWith("IMAGE:") Then
            Return "./Resources/clouds.png"
        End If
        ' callto
        If _domainNameClean.ToString.ToUpper.StartsWith("CALLTO:") Then
            Return "./Resources/phone.png"
        End If
        ' map
        If _domainNameClean.ToString.ToUpper.StartsWith("MAP:") Then
            Return "./Resources/Home.png"
        End If
        ' google maps
        If InStr(1, _domainNameClean, "maps.google") Then
            Return "./Resources/Home.png"
        End If
        Return ""
    End Function
    ''' <summary>
    ''' The function GetPictureFromUrl returns the path of the picture
    ''' that is shown for this website in the tab list
    ''' </summary>
    Public Function GetPictureFromUrl(ByVal url As String) As String
        ' Purpose of this function is to pic the correct icon
        ' for this website 
        Dim _domainNameClean As String

        _domainNameClean = url
        ' Check if there is a picture usetag like speaker
        Dim returnString As String = GetPictureFromUrlTag(_domainNameClean)
        If returnString <> "" Then
            Return returnString
        End If


        If Len(_domainNameClean) > 8 Then
            Dim pp As Integer
            pp = InStr(If(_domainNameClean.ToUpper.StartsWith("HTTPS://"), 9, 8), _domainNameClean, "/")
            If pp Then
                _domainNameClean = Left(_domainNameClean, pp - 1)
            Else
                _domainNameClean = _domainNameClean
            End If
        Else
            _domainNameClean = _domainNameClean
        End If
        _domainNameClean = _domainNameClean.Replace(".", "")
        _domainNameClean = _domainNameClean.Replace("/", "")
        _domainNameClean = _domainNameClean.Replace(":", "")
        _domainNameClean = _domainNameClean.Replace("www", "")
        Return options.Mapicons & _domainNameClean & ".jpg"

    End Function

End Module
#End Region

#Region "Treeview blocks"
Public Class TreeviewHelp

    ''' <summary>
    ''' Maps a kind number from 1 to 9 to a resource icon path; any other number returns Nothing.
    ''' </summary>
    Public Shared Function GetMixicon(ByVal TypeMix As Integer) As String
        Select Case TypeMix
            Case 1 ' link
                Return "./Resources/link.png"
            Case 2 ' cloud
                Return "./Resources/clouds.png"
            Case 3 ' map
                Return "./Resources/folder.png"
            Case 4 ' favorites
                Return "./Resources/Component.png"
            Case 5 ' multiple link
                Return "./Resources/searchplus.png"
            Case 6 ' Rssfeed
                Return "./Resources/news.png"
            Case 7 ' searchrobot
                Return "./Resources/search.png"
            Case 8 ' windows program
                Return "./Resources/window.png"
            Case 9 ' Admin side
                Return "./Resources/settings.png"
            Case Else
                Return Nothing
        End Select
    End Function
    ''' <summary>
    ''' Builds a 75 by 75 rounded tile with a diagonal gradient from WhiteSmoke through LightGray to
    ''' Gray, a 15 pixel icon, and the caption beneath it.
    ''' </summary>
    Public Shared Function getBlockPanel2(ByVal iconFileName As String, ByVal txtT As String) As Border
        'Icon
        Dim bdr As New Border()
        bdr.Margin = New Thickness(3)
        bdr.BorderBrush = Brushes.Navy
        bdr.CornerRadius = New CornerRadius(10)
        bdr.BorderThickness = New Thickness(1)




        Dim opGradientStop As GradientStop
        Dim pbg As LinearGradientBrush
        pbg = New LinearGradientBrush

        bdr.Background = pbg
        pbg.StartPoint = New Point(0, 0)

        pbg.EndPoint = New Point(1, 1)

        opGradientStop = New GradientStop
        opGradientStop.Color = Colors.WhiteSmoke

        opGradientStop.Offset = 0
        pbg.GradientStops.Add(opGradientStop)

        Dim opGradientStop2 As GradientStop
        opGradientStop2 = New GradientStop
        opGradientStop2.Color = Colors.LightGray



        opGradientStop2.Offset = 0.5


        pbg.GradientStops.Add(opGradientStop2)

        Dim opGradientStop1 As GradientStop
        opGradientStop1 = New GradientStop
        opGradientStop1.Color = Colors.Gray


        opGradientStop1.Offset = 1
        pbg.GradientStops.Add(opGradientStop1)


        Dim stk As New StackPanel
        stk.Orientation = Orientation.Vertical
        Dim thbtxt As New TextBlock
        thbtxt.Text = txtT
        ' Captions shorter than 12 characters are centred; longer ones stay left-aligned and wrap
        ' inside the tile.
        If Len(txtT) < 12 Then
            thbtxt.HorizontalAlignment = Windows.HorizontalAlignment.Center
        End If
        thbtxt.TextWrapping = TextWrapping.Wrap
        thbtxt.FontSize = 10
        thbtxt.Visibility = Visibility.Visible
        thbtxt.Margin = New Thickness(5)
        bdr.Child = stk
        ' RelativeOrAbsolute lets this tile take both resource paths and full URIs without a
        ' prefix check.
        Dim bmp As New Media.Imaging.BitmapImage(New Uri(iconFileName, UriKind.RelativeOrAbsolute))


        Dim img1 As New Image
        img1.Width = 15
        img1.Height = 15
        img1.Margin = New Thickness(7)
        ' The same TextBlock serves as the icon tooltip and as the visible caption.
        img1.ToolTip = thbtxt
        img1.Stretch = Stretch.Fill
        img1.Source = bmp
        stk.Children.Add(img1)
        stk.Children.Add(thbtxt)
        bdr.Width = 75
        bdr.Height = 75
        Return bdr
    End Function
    ''' <summary>
    ''' Builds a 30 by 40 vertical panel with a 25 pixel icon over a small caption, which also
    ''' serves as the tooltip.
    ''' </summary>
    Public Shared Function getBlockPanel(ByVal iconFileName As String, ByVal txt As String) As StackPanel
        'Icon
        Dim stk As New StackPanel
        stk.Orientation = Orientation.Vertical
        Dim bmp As Media.Imaging.BitmapImage
        ' Paths that start with "." are treated as relative; any other path must be an absolute
        ' URI, or the Uri constructor throws.
        If Left(iconFileName, 1) = "." Then
            bmp = New Media.Imaging.BitmapImage(New Uri(iconFileName, UriKind.Relative))
        Else
            bmp = New Media.Imaging.BitmapImage(New Uri(iconFileName, UriKind.Absolute))
        End If


        stk.Width = 30
        stk.Height = 40
        Dim img1 As New Image
        img1.Width = 25
        img1.Height = 25
        img1.Margin = New Thickness(2)
        img1.ToolTip = txt
        img1.VerticalAlignment = Windows.VerticalAlignment.Center
        ' Replaces the margin of 2 set above, leaving only a right gap of 2.
        img1.Margin = New Thickness(0, 0, 2, 0)
        img1.Source = bmp
        stk.Children.Add(img1)
        Dim txtBlock As New TextBlock
        txtBlock.VerticalAlignment = Windows.VerticalAlignment.Center
        txtBlock.Text = txt
        txtBlock.FontSize = 10
        stk.Children.Add(txtBlock)
        stk.Margin = New Thickness(5)

        Return stk
    End Function
    ''' <summary>
    ''' Builds a one-line entry with a 15 pixel icon left of the text; the relative or absolute path
    ''' rule matches getBlockPanel.
    ''' </summary>
    Public Shared Function getStackPanel(ByVal iconFileName As String, ByVal txt As String) As StackPanel
        'Icon
        Dim stk As New StackPanel
        stk.Orientation = Orientation.Horizontal
        Dim bmp As Media.Imaging.BitmapImage
        If Left(iconFileName, 1) = "." Then
            bmp = New Media.Imaging.BitmapImage(New Uri(iconFileName, UriKind.Relative))
        Else
            bmp = New Media.Imaging.BitmapImage(New Uri(iconFileName, UriKind.Absolute))
        End If


        Dim img1 As New Image
        img1.Width = 15
        img1.Height = 15
        img1.Margin = New Thickness(5)
        img1.VerticalAlignment = Windows.VerticalAlignment.Center
        ' Replaces the margin of 5 set above with a right gap of 4 between icon and text.
        img1.Margin = New Thickness(0, 0, 4, 0)
        img1.Source = bmp
        stk.Children.Add(img1)
        Dim txtBlock As New TextBlock
        txtBlock.VerticalAlignment = Windows.VerticalAlignment.Center
        txtBlock.Text = txt
        stk.Children.Add(txtBlock)
        stk.Margin = New Thickness(5)

        Return stk
    End Function
    ''' <summary>
    ''' Same as getStackPanel except that the text is white.
    ''' </summary>
    Public Shared Function getStackPanel2(ByVal iconFileName As String, ByVal txt As String) As StackPanel
        'Icon
        Dim stk As New StackPanel
        stk.Orientation = Orientation.Horizontal
        Dim bmp As Media.Imaging.BitmapImage
        If Left(iconFileName, 1) = "." Then
            bmp = New Media.Imaging.BitmapImage(New Uri(iconFileName, UriKind.Relative))
        Else
            bmp = New Media.Imaging.BitmapImage(New Uri(iconFileName, UriKind.Absolute))
        End If


        Dim img1 As New Image
        img1.Width = 15
        img1.Height = 15
        img1.Margin = New Thickness(5)
        img1.VerticalAlignment = Windows.VerticalAlignment.Center
        img1.Margin = New Thickness(0, 0, 4, 0)
        img1.Source = bmp
        stk.Children.Add(img1)
        Dim txtBlock As New TextBlock
        txtBlock.VerticalAlignment = Windows.VerticalAlignment.Center
        txtBlock.Text = txt
        txtBlock.Foreground = Brushes.White
        stk.Children.Add(txtBlock)
        stk.Margin = New Thickness(5)

        Return stk
    End Function
End Class
#End Region
