' Loads an RSS or Atom feed into channel-level string properties plus a list of RssFeedItem
' objects, and writes the item list back out as XML to application isolated storage. The
' parameterized constructor builds an XmlReader over an embedded resource, an XML string or a
' local file. It then walks the nodes once, remembering the last element name so each following
' text or CDATA node can be routed to the matching field. Elements named item or entry open a new
' RssFeedItem, which is numbered in document order and appended to ColRssFeed when its closing tag
' arrives. Save serializes only the item list to the store file named by FileName, and
' GetItemsWithThisIndex maps an item's Index back to its current list position.
Imports System.Collections.Generic
Imports System.Xml
Imports System.IO
Imports System.IO.IsolatedStorage

Public Class ClsRssFeed

    ''' <summary>
    ''' Name of the isolated-storage file Save writes to; the localFile constructor path also sets
    ''' it to the path it read from, and no other branch assigns it.
    ''' </summary>
    Public FileName As String
    ''' <summary>
    ''' Only the XMLString/filestream constructor branch assigns this, and it stores XMLString for
    ''' both of those source kinds.
    ''' </summary>
    Public CurrentLocation As SourceXML

    ''' <summary>
    ''' Starts as an empty list, so a feed built with the parameterless constructor can be filled
    ''' and saved without creating the list first.
    ''' </summary>
    Private _RssFeed As New List(Of RssFeedItem)

    ''' <summary>
    ''' Declared without a return type and never returns a value, so callers receive Nothing; a
    ''' failure to open or write the file surfaces as an exception.
    ''' </summary>
    Public Function Save()
        Dim File As IsolatedStorageFileStream
        Dim Store As IsolatedStorageFile


        Store = IsolatedStorageFile.GetUserStoreForApplication
        ' FileMode.Create truncates an existing file of the same name, so each save fully replaces
        ' the previous item list rather than appending to it.
        File = New IsolatedStorageFileStream(FileName, FileMode.Create, Store)


        ' The nested Using blocks dispose the XmlWriter before the stream, so buffered XML is
        ' pushed into the file before the file is closed.
        Using File
            Dim settings As New XmlWriterSettings()
            Dim i As Integer


            settings.Indent = True

            Using writer As XmlWriter = XmlWriter.Create(File, settings)

                ' Output shape is RootRssFeed > items > one RssFeed element per item; channel
                ' properties such as title or ttl are not written.
                writer.WriteStartElement("RootRssFeed")

                writer.WriteStartElement("items")
                ' Iterates whatever list ColRssFeed currently holds, in list order; an empty list
                ' still yields the root and an empty items element.
                For i = 0 To ColRssFeed.Count - 1
                    writer.WriteStartElement("RssFeed")
                    ' Twelve child elements per item, with values passed straight to
                    ' WriteElementString; Read and exists are the same custom fields the parser
                    ' recognizes under those names.
                    writer.WriteElementString("Read", ColRssFeed.Item(i).Read)
                    writer.WriteElementString("i_title", ColRssFeed.Item(i).i_title)
                    writer.WriteElementString("i_link", ColRssFeed.Item(i).i_link)
                    writer.WriteElementString("i_description", ColRssFeed.Item(i).i_description)
                    writer.WriteElementString("author", ColRssFeed.Item(i).author)
                    writer.WriteElementString("i_category", ColRssFeed.Item(i).i_category)
                    writer.WriteElementString("comments", ColRssFeed.Item(i).comments)
                    writer.WriteElementString("enclosure", ColRssFeed.Item(i).enclosure)
                    writer.WriteElementString("guid", ColRssFeed.Item(i).guid)
                    writer.WriteElementString("i_pubDate", ColRssFeed.Item(i).i_pubDate)
                    writer.WriteElementString("source", ColRssFeed.Item(i).source)
                    writer.WriteElementString("exists", ColRssFeed.Item(i).exists)
                    writer.WriteEndElement()
                Next

                ' The first EndElement closes items and the second closes RootRssFeed, matching
                ' the two start calls in reverse order.
                writer.WriteEndElement()

                writer.WriteEndElement()
                writer.Flush()

                Dim str As String = writer.ToString()

            End Using

        End Using

    End Function

    ''' <summary>
    ''' Leaves every channel property at its empty-string default, ImageWidth at 0 and the item list
    ''' empty.
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' XmlFileName is a resource URI, an XML document text or a disk path depending on source; the
    ''' parse is a single forward pass, and the index counter i starts at 0.
    ''' </summary>
    Public Sub New(ByVal XmlFileName As String, ByVal source As SourceXML)
        Dim reader As System.Xml.XmlReader
        Dim Found As Boolean
        Dim IsAtom As Boolean
        Dim i As Integer
        Dim tmp As Integer
        Dim NodeName As String
        Dim item As RssFeedItem
        Dim sr As StreamReader
        Dim s As String
        Dim settings As XmlReaderSettings

        Found = False
        IsAtom = False

        Select Case source
            Case SourceXML.EmbeddedFile
                ' The name is treated as a relative URI into the application's packaged resources.
                reader = XmlReader.Create(Windows.Application.GetResourceStream(New Uri(XmlFileName, UriKind.Relative)).Stream)
            Case SourceXML.XMLString, SourceXML.filestream
                settings = New XmlReaderSettings()
                ' DTDs are allowed so feeds that declare one still parse, while the null resolver
                ' stops external DTDs or entities from being fetched.
                settings.ProhibitDtd = False
                settings.XmlResolver = Nothing
                'handle xml with encoding problems
                tmp = InStr(1, XmlFileName, "<")
                ' Strips anything before the first "<": for "ab<rss>" InStr returns 3 and Mid
                ' keeps "<rss>". A return of 0 (no "<") or 1 (already at the start) leaves the
                ' text unchanged.
                If tmp > 1 Then
                    XmlFileName = Mid(XmlFileName, tmp)
                End If
              
                ' XmlFileName here holds the document text itself, so it is read through a
                ' StringReader rather than opened as a file.
                Dim c As New StringReader(XmlFileName)

                reader = XmlReader.Create(c, settings)


                CurrentLocation = SourceXML.XMLString
            Case SourceXML.localFile
                ' The whole file is read into memory and closed before parsing, so the file handle
                ' is not held while the XML is walked.
                FileName = XmlFileName
                sr = New StreamReader(XmlFileName)
                s = sr.ReadToEnd
                sr.Close()
                Dim c As New StringReader(s)

                reader = XmlReader.Create(c)
                
        End Select

        Using reader
            ' NodeName holds the most recent start tag's name and is not cleared at end tags; text
            ' and CDATA nodes are matched against it without regard to the parent element.
            NodeName = ""
            While reader.Read
                Select Case reader.NodeType
                    ' CDATA is honored only inside an item and only for title, description and
                    ' link; those values are stored as-is, without the Replace10 pass applied to
                    ' text nodes.
                    Case System.Xml.XmlNodeType.CDATA
                        If Found Then
                            If NodeName = "title" Then
                                item.i_title = reader.Value
                            End If
                            If NodeName = "description" Then
                                item.i_description = reader.Value
                            End If
                            If NodeName = "link" Then
                                item.i_link = reader.Value
                            End If
                        End If
                    Case System.Xml.XmlNodeType.Element
                        NodeName = reader.Name
                        ' Found never resets once the first item or entry is seen, so any
                        ' channel-level element that appears after the first item is treated as an
                        ' item field.
                        If NodeName = "item" Or NodeName = "entry" Then
                            Found = True
                            If NodeName = "entry" Then
                                IsAtom = True
                            End If
                            item = New RssFeedItem
                            ' Index records document order: the first item gets 0, the second 1
                            ' and so on, independent of later reordering of ColRssFeed.
                            item.Index = i
                            i = i + 1
                        End If
                        ' Atom links carry the URL in the href attribute rather than in element
                        ' text, so they are read here at the start tag.
                        If IsAtom = True And NodeName = "link" Then
                            If Found Then
                                If item.i_link = "" Then
                                    ' Only the first qualifying link per entry is kept; links
                                    ' whose type is application/atom+xml (compared
                                    ' case-insensitively) are skipped as feed links rather than
                                    ' page links.
                                    If reader.GetAttribute("type") Is Nothing OrElse reader.GetAttribute("type").ToUpper <> "application/atom+xml".ToUpper Then
                                        item.i_link = reader.GetAttribute("href")
                                        ' A root-relative href is made absolute only when
                                        ' XmlFileName contains the host checked below; for string
                                        ' sources that test runs over the XML text itself, and
                                        ' other relative links stay unchanged.
                                        If Left(item.i_link, 1) = "/" Then
                                            If InStr(XmlFileName.ToUpper, "FACEBOOK.COM") > 0 Then
                                                item.i_link = ("http://www.facebook.com") & item.i_link
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If

                    Case System.Xml.XmlNodeType.Text
                        ' Text before the first item fills the channel properties; since names are
                        ' matched without their parent, a title inside a channel image element
                        ' also overwrites title.
                        If Found = False Then  'channel fields
                            Select Case NodeName

                                Case "title"
                                    Me.title = TextUtilities.Replace10(reader.Value)
                                Case "link"
                                    Me.link = TextUtilities.Replace10(reader.Value)
                                Case "description"
                                    Me.description = TextUtilities.Replace10(reader.Value)
                                Case "language"
                                    Me.language = TextUtilities.Replace10(reader.Value)
                                Case "managingEditor"
                                    Me.managingEditor = TextUtilities.Replace10(reader.Value)
                                Case "webMaster"
                                    Me.webMaster = TextUtilities.Replace10(reader.Value)
                                Case "pubDate"
                                    Me.pubDate = TextUtilities.Replace10(reader.Value)
                                Case "lastBuildDate"
                                    Me.lastBuildDate = TextUtilities.Replace10(reader.Value)
                                Case "category"
                                    Me.category = TextUtilities.Replace10(reader.Value)
                                Case "generator"
                                    Me.generator = TextUtilities.Replace10(reader.Value)
                                Case "docs"
                                    Me.docs = TextUtilities.Replace10(reader.Value)
                                Case "cloud"
                                    Me.cloud = TextUtilities.Replace10(reader.Value)
                                Case "ttl"
                                    Me.ttl = TextUtilities.Replace10(reader.Value)
                                ' The channel image's url child is the only url element mapped,
                                ' and it lands in image_url.
                                Case "url"
                                    Me.image_url = TextUtilities.Replace10(reader.Value)
                                Case "image_link"
                                    Me.image_link = TextUtilities.Replace10(reader.Value)
                                Case "image_description"
                                    Me.image_description = TextUtilities.Replace10(reader.Value)
                                Case "image_title"
                                    Me.image_title = TextUtilities.Replace10(reader.Value)
                                Case "rating"
                                    Me.rating = TextUtilities.Replace10(reader.Value)
                                Case "textInput"
                                    Me.textInput = TextUtilities.Replace10(reader.Value)
                                Case "skipHours"
                                    Me.skipHours = TextUtilities.Replace10(reader.Value)
                                Case "skipDays"
                                    Me.skipDays = TextUtilities.Replace10(reader.Value)
                                Case "ImageWidth"
                                    Me.ImageWidth = TextUtilities.Replace10(reader.Value)
                            End Select
                        Else    'item fields
                            ' Each case overwrites the field, so if an element name repeats within
                            ' one item, the last text node wins.
                            Select Case NodeName

                                Case "Read" 'custom field
                                    item.Read = TextUtilities.Replace10(reader.Value)
                                Case "title"
                                    item.i_title = TextUtilities.Replace10(reader.Value)
                                Case "link"
                                    item.i_link = TextUtilities.Replace10(reader.Value)
                                ' Two names map to one field so RSS and Atom share it: description
                                ' or Atom summary, and below pubDate or Atom updated.
                                Case "description", "summary"
                                    item.i_description = TextUtilities.Replace10(reader.Value)
                                Case "author"
                                    item.author = TextUtilities.Replace10(reader.Value)
                                Case "category"
                                    item.i_category = TextUtilities.Replace10(reader.Value)
                                Case "comments"
                                    ' Comments is the only item field stored without the Replace10
                                    ' pass.
                                    item.comments = reader.Value
                                Case "enclosure"
                                    item.enclosure = TextUtilities.Replace10(reader.Value)
                                Case "guid"
                                    item.guid = TextUtilities.Replace10(reader.Value)
                                Case "pubDate", "updated"
                                    item.i_pubDate = TextUtilities.Replace10(reader.Value)
                                Case "source"
                                    item.source = TextUtilities.Replace10(reader.Value)
                                Case "exists" 'custom field
                                    item.exists = TextUtilities.Replace10(reader.Value)
                            End Select

                        End If

                    Case System.Xml.XmlNodeType.EndElement
                        ' The item is added only when its closing tag is reached, so an item cut
                        ' off by truncated XML is not appended.
                        If reader.Name = "item" Or reader.Name = "entry" Then
                            ColRssFeed.Add(item)
                        End If
                End Select

            End While
        End Using

        reader.Close()
    End Sub

    ''' <summary>
    ''' Linear search returning the list position of the first item whose Index matches, or -1 when
    ''' none does; positions and Index values differ once the list is filtered, reordered or
    ''' replaced.
    ''' </summary>
    Public Function GetItemsWithThisIndex(ByVal index As Integer) As Integer
        Dim i As Integer

        For i = 0 To ColRssFeed.Count - 1

            If ColRssFeed(i).Index = index Then
                Return i
            End If

        Next

        Return -1

    End Function


    ''' <summary>
    ''' Exposes the backing list itself; the setter swaps it out entirely, and Save and
    ''' GetItemsWithThisIndex then work on the new list.
    ''' </summary>
    Public Property ColRssFeed() As List(Of RssFeedItem)
        Get
            Return _RssFeed
        End Get
        Set(ByVal value As List(Of RssFeedItem))
            _RssFeed = value
        End Set
    End Property

    ''' <summary>
    ''' Every string backing field starts as "", so a channel element absent from the feed reads
    ''' back as an empty string rather than Nothing.
    ''' </summary>
    Private _title As String = ""
    Public Property title() As String
        Get
            Return _title
        End Get
        Set(ByVal value As String)
            _title = value
        End Set
    End Property

    Private _link As String = ""
    Public Property link() As String
        Get
            Return _link
        End Get
        Set(ByVal value As String)
            _link = value
        End Set
    End Property

    Private _description As String = ""
    Public Property description() As String
        Get
            Return _description
        End Get
        Set(ByVal value As String)
            _description = value
        End Set
    End Property

    Private _language As String = ""
    Public Property language() As String
        Get
            Return _language
        End Get
        Set(ByVal value As String)
            _language = value
        End Set
    End Property

    Private _managingEditor As String = ""
    Public Property managingEditor() As String
        Get
            Return _managingEditor
        End Get
        Set(ByVal value As String)
            _managingEditor = value
        End Set
    End Property

    Private _webMaster As String = ""
    Public Property webMaster() As String
        Get
            Return _webMaster
        End Get
        Set(ByVal value As String)
            _webMaster = value
        End Set
    End Property

    Private _pubDate As String = ""
    Public Property pubDate() As String
        Get
            Return _pubDate
        End Get
        Set(ByVal value As String)
            _pubDate = value
        End Set
    End Property

    Private _lastBuildDate As String = ""
    Public Property lastBuildDate() As String
        Get
            Return _lastBuildDate
        End Get
        Set(ByVal value As String)
            _lastBuildDate = value
        End Set
    End Property

    Private _category As String = ""
    Public Property category() As String
        Get
            Return _category
        End Get
        Set(ByVal value As String)
            _category = value
        End Set
    End Property

    Private _generator As String = ""
    Public Property generator() As String
        Get
            Return _generator
        End Get
        Set(ByVal value As String)
            _generator = value
        End Set
    End Property

    Private _docs As String = ""
    Public Property docs() As String
        Get
            Return _docs
        End Get
        Set(ByVal value As String)
            _docs = value
        End Set
    End Property

    Private _cloud As String = ""
    Public Property cloud() As String
        Get
            Return _cloud
        End Get
        Set(ByVal value As String)
            _cloud = value
        End Set
    End Property

    Private _ttl As String = ""
    Public Property ttl() As String
        Get
            Return _ttl
        End Get
        Set(ByVal value As String)
            _ttl = value
        End Set
    End Property

    Private _image_url As String = ""
    Public Property image_url() As String
        Get
            Return _image_url
        End Get
        Set(ByVal value As String)
            _image_url = value
        End Set
    End Property

    Private _image_link As String = ""
    Public Property image_link() As String
        Get
            Return _image_link
        End Get
        Set(ByVal value As String)
            _image_link = value
        End Set
    End Property

    Private _image_description As String = ""
    Public Property image_description() As String
        Get
            Return _image_description
        End Get
        Set(ByVal value As String)
            _image_description = value
        End Set
    End Property

    Private _image_title As String = ""
    Public Property image_title() As String
        Get
            Return _image_title
        End Get
        Set(ByVal value As String)
            _image_title = value
        End Set
    End Property

    Private _rating As String = ""
    Public Property rating() As String
        Get
            Return _rating
        End Get
        Set(ByVal value As String)
            _rating = value
        End Set
    End Property

    Private _textInput As String = ""
    Public Property textInput() As String
        Get
            Return _textInput
        End Get
        Set(ByVal value As String)
            _textInput = value
        End Set
    End Property

    Private _skipHours As String = ""
    Public Property skipHours() As String
        Get
            Return _skipHours
        End Get
        Set(ByVal value As String)
            _skipHours = value
        End Set
    End Property

    Private _skipDays As String = ""
    Public Property skipDays() As String
        Get
            Return _skipDays
        End Get
        Set(ByVal value As String)
            _skipDays = value
        End Set
    End Property

    ''' <summary>
    ''' Defaults to 0 when the feed has no ImageWidth element; parsed text for it is assigned to
    ''' this Long.
    ''' </summary>
    Private _ImageWidth As Long = 0

    Public Property ImageWidth() As Long
        Get
            Return _ImageWidth
        End Get
        Set(ByVal Value As Long)
            _ImageWidth = Value
        End Set
    End Property


End Class
