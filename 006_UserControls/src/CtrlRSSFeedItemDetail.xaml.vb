' A WPF form that adds a new RSS feed item or edits an existing one. The host assigns RssFeedItem
' (and then ConnectionString, which writes into it) and calls ShowForAddNew or ShowForUpdate;
' these set the mode, prepare the record and copy its fields into the controls. save validates the
' two required fields, copies the controls back onto the record, and calls AddNew or Update
' according to the mode, then SaveAll. OK raises HideScreenOk with the saved id. New saves and
' resets the form for another add, and after that Cancel also reports the last saved id instead of
' cancelling.
Imports System.Windows
Imports System.Windows.Controls
Imports Crm
Imports NorviTia

Partial Public Class CtrlRssFeedItemDetail
    Inherits UserControl
    ''' <summary>
    ''' Raised after a successful save, or by Cancel once New has saved at least one item. It
    ''' carries the item's id.
    ''' </summary>
    Public Event HideScreenOk(ByVal RssFeedItemID As Long)
    Public Event HideScreenCancel()
    Private Enum Mode
        Update = 1
        Addnew = 2
    End Enum
    ''' <summary>
    ''' Stays at its default of 0 until ShowForAddNew or ShowForUpdate runs, and 0 matches neither
    ''' case in save's Select.
    ''' </summary>
    Dim status As Mode
    ''' <summary>
    ''' Noun placed in the form title: with "item", adding shows "Add new item" and updating a
    ''' record titled "News" shows "Update item News".
    ''' </summary>
    Public WordObject As String = ""

    Sub New()
        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub
    Private _RssFeedItem As ClsRssFeedItem
    Public Property RssFeedItem() As ClsRssFeedItem
        Get
            Return _RssFeedItem
        End Get
        Set(ByVal value As ClsRssFeedItem)
            _RssFeedItem = value
        End Set
    End Property
    Private _RssFeedItemID As Long
    Public Property RssFeedItemID() As Long
        Get
            Return _RssFeedItemID
        End Get
        Set(ByVal value As Long)
            _RssFeedItemID = value
        End Set
    End Property
    ''' <summary>
    ''' Keys are property names, compared case-sensitively by the Hashtable, so "Title" would not
    ''' match the "title" check in Correction.
    ''' </summary>
    Public DefaulValues As New Hashtable
    ''' <summary>
    ''' Copies each value found in DefaulValues onto the property of the same name. Properties whose
    ''' key is absent keep the value they already had, which is the cleared value when called from
    ''' ShowForAddNew.
    ''' </summary>
    Public Sub Correction()
        If DefaulValues.ContainsKey("RssFeedItemID") Then RssFeedItem.RssFeedItemID = DefaulValues.Item("RssFeedItemID")
        If DefaulValues.ContainsKey("RssFeedRootID") Then RssFeedItem.RssFeedRootID = DefaulValues.Item("RssFeedRootID")
        If DefaulValues.ContainsKey("Read") Then RssFeedItem.Read = DefaulValues.Item("Read")
        If DefaulValues.ContainsKey("title") Then RssFeedItem.title = DefaulValues.Item("title")
        If DefaulValues.ContainsKey("link") Then RssFeedItem.link = DefaulValues.Item("link")
        If DefaulValues.ContainsKey("description") Then RssFeedItem.description = DefaulValues.Item("description")
        If DefaulValues.ContainsKey("author") Then RssFeedItem.author = DefaulValues.Item("author")
        If DefaulValues.ContainsKey("category") Then RssFeedItem.category = DefaulValues.Item("category")
        If DefaulValues.ContainsKey("enclosure") Then RssFeedItem.enclosure = DefaulValues.Item("enclosure")
        If DefaulValues.ContainsKey("guid") Then RssFeedItem.guid = DefaulValues.Item("guid")
        If DefaulValues.ContainsKey("pubDate") Then RssFeedItem.pubDate = DefaulValues.Item("pubDate")
        If DefaulValues.ContainsKey("source") Then RssFeedItem.source = DefaulValues.Item("source")
        If DefaulValues.ContainsKey("exists") Then RssFeedItem.exists = DefaulValues.Item("exists")
        If DefaulValues.ContainsKey("CvDate") Then RssFeedItem.CvDate = DefaulValues.Item("CvDate")
        If DefaulValues.ContainsKey("CVTime") Then RssFeedItem.CVTime = DefaulValues.Item("CVTime")
        If DefaulValues.ContainsKey("Speak") Then RssFeedItem.Speak = DefaulValues.Item("Speak")
        If DefaulValues.ContainsKey("Sequence") Then RssFeedItem.Sequence = DefaulValues.Item("Sequence")
        ' The value goes through ToString into the Guid constructor, so either a Guid or its
        ' string form works; a string not in Guid format throws here.
        If DefaulValues.ContainsKey("RssFeedID") Then RssFeedItem.RssFeedID = New Guid(DefaulValues.Item("RssFeedID").ToString)
        If DefaulValues.ContainsKey("FontColor") Then RssFeedItem.FontColor = DefaulValues.Item("FontColor")
        If DefaulValues.ContainsKey("FontSizeText") Then RssFeedItem.FontSizeText = DefaulValues.Item("FontSizeText")
        If DefaulValues.ContainsKey("ItemBorder") Then RssFeedItem.ItemBorder = DefaulValues.Item("ItemBorder")
        If DefaulValues.ContainsKey("ItemBorderColor") Then RssFeedItem.ItemBorderColor = DefaulValues.Item("ItemBorderColor")
        If DefaulValues.ContainsKey("ItemBorderBackground") Then RssFeedItem.ItemBorderBackground = DefaulValues.Item("ItemBorderBackground")
        If DefaulValues.ContainsKey("TargetLink") Then RssFeedItem.TargetLink = DefaulValues.Item("TargetLink")
        If DefaulValues.ContainsKey("ItemImage") Then RssFeedItem.ItemImage = DefaulValues.Item("ItemImage")
        If DefaulValues.ContainsKey("ImageSource") Then RssFeedItem.ImageSource = DefaulValues.Item("ImageSource")
        If DefaulValues.ContainsKey("FillUniform") Then RssFeedItem.FillUniform = DefaulValues.Item("FillUniform")
        If DefaulValues.ContainsKey("ExpanderFeedUrl") Then RssFeedItem.ExpanderFeedUrl = DefaulValues.Item("ExpanderFeedUrl")
        If DefaulValues.ContainsKey("ExpanderTitle") Then RssFeedItem.ExpanderTitle = DefaulValues.Item("ExpanderTitle")
        If DefaulValues.ContainsKey("ExpanderExpanded") Then RssFeedItem.ExpanderExpanded = DefaulValues.Item("ExpanderExpanded")
        If DefaulValues.ContainsKey("ExpanderWebService") Then RssFeedItem.ExpanderWebService = DefaulValues.Item("ExpanderWebService")
        If DefaulValues.ContainsKey("ExpandeEncode") Then RssFeedItem.ExpandeEncode = DefaulValues.Item("ExpandeEncode")
        If DefaulValues.ContainsKey("ReadInvisible") Then RssFeedItem.ReadInvisible = DefaulValues.Item("ReadInvisible")
        If DefaulValues.ContainsKey("Keep") Then RssFeedItem.Keep = DefaulValues.Item("Keep")
        If DefaulValues.ContainsKey("ItemVisible") Then RssFeedItem.ItemVisible = DefaulValues.Item("ItemVisible")
        If DefaulValues.ContainsKey("comments") Then RssFeedItem.comments = DefaulValues.Item("comments")

    End Sub
    ''' <summary>
    ''' Clear must run before Correction, or it would wipe the defaults that Correction has just
    ''' applied.
    ''' </summary>
    Public Sub ShowForAddNew()
        status = Mode.Addnew
        RssFeedItem.Clear()
        Correction()
        PutInformationOnTheSreen()
        txtTitleForm.Text = "Add new " & WordObject
    End Sub
    ''' <summary>
    ''' The id is kept in _RssFeedItemID so that save can fetch the same record again before writing
    ''' the edits.
    ''' </summary>
    Public Sub ShowForUpdate(ByVal RssFeedItemID As Long)
        status = Mode.Update
        _RssFeedItemID = RssFeedItemID
        RssFeedItem.Fetch(RssFeedItemID)
        ' Built after Fetch so that the title shown is the one just loaded from the record.
        txtTitleForm.Text = "Update " & WordObject & " " & RssFeedItem.title
        PutInformationOnTheSreen()
    End Sub
    ''' <summary>
    ''' Copies the record into the controls, and is shared by both Show methods. Selector controls
    ''' take their value through SelectedValue; a stored value that matches no item leaves nothing
    ''' selected, and save would then read Nothing back.
    ''' </summary>
    Public Sub PutInformationOnTheSreen()

        Txttitle.Text = RssFeedItem.title
        Txttitle.Focus()
        Txtlink.Text = RssFeedItem.link
        Txtdescription.Text = RssFeedItem.description
        Txtauthor.Text = RssFeedItem.author
        Txtcategory.Text = RssFeedItem.category
        Txtenclosure.Text = RssFeedItem.enclosure
        TxtpubDate.Text = RssFeedItem.pubDate
        Txtsource.Text = RssFeedItem.source
        TxtFontColor.SelectedValue = RssFeedItem.FontColor
        TxtFontSizeText.Text = RssFeedItem.FontSizeText
        TxtItemBorder.Text = RssFeedItem.ItemBorder
        TxtItemBorderColor.SelectedValue = RssFeedItem.ItemBorderColor
        TxtItemBorderBackground.SelectedValue = RssFeedItem.ItemBorderBackground
        TxtTargetLink.SelectedValue = RssFeedItem.TargetLink
        TxtItemImage.Text = RssFeedItem.ItemImage
        TxtImageSource.Text = RssFeedItem.ImageSource
        ChkFillUniform.IsChecked = RssFeedItem.FillUniform
        TxtExpanderFeedUrl.Text = RssFeedItem.ExpanderFeedUrl
        TxtExpanderTitle.Text = RssFeedItem.ExpanderTitle
        ChkExpanderExpanded.IsChecked = RssFeedItem.ExpanderExpanded
        ChkExpanderWebService.IsChecked = RssFeedItem.ExpanderWebService
        TxtExpandeEncode.SelectedValue = RssFeedItem.ExpandeEncode
        ChkReadInvisible.IsChecked = RssFeedItem.ReadInvisible
        ChkKeep.IsChecked = RssFeedItem.Keep
        ChkItemVisible.IsChecked = RssFeedItem.ItemVisible
        Txtcomments.Text = RssFeedItem.comments

    End Sub
    ''' <summary>
    ''' Returns True only when validation passes and AddNew or Update succeeds. Callers such as
    ''' BtnOk_Click and BtnNew_Click stop on False, so the form stays open for correction.
    ''' </summary>
    Public Function save() As Boolean
        ' Return Nothing in a Boolean function yields False.
        If CheckInput() = False Then Return Nothing
        ' This flag is set as soon as validation passes, before the database call below, whatever
        ' that call's result.
        Refresh.Refresh_RssFeedItem = True
        ' Sets the result that is returned when execution reaches the end after SaveAll.
        save = True
        ' Reloading the stored record first means properties this form does not edit, such as guid
        ' or CvDate, keep their stored values. In add mode the object keeps its cleared and
        ' defaulted values.
        If status = Mode.Update Then RssFeedItem.Fetch(_RssFeedItemID)
        RssFeedItem.title = Txttitle.Text
        RssFeedItem.link = Txtlink.Text
        RssFeedItem.description = Txtdescription.Text
        RssFeedItem.author = Txtauthor.Text
        RssFeedItem.category = Txtcategory.Text
        RssFeedItem.enclosure = Txtenclosure.Text
        RssFeedItem.pubDate = TxtpubDate.Text
        RssFeedItem.source = Txtsource.Text
        RssFeedItem.FontColor = TxtFontColor.SelectedValue
        ' A blank size is turned into "0", both in the box and on the record, so the assignment
        ' receives a number: empty text becomes 0.
        If TxtFontSizeText.Text = "" Then TxtFontSizeText.Text = "0"
        RssFeedItem.FontSizeText = TxtFontSizeText.Text

        If TxtItemBorder.Text = "" Then TxtItemBorder.Text = "0"
        RssFeedItem.ItemBorder = TxtItemBorder.Text

        RssFeedItem.ItemBorderColor = TxtItemBorderColor.SelectedValue
        RssFeedItem.ItemBorderBackground = TxtItemBorderBackground.SelectedValue
        RssFeedItem.TargetLink = TxtTargetLink.SelectedValue
        RssFeedItem.ItemImage = TxtItemImage.Text
        RssFeedItem.ImageSource = TxtImageSource.Text
        RssFeedItem.FillUniform = ChkFillUniform.IsChecked
        RssFeedItem.ExpanderFeedUrl = TxtExpanderFeedUrl.Text
        RssFeedItem.ExpanderTitle = TxtExpanderTitle.Text
        RssFeedItem.ExpanderExpanded = ChkExpanderExpanded.IsChecked
        RssFeedItem.ExpanderWebService = ChkExpanderWebService.IsChecked
        RssFeedItem.ExpandeEncode = TxtExpandeEncode.SelectedValue
        RssFeedItem.ReadInvisible = ChkReadInvisible.IsChecked
        RssFeedItem.Keep = ChkKeep.IsChecked
        RssFeedItem.ItemVisible = ChkItemVisible.IsChecked
        RssFeedItem.comments = Txtcomments.Text

        ' On failure the record's ErrorMessage is shown and False is returned, so SaveAll is
        ' skipped.
        Select Case status
            Case Mode.Update
                If RssFeedItem.Update() = False Then MsgBox(RssFeedItem.ErrorMessage, MsgBoxStyle.OkOnly, "Update Error") : Return False
            Case Mode.Addnew
                If RssFeedItem.AddNew() = False Then MsgBox(RssFeedItem.ErrorMessage, MsgBoxStyle.OkOnly, "Add new Error") : Return False
        End Select

        RssFeedItem.SaveAll()

    End Function
    ''' <summary>
    ''' HideScreenOk is raised only after a successful save, with the id the record holds after
    ''' AddNew or Update.
    ''' </summary>
    Private Sub BtnOk_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnOK.Click
        If save() = False Then Return
        RaiseEvent HideScreenOk(RssFeedItem.RssFeedItemID)
    End Sub
    ''' <summary>
    ''' Once New has saved an item, Cancel reports success with that item's id, so the host sees
    ''' that something was saved. Nothing in this class sets MultipeAdd back to False.
    ''' </summary>
    Private Sub BtnCancel_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnCancel.Click
        If MultipeAdd = False Then
            RaiseEvent HideScreenCancel()
        Else
            RaiseEvent HideScreenOk(LastSavedRssFeedItemID)
        End If
    End Sub
    ''' <summary>
    ''' Title and link are the only required fields. s starts as Nothing; VB treats that as an empty
    ''' string both when appending and when comparing with "", so filled fields produce no message.
    ''' </summary>
    Public Function CheckInput() As Boolean
        CheckInput = True
        Dim ss As String = ""
        ' With sound off, each message ends with a line break so the fields stack in the message
        ' box. With sound on, the messages run together on one line for speech and no box is
        ' shown.
        If options.Sound = False Then ss = vbCrLf
        Dim s As String
        ' Each empty field takes focus in turn, so if both are empty the link box keeps the focus,
        ' because its check runs second. Each empty field's Tag ends as "2".
        If Txttitle.Text = "" Then s += "Title is a required field. " & ss : Txttitle.Focus() : Txttitle.Tag = "1" : Txttitle.Tag = "2" : CheckInput = False
        If Txtlink.Text = "" Then s += "Link is a required field. " & ss : Txtlink.Focus() : Txtlink.Tag = "1" : Txtlink.Tag = "2" : CheckInput = False
        If s <> "" Then
            If options.Sound = False Then clsMessageBox.MessageBoxOK(s, "Input Error", Window.GetWindow(Me))
            ' Speak is called whether or not the message box was shown.
            speaker.Speak("" + s)
        End If
    End Function
    Private Property MultipeAdd As Boolean
    Private LastSavedRssFeedItemID As Long


    ''' <summary>
    ''' The saved id has to be read before ShowForAddNew, because that call clears the record. It is
    ''' then kept for Cancel to report.
    ''' </summary>
    Private Sub BtnNew_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnNew.Click
        If save() = False Then Return
        MultipeAdd = True
        LastSavedRssFeedItemID = RssFeedItem.RssFeedItemID
        ShowForAddNew()
    End Sub
