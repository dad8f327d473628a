''' <summary>
''' Splits an HTML string into sections headed by H3 elements, then breaks each section into
''' plain-text blocks and anchor tags. SearchPage walks the content with InStr and cuts out each
''' heading element plus the text up to the next heading. It hands both to an ItemSearch, whose
''' Analyze takes a title and href from an anchor inside the heading and builds a TextA over the
''' section text. TextA separates anchors, which Tag parses, from the text between them, which
''' txtBlock cleans. HTMLHelper supplies the shared string routines, and all positions are 1-based
''' as InStr and Mid use them, with 0 meaning not found.
''' </summary>
Public Class SearchPage
    Public fileContents As String

    Private _Items As New Items()
    ''' <summary>
    ''' Does nothing with its arguments: fileContents stays Nothing, no search runs and items stays
    ''' empty.
    ''' </summary>
    Sub New(ByVal File As String, ByVal map As String)

    End Sub

    ''' <summary>
    ''' The content must be stored before Seach is called, because Seach reads fileContents; the
    ''' results are in items when the constructor returns.
    ''' </summary>
    Sub New(ByVal Content As String)
        fileContents = Content
        Seach()
    End Sub

    ''' <summary>
    ''' Each pass finds an opening &lt;H3, the &gt; that closes it, the next &lt;/H3&gt;, and then
    ''' the next &lt;H3 after that. The heading runs from &lt;H3 through &lt;/H3&gt;, and the
    ''' section text runs from just after &lt;/H3&gt; up to the next &lt;H3, or to the end when
    ''' there is none. For "&lt;H3&gt;a&lt;/H3&gt;xy&lt;H3&gt;b&lt;/H3&gt;z" the first pass gives
    ''' HTag "&lt;H3&gt;a&lt;/H3&gt;", EndPos 6, EndPos2 13 and FullText Mid(..., 11, 2) = "xy"; the
    ''' second pass gives "&lt;H3&gt;b&lt;/H3&gt;" and "z". A missing &lt;H3, &gt; or &lt;/H3&gt;
    ''' ends the scan without adding an item.
    ''' </summary>
    Sub Seach()
        Dim StartPos As Integer = 0
        Dim PosIn As Integer = 0
        Dim EndPos As Integer = 0
        Dim EndPos2 As Integer = 0
        Dim PosIn2 As Integer = 1
        Dim EndLoop As Boolean
        Do
            'Search first element
            StartPos = InStr(PosIn2, fileContents, StartLevelTagStart)
            If StartPos = 0 Then Exit Do
            PosIn = InStr(StartPos + 1, fileContents, ">")
            If PosIn = 0 Then Exit Do
            EndPos = InStr(PosIn + 1, fileContents, StartLevelTagEnd)
            If EndPos = 0 Then Exit Do
            EndPos2 = InStr(EndPos + 1, fileContents, StartLevelTagStart)
            ' With no later heading, the end is set one past the last character so the Mid length
            ' covers the rest, and EndLoop stops the loop after this item is added.
            If EndPos2 = 0 Then EndPos2 = Len(fileContents) + 1 : EndLoop = True
            If EndPos2 <> 0 Then

                Dim ItemSearch As New ItemSearch


                ItemSearch.FullText = Mid(fileContents, EndPos + Len(StartLevelTagEnd), EndPos2 - EndPos - Len(StartLevelTagEnd))
                ItemSearch.HTag = Mid(fileContents, StartPos, EndPos - StartPos + Len(StartLevelTagEnd))
                ItemSearch.Analyze()
                If ItemSearch.TextPart.TextBlockItems.MaxLengthItem <> -1 Then

                End If 'debug only
                items.Add(ItemSearch)
                If EndLoop Then Exit Do
                ' Resuming at the next <H3 makes that heading the start of the following pass.
                PosIn2 = EndPos2
            End If
        Loop

    End Sub
    ''' <summary>
    ''' The tag strings are rebuilt from StartLevel on each read, and StartLevel always returns H3,
    ''' so the scan is fixed to H3 headings; assigning these properties has no effect.
    ''' </summary>
    Public Property StartLevelTagEnd()
        Get
            Return "</" + StartLevel + ">"
        End Get
        Set(ByVal value)
        End Set
    End Property
    Public Property StartLevelTagStart()
        Get
            Return "<" + StartLevel
        End Get
        Set(ByVal value)
        End Set
    End Property

    Public Property StartLevel()
        Get
            Return "H3"
        End Get
        Set(ByVal value)
        End Set
    End Property

    Public Property items() As Items
        Get
            Return _Items
        End Get
        Set(ByVal value As Items)
            _Items = value
        End Set
    End Property
