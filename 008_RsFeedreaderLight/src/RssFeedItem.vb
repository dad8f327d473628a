''' <summary>
''' One item or entry of a feed: the fields ClsRssFeed reads and writes, and the look FeedList gives
''' it. Strings start as "", like the channel fields of ClsRssFeed.
''' </summary>
Public Class RssFeedItem

    Property i_title As String = ""
    Property i_link As String = ""
    Property i_description As String = ""
    Property i_category As String = ""
    Property i_pubDate As String = ""
    Property author As String = ""
    Property comments As String = ""
    Property enclosure As String = ""
    Property guid As String = ""
    Property source As String = ""
    Property exists As Boolean
    Property Read As Boolean
    Property Index As Integer
    Property Keep As Boolean
    Property TargetLink As String = ""

    ''' <summary>
    ''' The description FeedList shows and searches.
    ''' </summary>
    ReadOnly Property Description2 As String
        Get
            Return i_description
        End Get
    End Property

    Property FontColor As SolidColorBrush
    Property ColorLink As SolidColorBrush
    Property ColorAutor As SolidColorBrush
    Property ColorDate As SolidColorBrush
    Property ColorDescription As SolidColorBrush
    Property ItemBorderColor As SolidColorBrush
    Property ItemBorderBackground As SolidColorBrush
    Property ItemBorder As Thickness
    Property FontSizeText As Double
    Property FontBold As FontWeight
    Property ReadWidth As Double
    Property ItemWidth As Double
    Property ItemGlobalVisible As Double
    Property Descriptionheight As Double
    Property VisibleDate As Double
    Property VisibleAutor As Double
    Property VisibleBoxDateAuthor As Visibility = Visibility.Collapsed
    Property DescriptionVisible As Visibility = Visibility.Collapsed
    Property ImageVisible As Visibility = Visibility.Collapsed
    Property ExpanderVisible As Visibility = Visibility.Collapsed
    Property ItemImage As String = ""
    Property ItemImageHeight As Double
    Property ItemImageWidth As Double
    Property ImageSource As String = ""
    Property ImageMargin As Double
    Property ImageStretch As Stretch = Stretch.Uniform
    Property FillUniform As Boolean
    Property ExpanderFeedUrl As String = ""
    Property ExpanderTitle As String = ""

    ''' <summary>
    ''' Reads the "Key=Value," list that the feed builder writes into comments and sets the item's
    ''' look from it. A "=" inside a value comes as "#IS#". Anything that is not such a pair, as
    ''' the link a feed usually puts in comments, and any key the item has no field for, is passed
    ''' over.
    ''' </summary>
    Public Sub FillinExtraField()
        Dim pos As Integer
        Dim key As String
        Dim value As String

        For Each part As String In Split(comments, ",")
            pos = InStr(part, "=")
            If pos > 0 Then
                key = Trim(Left(part, pos - 1))
                value = TextUtilities.replaceIs(Trim(Mid(part, pos + 1)))
                Select Case key
                    Case "ReadWidth"
                        ReadWidth = CDbl(value)
                    Case "Keep"
                        Keep = TextUtilities.ConvertToBoolaen(value)
                    Case "FontColor"
                        FontColor = New SolidColorBrush(ColorName.GetColorFromString(value))
                    Case "FontSizeText"
                        FontSizeText = CDbl(value)
                    Case "ItemVisible"
                        If TextUtilities.ConvertToBoolaen(value) = False Then
                            ItemGlobalVisible = 0
                        End If
                    Case "ItemBorder"
                        ItemBorder = New Thickness(CDbl(value))
                    Case "ItemBorderColor"
                        ItemBorderColor = New SolidColorBrush(ColorName.GetColorFromString(value))
                    Case "ItemBorderBackground"
                        ItemBorderBackground = New SolidColorBrush(ColorName.GetColorFromString(value))
                    Case "ItemImage"
                        ItemImage = value
                    Case "TargetLink"
                        TargetLink = value
                    Case "ImageSource"
                        ImageSource = value
                    Case "FillUniform"
                        FillUniform = TextUtilities.ConvertToBoolaen(value)
                    Case "ExpanderFeedUrl"
                        ExpanderFeedUrl = value
                    Case "ExpanderTitle"
                        ExpanderTitle = value
                End Select
            End If
        Next
    End Sub

End Class
