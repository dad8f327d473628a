' Builds an RSS 2.0 XML file from one feed root record and its items, can splice in items from a
' second feed, and can upload the result by FTP. Create fetches the root by its id and picks the
' output text encoding from the root's Encoding field. It then writes the channel elements, walks
' the root's items in Sequence order and writes one item element for each. replaceIs escapes '='
' in some values placed into an item's comments string. Any exception is caught and shown in a
' message box, so the caller gets no error back.
Imports System.Data
Imports System.Data.SqlClient
Imports System.Text
Imports System.IO
Imports System.Xml
Imports System.Xml.Xsl
Imports System.Xml.XPath
Imports Crm

Public Class CreateRssFeed
    ''' <summary>
    ''' Replaces every '=' with the #IS# marker so a value placed into a Key=Value comment string
    ''' cannot carry an extra '=' that reads as a separator; for example a=b becomes a#IS#b.
    ''' </summary>
    Function replaceIs(txt As String) As String
        txt = txt.Replace("=", "#IS#")
        Return txt
    End Function
    ''' <summary>
    ''' Writes the feed whose root id is Index to filename, replacing any existing file, and uploads
    ''' it when upload is True. The root and each item are loaded with Fetch before their fields are
    ''' read.
    ''' </summary>
    Public Sub Create(Index As Long, filename As String, upload As Boolean)

        Try
            Dim ClsRssFeedRoot = New ClsRssFeedRoot
            ClsRssFeedRoot.Fetch(Index)
            Dim x As Integer
            Dim settings As XmlWriterSettings = New XmlWriterSettings()
            settings.Indent = True
            ' Maps the root's Encoding name to an encoding. NoEncoding keeps the XmlWriterSettings
            ' default, which is UTF-8, and any unknown name falls back to the system default
            ' encoding.
            Select Case ClsRssFeedRoot.Encoding
                Case "ASCII"
                    settings.Encoding = System.Text.Encoding.ASCII
                Case "NoEncoding"
                Case "Unicode"
                    settings.Encoding = System.Text.Encoding.Unicode
                Case "UTF32"
                    settings.Encoding = System.Text.Encoding.UTF32
                Case "UTF7"
                    settings.Encoding = System.Text.Encoding.UTF7
                Case "UTF8"
                    settings.Encoding = System.Text.Encoding.UTF8
                Case "Default"
                    settings.Encoding = System.Text.Encoding.Default
                Case Else
                    settings.Encoding = System.Text.Encoding.Default
            End Select

            Using writer As XmlWriter = XmlWriter.Create(filename, settings)

                writer.WriteStartElement("rss")
                writer.WriteAttributeString("version", "2.0")
                writer.WriteStartElement("channel")


                ' title, link and description are written even when empty; each optional channel
                ' element after them is written only for a non-empty value.
                writer.WriteElementString("title", ClsRssFeedRoot.title)
                writer.WriteElementString("link", ClsRssFeedRoot.link)
                writer.WriteElementString("description", ClsRssFeedRoot.description)
                If ClsRssFeedRoot.language <> "" Then
                    writer.WriteElementString("language", ClsRssFeedRoot.language)
                End If
                If ClsRssFeedRoot.managingEditor <> "" Then
                    writer.WriteElementString("managingEditor", ClsRssFeedRoot.managingEditor)
                End If
                If ClsRssFeedRoot.webMaster <> "" Then
                    writer.WriteElementString("webMaster", ClsRssFeedRoot.webMaster)
                End If
                If ClsRssFeedRoot.pubDate <> "" Then
                    writer.WriteElementString("pubDate", ClsRssFeedRoot.pubDate)
                End If
                If ClsRssFeedRoot.lastBuildDate <> "" Then
                    writer.WriteElementString("lastBuildDate", ClsRssFeedRoot.lastBuildDate)
                End If
                If ClsRssFeedRoot.category <> "" Then
                    writer.WriteElementString("category", ClsRssFeedRoot.category)
                End If
                If ClsRssFeedRoot.generator <> "" Then
                    writer.WriteElementString("generator", ClsRssFeedRoot.generator)
                End If
                If ClsRssFeedRoot.docs <> "" Then
                    writer.WriteElementString("docs", ClsRssFeedRoot.docs)
                End If

                If ClsRssFeedRoot.cloud <> "" Then
                    writer.WriteElementString("cloud", ClsRssFeedRoot.cloud)
                End If
                If ClsRssFeedRoot.ttl <> "" Then
                    writer.WriteElementString("ttl", ClsRssFeedRoot.ttl)
                End If
                ' The image block is written when any one of its four fields is set, and then all
                ' four child elements are written, empty ones included.
                If ClsRssFeedRoot.image_url <> "" Or ClsRssFeedRoot.image_link <> "" Or ClsRssFeedRoot.image_description <> "" Or ClsRssFeedRoot.image_title <> "" Then
                    writer.WriteStartElement("image")
                    writer.WriteElementString("url", ClsRssFeedRoot.image_url)
                    writer.WriteElementString("link", ClsRssFeedRoot.image_link)
                    writer.WriteElementString("description", ClsRssFeedRoot.image_description)
                    writer.WriteElementString("title", ClsRssFeedRoot.image_title)
                    writer.WriteEndElement()
                End If

                If ClsRssFeedRoot.rating <> "" Then
                    writer.WriteElementString("rating", ClsRssFeedRoot.rating)
                End If
                If ClsRssFeedRoot.textInput <> "" Then
                    writer.WriteElementString("textInput", ClsRssFeedRoot.textInput)
                End If
                If ClsRssFeedRoot.skipHours <> "" Then
                    writer.WriteElementString("skipHours", ClsRssFeedRoot.skipHours)
                End If
                If ClsRssFeedRoot.skipDays <> "" Then
                    writer.WriteElementString("skipDays", ClsRssFeedRoot.skipDays)
                End If
                Dim ClsRssFeedItem1 = New ClsRssFeedItem
                Dim ClsRssFeedItem2 = New ClsRssFeedItem

                Dim MergeOrNot As Boolean
                Dim RecordCount As Integer
                Dim FetchedRecord As Integer
                Dim ItemCount As Integer
                Dim ResultclsRssFeedItem2 As DataView = Nothing

                ' Merging is set up only when a merge feed title is named, MergeSequence is
                ' positive, a root with that exact title exists and it has at least one item;
                ' otherwise MergeOrNot stays False and only this feed's items are written. Single
                ' quotes in the title are doubled so the filter expression stays valid.
                If ClsRssFeedRoot.MergeFeed <> "" AndAlso ClsRssFeedRoot.MergeSequence > 0 Then
                    Dim ClsRssFeedRoot1 = New ClsRssFeedRoot
                    Dim ResultclsRssFeedRoot1 As DataView = ClsRssFeedRoot1.GetListRssFeedRoot("title='" & Replace(ClsRssFeedRoot.MergeFeed, "'", "''") & "'")
                    If ResultclsRssFeedRoot1.Count > 0 Then
                        ResultclsRssFeedItem2 = ClsRssFeedItem2.GetListRssFeedItem("RssFeedRootId =" & CStr(ResultclsRssFeedRoot1(0)("RssFeedRootId")))
                        If ResultclsRssFeedItem2.Count > 0 Then
                            ResultclsRssFeedItem2.Sort = "Sequence"
                            MergeOrNot = True
                            ' RecordCount is the number of own items written before each merged
                            ' item.
                            RecordCount = CInt(ClsRssFeedRoot.MergeSequence)
                        End If
                    End If
                End If
                Dim ResultclsRssFeedItem As DataView = ClsRssFeedItem1.GetListRssFeedItem("RssFeedRootId =" & Index.ToString)
                ResultclsRssFeedItem.Sort = "Sequence"

                ' While merging, after every RecordCount own items one merged item is written in
                ' place of the own item at x, and x is stepped back so that own item is written on
                ' the next pass. Example with MergeSequence 2, own items A B C D and merged M1 M2:
                ' A, B, M1, C, D; M2 is not written because a merged item is only emitted before a
                ' further own item. Merging stops once every merged item is used.
                For x = 0 To ResultclsRssFeedItem.Count - 1
                    If MergeOrNot Then

                        If ItemCount = RecordCount Then
                            x -= 1
                            ClsRssFeedItem1.Fetch(ResultclsRssFeedItem2(FetchedRecord)("RssFeedItemID"))
                            FetchedRecord += 1
                            ItemCount = 0
                            If FetchedRecord > ResultclsRssFeedItem2.Count - 1 Then
                                MergeOrNot = False
                            End If
                        Else
                            ClsRssFeedItem1.Fetch(ResultclsRssFeedItem(x)("RssFeedItemID"))
                            ItemCount += 1
                        End If
                    Else
                        ClsRssFeedItem1.Fetch(ResultclsRssFeedItem(x)("RssFeedItemID"))
                    End If

                    writer.WriteStartElement("item")
                    writer.WriteElementString("title", ClsRssFeedItem1.title)
                    writer.WriteElementString("link", ClsRssFeedItem1.link)
                    writer.WriteStartElement("description")
                    ' The description goes into a CDATA section so markup in it is kept as literal
                    ' text rather than escaped.
                    writer.WriteCData(ClsRssFeedItem1.description)
                    writer.WriteEndElement()
                    writer.WriteElementString("author", ClsRssFeedItem1.author)
                    writer.WriteElementString("category", ClsRssFeedItem1.category)

                    ' Line breaks in a stored comments value become commas so it reads as one
                    ' comma-separated list.
                    If InStr(1, ClsRssFeedItem1.comments, vbCrLf) Then
                        ClsRssFeedItem1.comments = Replace(ClsRssFeedItem1.comments, vbCrLf, ",")
                    End If


                    ' With no stored comments, a string is built from the item's display settings
                    ' as Key=Value pairs, each ending in a comma, and only for settings that
                    ' differ from their empty, zero or False state (ItemVisible is listed only
                    ' when False). Example: Keep set and FontSizeText 12 give
                    ' Keep=True,FontSizeText=12,. If no setting applies, an empty comments element
                    ' is still written.
                    If ClsRssFeedItem1.comments = "" Then
                        Dim comment As String = ""
                        If ClsRssFeedItem1.ReadInvisible Then
                            comment &= "ReadWidth=0,"
                        End If
                        If ClsRssFeedItem1.Keep Then
                            comment &= "Keep=True,"
                        End If
                        If ClsRssFeedItem1.FontColor <> "" Then
                            comment &= "FontColor=" & ClsRssFeedItem1.FontColor & ","
                        End If
                        If ClsRssFeedItem1.FontSizeText <> 0 Then
                            comment &= "FontSizeText=" & ClsRssFeedItem1.FontSizeText.ToString & ","
                        End If
                        If ClsRssFeedItem1.ItemVisible = False Then
                            comment &= "ItemVisible=False,"
                        End If
                        If ClsRssFeedItem1.ItemBorder <> 0 Then
                            comment &= "ItemBorder=" & ClsRssFeedItem1.ItemBorder.ToString & ","
                        End If
                        If ClsRssFeedItem1.ItemBorderColor <> "" Then
                            comment &= "ItemBorderColor=" & ClsRssFeedItem1.ItemBorderColor.ToString & ","
                        End If
                        If ClsRssFeedItem1.ItemBorderBackground <> "" Then
                            comment &= "ItemBorderBackground=" & ClsRssFeedItem1.ItemBorderBackground.ToString & ","
                        End If
                        If ClsRssFeedItem1.ItemImage <> "" Then
                            ' ItemImage, ImageSource, ExpanderFeedUrl and ExpanderTitle pass
                            ' through replaceIs because such values, URLs with query strings
                            ' especially, may contain '='.
                            comment &= "ItemImage=" & replaceIs(ClsRssFeedItem1.ItemImage.ToString) & ","
                        End If
                        If ClsRssFeedItem1.TargetLink <> "" Then
                            comment &= "TargetLink=" & ClsRssFeedItem1.TargetLink.ToString & ","
                        End If


                        If ClsRssFeedItem1.ImageSource <> "" Then
                            comment &= "ImageSource=" & replaceIs(ClsRssFeedItem1.ImageSource.ToString) & ","
                        End If
                        If ClsRssFeedItem1.FillUniform Then
                            comment &= "FillUniform=True,"
                        End If
                        If ClsRssFeedItem1.ExpanderExpanded Then
                            comment &= "ExpanderExpanded=True,"
                        End If
                        If ClsRssFeedItem1.ExpanderFeedUrl <> "" Then
                            comment &= "ExpanderFeedUrl=" & replaceIs(ClsRssFeedItem1.ExpanderFeedUrl.ToString) & ","
                        End If
                        If ClsRssFeedItem1.ExpanderTitle <> "" Then
                            comment &= "ExpanderTitle=" & replaceIs(ClsRssFeedItem1.ExpanderTitle.ToString) & ","
                        End If
                        If ClsRssFeedItem1.ExpanderWebService Then
                            comment &= "ExpanderWebService=True,"
                        End If
                        If ClsRssFeedItem1.ExpandeEncode <> "" Then
                            comment &= "ExpandeEncode=" & ClsRssFeedItem1.ExpandeEncode & ","
                        End If
                        writer.WriteElementString("comments", comment)
                    Else
                        writer.WriteElementString("comments", ClsRssFeedItem1.comments)
                    End If

                    If ClsRssFeedItem1.enclosure <> "" Then
                        writer.WriteElementString("enclosure", ClsRssFeedItem1.enclosure)
                    End If
                    If ClsRssFeedItem1.guid <> "" Then
                        writer.WriteElementString("guid", ClsRssFeedItem1.guid)
                    End If
                    If ClsRssFeedItem1.pubDate <> "" Then
                        writer.WriteElementString("pubDate", ClsRssFeedItem1.pubDate)
                    End If
                    If ClsRssFeedItem1.source <> "" Then
                        writer.WriteElementString("source", ClsRssFeedItem1.source)
                    End If

                    writer.WriteEndElement() 'item
                Next
                writer.WriteEndElement() ' channel
                writer.WriteEndElement() ' rss
                ' The writer is flushed and closed here, before End Using, so the file is complete
                ' and released before it is uploaded.
                writer.Flush()
                writer.Close()

                ' The FTP address gets a trailing slash if it lacks one and the local file name is
                ' appended, so feed.xml goes to address/feed.xml. The upload shows progress UI and
                ' uses a very long connection timeout in milliseconds, and a confirmation box
                ' follows.
                If upload Then
                    Dim url As String = options.FTPAddress
                    If Right(url, 1) <> "/" Then
                        url = url & "/"
                    End If
                    My.Computer.Network.UploadFile(filename, url & IO.Path.GetFileName(filename), options.Logon, options.Pswd, True, 1000000000)
                    NorviTia.clsMessageBox.MessageBoxOK("Rss Feed " & filename & " uploaded to server ", "Albatross Rss")
                End If
            End Using
        Catch ex As Exception
            ' Errors from loading, writing or uploading are only shown to the user, not rethrown.
            MsgBox("Error Creation Rss Feed: " & ex.Message, MsgBoxStyle.Exclamation, "Error")
        End Try
    End Sub
End Class