#Region "Goto Focus"
    ''' <summary>
    ''' Every GotFocus handler in this region calls only ClossPopups.
    ''' </summary>
    Private Sub Txttitle_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Txttitle.GotFocus
        ClossPopups()
    End Sub
    Private Sub Txtlink_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Txtlink.GotFocus
        ClossPopups()
    End Sub
    Private Sub Txtdescription_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Txtdescription.GotFocus
        ClossPopups()
    End Sub
    Private Sub Txtauthor_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Txtauthor.GotFocus
        ClossPopups()
    End Sub
    Private Sub Txtcategory_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Txtcategory.GotFocus
        ClossPopups()
    End Sub
    Private Sub Txtenclosure_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Txtenclosure.GotFocus
        ClossPopups()
    End Sub
    Private Sub TxtpubDate_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles TxtpubDate.GotFocus
        ClossPopups()
    End Sub
    Private Sub Txtsource_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Txtsource.GotFocus
        ClossPopups()
    End Sub
    Private Sub TxtFontColor_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles TxtFontColor.GotFocus
        ClossPopups()
    End Sub
    Private Sub TxtFontSizeText_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles TxtFontSizeText.GotFocus
        ClossPopups()
    End Sub
    Private Sub TxtItemBorder_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles TxtItemBorder.GotFocus
        ClossPopups()
    End Sub
    Private Sub TxtItemBorderColor_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles TxtItemBorderColor.GotFocus
        ClossPopups()
    End Sub
    Private Sub TxtItemBorderBackground_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles TxtItemBorderBackground.GotFocus
        ClossPopups()
    End Sub
    Private Sub TxtTargetLink_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles TxtTargetLink.GotFocus
        ClossPopups()
    End Sub
    Private Sub TxtItemImage_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles TxtItemImage.GotFocus
        ClossPopups()
    End Sub
    Private Sub TxtImageSource_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles TxtImageSource.GotFocus
        ClossPopups()
    End Sub
    Private Sub ChkFillUniform_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles ChkFillUniform.GotFocus
        ClossPopups()
    End Sub
    Private Sub TxtExpanderFeedUrl_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles TxtExpanderFeedUrl.GotFocus
        ClossPopups()
    End Sub
    Private Sub TxtExpanderTitle_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles TxtExpanderTitle.GotFocus
        ClossPopups()
    End Sub
    Private Sub ChkExpanderExpanded_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles ChkExpanderExpanded.GotFocus
        ClossPopups()
    End Sub
    Private Sub ChkExpanderWebService_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles ChkExpanderWebService.GotFocus
        ClossPopups()
    End Sub
    Private Sub TxtExpandeEncode_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles TxtExpandeEncode.GotFocus
        ClossPopups()
    End Sub
    Private Sub ChkReadInvisible_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles ChkReadInvisible.GotFocus
        ClossPopups()
    End Sub
    Private Sub ChkKeep_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles ChkKeep.GotFocus
        ClossPopups()
    End Sub
    Private Sub ChkItemVisible_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles ChkItemVisible.GotFocus
        ClossPopups()
    End Sub
    Private Sub Txtcomments_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Txtcomments.GotFocus
        ClossPopups()
    End Sub

#End Region
    ''' <summary>
    ''' Its Try block is empty, so the focus handlers have no effect.
    ''' </summary>
    Sub ClossPopups()
        Try

        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Clicking the author box opens a modal user picker owned by this window. Only a confirmed
    ''' choice that fetches successfully replaces the text with the user's name; otherwise the text
    ''' is left as it was.
    ''' </summary>
    Private Sub btnauthor_Click() Handles Txtauthor.Click
        Dim ScrUsersSelection As New ScrUsersSelection
        Dim Users As New ClsUsers
        ScrUsersSelection.Owner = Window.GetWindow(Me)
        ScrUsersSelection.ShowDialog()
        If ScrUsersSelection.ReturnOk = True Then
            If Users.Fetch(ScrUsersSelection.UserID) = True Then
                Txtauthor.Text = Users.Name
            End If
        End If
    End Sub
    ''' <summary>
    ''' Works like the author picker, but hides the grid's edit controls before showing the dialog
    ''' and fills in the group name.
    ''' </summary>
    Private Sub btncategory_Click() Handles Txtcategory.Click
        Dim ScrGroupsSelection As New ScrGroupsSelection
        Dim Groups As New ClsGroups
        ScrGroupsSelection.Groups.GridEditInvisible()
        ScrGroupsSelection.Owner = Window.GetWindow(Me)
        ScrGroupsSelection.ShowDialog()
        If ScrGroupsSelection.ReturnOk = True Then
            If Groups.Fetch(ScrGroupsSelection.GroupID) = True Then
                Txtcategory.Text = Groups.GroupName
            End If
        End If
    End Sub
    ''' <summary>
    ''' Works like the other pickers: a confirmed feed that fetches successfully puts its Url into
    ''' the expander feed box.
    ''' </summary>
    Private Sub btnExpanderFeedUrl_Click() Handles TxtExpanderFeedUrl.Click
        Dim ScrRssFeedSelection As New ScrRssFeedSelection
        Dim RssFeeds As New ClsRssFeed
        ScrRssFeedSelection.RssFeed.GridEditInvisible()
        ScrRssFeedSelection.Owner = Window.GetWindow(Me)
        ScrRssFeedSelection.ShowDialog()
        If ScrRssFeedSelection.ReturnOk = True Then
            If RssFeeds.Fetch(ScrRssFeedSelection.RssFeedID) = True Then
                TxtExpanderFeedUrl.Text = RssFeeds.Url
            End If
        End If
    End Sub

    Private _connectionstring As String
    ''' <summary>
    ''' The setter writes through to RssFeedItem, so RssFeedItem must be assigned before this
    ''' property is set, or the setter fails on a null reference.
    ''' </summary>
    Public Property ConnectionString() As String
        Get
            Return _connectionstring
        End Get
        Set(ByVal value As String)
            RssFeedItem.ConnectionStringDatabase = value
            _connectionstring = value
        End Set
    End Property
End Class