End Class

''' <summary>
''' Typed wrapper over CollectionBase that holds the ItemSearch entries in the order Seach finds
''' them.
''' </summary>
Public Class Items
    Inherits System.Collections.CollectionBase
    Public Sub Add(ByVal ItemSearch As ItemSearch)
        List.Add(ItemSearch)
    End Sub
    ''' <summary>
    ''' An index outside 0 to Count-1 is reported on the console and ignored instead of raising an
    ''' exception.
    ''' </summary>
    Public Sub Remove(ByVal index As Integer)
        If index > Count - 1 Or index < 0 Then
            Console.WriteLine("Can't add this item")
        Else
            List.RemoveAt(index)
        End If
    End Sub
    Default Public ReadOnly Property Item(ByVal index As Integer) As ItemSearch
        Get
            Return CType(List(index), ItemSearch)
        End Get
    End Property
End Class


''' <summary>
''' Same pattern as Items, holding the anchor Tag objects that TextA cuts out of a section.
''' </summary>
Public Class Tags
    Inherits System.Collections.CollectionBase
    Public Sub Add(ByVal tag As Tag)
        List.Add(tag)
    End Sub
    Public Sub Remove(ByVal index As Integer)
        If index > Count - 1 Or index < 0 Then
            Console.WriteLine("Can't add this item")
        Else
            List.RemoveAt(index)
        End If
    End Sub
    Default Public ReadOnly Property Item(ByVal index As Integer) As Tag
        Get
            Return CType(List(index), Tag)
        End Get
    End Property
End Class

''' <summary>
''' One heading and the text that follows it; Analyze must run after HTag and FullText are set,
''' since it reads both and replaces TextPart.
''' </summary>
Public Class ItemSearch
    Private _textPart As New TextA
    Private _HTag As String ' The tag contained H3, H1 etc
    Private _FullText As String
    Private _Text As String ' Full content
    Private _Title As String ' Titel part of T3
    Private _TitleLink As String ' href link taken from the anchor within the header

    Sub Analyze()
        ' A heading with at least two closing tags, such as <H3><A href="x">T</A></H3>, holds an
        ' inner element. GetInnerTag returns <A href="x">T</A>, and the title and link are taken
        ' only when that element's name is A.
        If HTMLHelper.HasInnerTag(HTag) Then
            Dim Inner As String = HTMLHelper.GetInnerTag(HTag)
            If HTMLHelper.GetTagName(Inner) = "A" Then
                Dim tg As New Tag(Inner)
                Title = tg.textBetween
                Title = HTMLHelper.ReplaceHTMLChar(Title)
                ' TitleLink stays Nothing when the anchor has no double-quoted href.
                If tg.Attributes.ContainsKey("href") Then TitleLink = tg.Attributes("href")
            End If
        End If
        ' The section text is split here, not the heading.
        Dim TextA As New TextA(FullText)
        TextPart = TextA
    End Sub
    Public Property TextPart() As TextA
        Get
            Return _textPart
        End Get
        Set(ByVal value As TextA)
            _textPart = value
        End Set
    End Property

    Public Property HTag() As String
        Get
            Return _HTag
        End Get
        Set(ByVal value As String)
            _HTag = value
        End Set
    End Property

    Public Property FullText() As String
        Get
            Return _FullText
        End Get
        Set(ByVal value As String)
            _FullText = value
        End Set
    End Property
    Public Property Text() As String
        Get
            Return _Text
        End Get
        Set(ByVal value As String)
            _Text = value
        End Set
    End Property
    Public Property Title() As String
        Get
            Return _Title
        End Get
        Set(ByVal value As String)
            _Title = value
        End Set
    End Property

    Public Property TitleLink() As String
        Get
            Return _TitleLink
        End Get
        Set(ByVal value As String)
            _TitleLink = value
        End Set
    End Property

End Class

''' <summary>
''' Parses one element string. bp holds the element name, the text between the opening tag's &gt;
''' and the matching close tag goes to textBetween, and name="value" pairs go to Attributes.
''' </summary>
Public Class Tag
    Public Attributes As New Dictionary(Of String, String)
    Private _Tag As String
    Private _textBetween As String = ""
    Private _AttributeText As String = ""

    ''' <summary>
    ''' Takes the text before each = as a name and the next double-quoted run as its value, then
    ''' continues after the closing quote. For href="x" title="y" the first pass stores href = x and
    ''' leaves ' title="y"', whose name trims to title. A repeated name overwrites the earlier
    ''' value. The loop stops at the first step lacking an = or a quote pair, or when nothing is
    ''' left.
    ''' </summary>
    Function GetAttributes()

        Dim PosIn2 As Integer = 1
        If AttributeText <> "" Then
            Dim AttributeText2 As String = AttributeText
            Dim StartPos As Integer
            Do
                'Check First Part 
                Dim TextBefore As String
                'Search first element
                StartPos = InStr(PosIn2, AttributeText2, "=")
                If StartPos = 0 Then Exit Do
                TextBefore = Left(AttributeText2, StartPos - 1)
                AttributeText2 = Mid(AttributeText2, StartPos + 1)
                StartPos = InStr(1, AttributeText2, """")
                If StartPos = 0 Then Exit Do
                Dim EndPos As Integer = InStr(StartPos + 1, AttributeText2, """")
                If EndPos = 0 Then Exit Do
                Dim AttributeContent As String = Mid(AttributeText2, StartPos + 1, EndPos - StartPos - 1)
                AttributeText2 = Mid(AttributeText2, EndPos + 1)
                'Const {First Attribute} = {Second Attribute}
                Attributes(Trim(TextBefore)) = Trim(AttributeContent)
                If AttributeText2 = "" Then Exit Do

            Loop
        End If


    End Function
    ''' <summary>
    ''' The name must be read first, because StartLevelTagStart and StartLevelTagEnd are built from
    ''' bp. For &lt;A href="x"&gt;T&lt;/A&gt;, StartPos 1 and PosIn 12 give AttributeText from
    ''' position 4 with length 12-1-1-2 = 8, which is the text between "&lt;A " and "&gt;";
    ''' textBetween is T. When the opening tag is not found, every position stays 0, both length
    ''' checks fail and both texts stay empty.
    ''' </summary>
    Sub New(ByVal txt As String)
        Dim PosIn2 As Integer = 1
        _Tag = HTMLHelper.GetTagName(txt)
        Dim StartPos As Integer = InStr(PosIn2, txt, StartLevelTagStart)
        Dim PosIn As Integer
        Dim EndPos As Integer
        If StartPos <> 0 Then
            PosIn = InStr(StartPos + 1, txt, ">")
            If PosIn <> 0 Then
                EndPos = InStr(PosIn + 1, txt, StartLevelTagEnd)
            End If
        End If
        If PosIn - StartPos - Len(bp) - 2 > 0 Then
            AttributeText = Mid(txt, StartPos + Len(bp) + 2, PosIn - StartPos - Len(bp) - 2)
            GetAttributes()
        End If
        If EndPos - PosIn - 1 > 0 Then
            textBetween = Mid(txt, PosIn + 1, EndPos - PosIn - 1)
        End If
    End Sub


    ''' <summary>
    ''' Rebuilt from bp on each read, so changing bp changes both tags; assigning to these
    ''' properties has no effect.
    ''' </summary>
    Public Property StartLevelTagEnd()
        Get
            Return "</" + bp + ">"
        End Get
        Set(ByVal value)
        End Set
    End Property
    Public Property StartLevelTagStart()
        Get
            Return "<" + bp
        End Get
        Set(ByVal value)
        End Set
    End Property


    Public Property bp()
        Get
            Return _Tag
        End Get
        Set(ByVal value)
            _Tag = CType(value, String)
        End Set
    End Property

    Public Property textBetween() As String
        Get
            Return _textBetween
        End Get
        Set(ByVal value As String)
            _textBetween = value
        End Set
    End Property

    Public Property AttributeText() As String
        Get
            Return _AttributeText
        End Get
        Set(ByVal value As String)
            _AttributeText = value
        End Set
    End Property
End Class

Public Class HTMLHelper
    Public Shared Utl As New System.Web.HttpUtility
    ''' <summary>
    ''' Deletes each "&amp;npsd" and then turns "&amp;amp;" into "&amp;"; no other sequences are
    ''' changed.
    ''' </summary>
    Shared Function ReplaceHTMLChar(ByVal txt As String)
        txt = txt.Replace("&npsd", "")
        txt = txt.Replace("&amp;", "&")
        Return txt
    End Function


    ''' <summary>
    ''' True when the text holds at least two "&lt;/", which ItemSearch reads as a heading wrapping
    ''' another element.
    ''' </summary>
    Shared Function HasInnerTag(ByVal txt As String)
        Dim Pos As Integer = InStr(txt, "</")
        If Pos <> 0 Then
            Dim Pos2 As Integer = InStr(Pos + 1, txt, "</")
            If Pos2 <> 0 Then
                Return True
            End If
        End If
        Return False
    End Function


    ''' <summary>
    ''' Returns the text between the first &gt; and the last "&lt;/", which is the content of the
    ''' outermost element; Result stays Nothing when there is no &gt;.
    ''' </summary>
    Shared Function GetInnerTag(ByVal txt As String)
        Dim Result
        Dim Pos As Integer = InStr(txt, ">")
        If Pos <> 0 Then
            Dim Pos2 As Integer = InStrRev(txt, "</")
            If Pos <> 0 And Pos2 <> 0 Then
                Result = Mid(txt, Pos + 1, Pos2 - Pos - 1)
            End If
        End If
        Return Result
    End Function

    ''' <summary>
    ''' The name ends at the first space or &gt;, whichever comes first after the &lt;. For example,
    ''' &lt;A href=...&gt; gives A, &lt;BR&gt; gives BR and &lt;/P&gt; gives /P, while text with no
    ''' &lt; gives an empty string.
    ''' </summary>
    Shared Function GetTagName(ByVal txt As String)
        Dim Pos As Integer = InStr(txt, "<")
        Dim Result
        If Pos <> 0 Then
            Dim Pos2 As Integer = InStr(Pos + 1, txt, ">")
            Dim Pos3 As Integer = InStr(Pos + 1, txt, " ")
            If Pos3 < Pos2 And Pos3 <> 0 Then
                Result = Mid(txt, Pos + 1, Pos3 - Pos - 1)
            Else
                Result = Mid(txt, Pos + 1, Pos2 - Pos - 1)
            End If
        Else
            Result = ""
        End If
        Return Result
    End Function
    ''' <summary>
    ''' These two map to URL decoding and encoding from HttpUtility, not to HTML entity handling.
    ''' </summary>
    Public Shared Function HTMLToText(ByVal Txt As String) As String
        Return System.Web.HttpUtility.UrlDecode(Txt)
    End Function
    Public Shared Function TextToHtml(ByVal Txt As String) As String
        Return System.Web.HttpUtility.UrlEncode(Txt)
    End Function
End Class

''' <summary>
''' Splits section text into txtBlock pieces for the text outside anchors and a Tag for each &lt;A
''' ... &lt;/A&gt; element, each collection in document order.
''' </summary>
Public Class TextA
    Dim textFull As String
    Dim textparts As New List(Of String)
    Private _Tags As New Tags
    Private _TextBlockItems As New txtBlockItems

    Public Property Tags() As Tags
        Get
            Return _Tags
        End Get
        Set(ByVal value As Tags)
            _Tags = value
        End Set
    End Property
    Sub New()

    End Sub
    Sub New(ByVal txt As String)
        textFull = txt
        analyze()
    End Sub

    ''' <summary>
    ''' The consumed part is cut from textbf after each anchor, so every search restarts at position
    ''' 1. For "ab&lt;A href="x"&gt;c&lt;/A&gt;de", "ab" becomes a block, the anchor through its
    ''' 4-character &lt;/A&gt; becomes a Tag, and "de" becomes the last block. An &lt;A without a
    ''' later &lt;/A&gt; ends the loop, and the text from there on is not stored; empty input yields
    ''' one empty block.
    ''' </summary>
    Sub analyze()
        Dim PosIn As Integer = 1
        Dim PosElementStart As Integer
        Dim PosElementEnd As Integer
        Dim textbf As String = textFull
        Do
            PosElementStart = InStr(PosIn, textbf, "<A")
            If PosElementStart <> 0 Then
                PosElementEnd = InStr(PosElementStart, textbf, "</A>")
                If PosElementEnd = 0 Then Exit Do
                If PosElementStart > 1 Then
                    Dim txtBlock As New txtBlock(Left(textbf, PosElementStart - 1))
                    Me.TextBlockItems.Add(txtBlock)
                End If

                Dim TagItem As New Tag(Mid(textbf, PosElementStart, PosElementEnd - PosElementStart + 4))
                Me.Tags.Add(TagItem)
                textbf = Mid(textbf, PosElementEnd + 4)
                ' Text that ends right after </A> adds no trailing empty block.
                If textbf = "" Then Exit Do
            Else
                Dim txtBlock As New txtBlock(textbf)
                Me.TextBlockItems.Add(txtBlock)
                Exit Do
            End If
        Loop
    End Sub


    Public Property TextBlockItems() As txtBlockItems
        Get
            Return _TextBlockItems
        End Get
        Set(ByVal value As txtBlockItems)
            _TextBlockItems = value
        End Set
    End Property
End Class
Public Class txtBlockItems
    Inherits System.Collections.CollectionBase

    Public Sub Add(ByVal txtBlock As txtBlock)
        List.Add(txtBlock)
    End Sub

    Public Sub Remove(ByVal index As Integer)
        If index > Count - 1 Or index < 0 Then
            Console.WriteLine("Can't add this item")
        Else
            List.RemoveAt(index)
        End If
    End Sub


    ''' <summary>
    ''' Returns the index of the block with the longest textClean, keeping the first one on ties
    ''' because the comparison is strict. It returns -1 when there are no blocks or every cleaned
    ''' text is empty.
    ''' </summary>
    Function MaxLengthItem() As Integer
        Dim Pos As Integer = -1
        Dim maxValue As Integer = 0
        For I = 0 To List.Count - 1
            Dim item As txtBlock = CType(List(I), txtBlock)
            If Len(item.textClean) > maxValue Then
                maxValue = Len(item.textClean)
                Pos = I
            End If
        Next

        Return Pos
    End Function

    Default Public ReadOnly Property Item(ByVal index As Integer) As txtBlock
        Get
            Return CType(List(index), txtBlock)
        End Get
    End Property
End Class
''' <summary>
''' Holds a text fragment and its cleaned form; the Txt constructor fills textClean immediately,
''' while the empty one leaves both Nothing.
''' </summary>
Public Class txtBlock
    Public text As String
    Public textClean As String
    Private _TextCleanBeforeWWW As String

    ''' <summary>
    ''' Recomputed on each read as textClean up to the first "www", or all of it when there is none;
    ''' writes are ignored.
    ''' </summary>
    Public Property TextCleanBeforeWWW()
        Get
            Dim Pos As Integer = InStr(textClean, "www")
            If Pos <> 0 Then
                _TextCleanBeforeWWW = Left(textClean, Pos - 1)
            Else
                _TextCleanBeforeWWW = textClean
            End If
            Return _TextCleanBeforeWWW
        End Get
        Set(ByVal value)

        End Set
    End Property
    Sub New(ByVal Txt As String)
        text = Txt
        removetags()
    End Sub
    Sub New()
    End Sub
    ''' <summary>
    ''' Walks the text tag by tag, keeping BR, EM, P and /EM tags with the text before them, and
    ''' dropping every other tag while keeping its preceding text. For "a&lt;b&gt;c&lt;BR&gt;d" the
    ''' result is "ac&lt;BR&gt;d", and a closing &lt;/P&gt; is named /P and so is dropped. A &lt;
    ''' with no later &gt; ends the walk, and the rest, &lt; included, is kept as is. textClean
    ''' begins as Nothing, which &amp; treats as an empty string.
    ''' </summary>
    Sub removetags()
        Dim PosIn As Integer = 1
        Dim StartPosElement As Integer
        Dim EndPosElement As Integer
        Dim textbf As String = text

        Do
            StartPosElement = InStr(PosIn, textbf, "<")
            If StartPosElement <> 0 Then
                EndPosElement = InStr(StartPosElement + 1, textbf, ">")
                If EndPosElement <> 0 Then
                    Dim Tg As String = HTMLHelper.GetTagName(Mid(textbf, StartPosElement)).ToString
                    ' Uppercasing lets the keep list match either case, so <br> is kept as well.
                    Tg = Tg.ToUpper
                    If Tg <> "BR" AndAlso Tg <> "EM" AndAlso Tg <> "P" AndAlso Tg <> "/EM" Then
                        If StartPosElement > 1 Then
                            textClean = textClean & Left(textbf, StartPosElement - 1)
                        End If
                    Else
                        textClean = textClean & Left(textbf, EndPosElement)
                    End If

                    textbf = Mid(textbf, EndPosElement + 1)
                    If textbf = "" Then Exit Do
                Else
                    textClean = textClean & textbf ' End remaining string
                    Exit Do
                End If
            Else
                textClean = textClean & textbf ' Text so far
                Exit Do
            End If
        Loop

    End Sub
End Class
