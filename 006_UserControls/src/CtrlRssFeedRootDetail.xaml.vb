Imports System.Windows
Imports Crm
Imports NorviTia

''' <summary>
''' Detail panel for one ClsRssFeedRoot record. RssFeedRoot must be assigned before any other member
''' is used, because nothing here creates it. ShowForAddNew or ShowForUpdate must run before save,
''' since they set the mode.
''' </summary>
Public Class CtrlRssFeedRootDetail
    'This screen has only three responsabilitys 
    '1 - gave a RssFeedRootID and the status(update,AddNew) and the screen need to put the information on the screen
    '2 - make a validation og the fields and save if correct
    '3 - after save call an event
    Public Event HideScreenOk(ByVal RssFeedRootID As Long)
    'to actualize the grid that call this dialog
    Public Event HideScreenCancel()
    'close the dialog without refresh

    'status of the current window
    Private Enum Mode
        Update = 1
        AddNew = 2
    End Enum
    ''' <summary>
    ''' Starts at 0, which is neither Update nor AddNew. In that state save runs neither AddNew nor
    ''' Update, but it still calls SaveAll.
    ''' </summary>
    Private status As Mode
    Public WordObject As String = "Rss Feed"
    Private _RssFeedRoot As ClsRssFeedRoot
    Private _RssFeedRootID As Long
    ''' <summary>
    ''' Keys must match the names tested in Correction exactly, because Hashtable string keys are
    ''' case-sensitive. A value that cannot convert to the target type throws when Correction runs.
    ''' </summary>
    Public DefaulValues As New Hashtable

    Public Property RssFeedRoot() As ClsRssFeedRoot
        Get
            Return _RssFeedRoot
        End Get
        Set(ByVal Value As ClsRssFeedRoot)
            _RssFeedRoot = Value
        End Set
    End Property

    ''' <summary>
    ''' save re-reads this ID in Update mode, so changing it after ShowForUpdate changes which
    ''' record the edits are written to.
    ''' </summary>
    Public Property RssFeedRootID() As Long
        Get
            Return _RssFeedRootID
        End Get
        Set(ByVal Value As Long)
            _RssFeedRootID = Value
        End Set
    End Property

    ''' <summary>
    ''' Overlays only the keys present in DefaulValues. Fields with no key keep what Clear left.
    ''' Keys such as RssFeedID and Sequence have no field on screen, so this is the only way they
    ''' get a value on a new record.
    ''' </summary>
    Public Sub Correction()
        If DefaulValues.ContainsKey("RssFeedRootID") = True Then
            RssFeedRoot.RssFeedRootID = CLng(DefaulValues("RssFeedRootID"))
        End If
        If DefaulValues.ContainsKey("title") = True Then
            RssFeedRoot.title = CStr(DefaulValues("title"))
        End If
        If DefaulValues.ContainsKey("link") = True Then
            RssFeedRoot.link = CStr(DefaulValues("link"))
        End If
        If DefaulValues.ContainsKey("description") = True Then
            RssFeedRoot.description = CStr(DefaulValues("description"))
        End If
        If DefaulValues.ContainsKey("language") = True Then
            RssFeedRoot.language = CStr(DefaulValues("language"))
        End If
        If DefaulValues.ContainsKey("managingEditor") = True Then
            RssFeedRoot.managingEditor = CStr(DefaulValues("managingEditor"))
        End If
        If DefaulValues.ContainsKey("webMaster") = True Then
            RssFeedRoot.webMaster = CStr(DefaulValues("webMaster"))
        End If
        If DefaulValues.ContainsKey("pubDate") = True Then
            RssFeedRoot.pubDate = CStr(DefaulValues("pubDate"))
        End If
        If DefaulValues.ContainsKey("lastBuildDate") = True Then
            RssFeedRoot.lastBuildDate = CStr(DefaulValues("lastBuildDate"))
        End If
        If DefaulValues.ContainsKey("category") = True Then
            RssFeedRoot.category = CStr(DefaulValues("category"))
        End If
        If DefaulValues.ContainsKey("generator") = True Then
            RssFeedRoot.generator = CStr(DefaulValues("generator"))
        End If
        If DefaulValues.ContainsKey("docs") = True Then
            RssFeedRoot.docs = CStr(DefaulValues("docs"))
        End If
        If DefaulValues.ContainsKey("cloud") = True Then
            RssFeedRoot.cloud = CStr(DefaulValues("cloud"))
        End If
        If DefaulValues.ContainsKey("ttl") = True Then
            RssFeedRoot.ttl = CStr(DefaulValues("ttl"))
        End If
        If DefaulValues.ContainsKey("image_url") = True Then
            RssFeedRoot.image_url = CStr(DefaulValues("image_url"))
        End If
        If DefaulValues.ContainsKey("image_link") = True Then
            RssFeedRoot.image_link = CStr(DefaulValues("image_link"))
        End If
        If DefaulValues.ContainsKey("image_description") = True Then
            RssFeedRoot.image_description = CStr(DefaulValues("image_description"))
        End If
        If DefaulValues.ContainsKey("image_title") = True Then
            RssFeedRoot.image_title = CStr(DefaulValues("image_title"))
        End If
        If DefaulValues.ContainsKey("rating") = True Then
            RssFeedRoot.rating = CStr(DefaulValues("rating"))
        End If
        If DefaulValues.ContainsKey("textInput") = True Then
            RssFeedRoot.textInput = CStr(DefaulValues("textInput"))
        End If
        If DefaulValues.ContainsKey("skipHours") = True Then
            RssFeedRoot.skipHours = CStr(DefaulValues("skipHours"))
        End If
        If DefaulValues.ContainsKey("skipDays") = True Then
            RssFeedRoot.skipDays = CStr(DefaulValues("skipDays"))
        End If
        If DefaulValues.ContainsKey("RssFeedID") = True Then
            ' Converting through ToString accepts either a Guid or its string form. Text that is
            ' not a valid Guid throws FormatException.
            RssFeedRoot.RssFeedID = New Guid(DefaulValues("RssFeedID").ToString)
        End If
        If DefaulValues.ContainsKey("Sequence") = True Then
            RssFeedRoot.Sequence = CLng(DefaulValues("Sequence"))
        End If
        If DefaulValues.ContainsKey("Encoding") = True Then
            RssFeedRoot.Encoding = CStr(DefaulValues("Encoding"))
        End If
        If DefaulValues.ContainsKey("MergeFeed") = True Then
            RssFeedRoot.MergeFeed = CStr(DefaulValues("MergeFeed"))
        End If
        If DefaulValues.ContainsKey("MergeSequence") = True Then
            RssFeedRoot.MergeSequence = CLng(DefaulValues("MergeSequence"))
        End If
    End Sub

    'change the satatus of screen in addnew and clear all the fields
    Public Sub ShowForAddNew()
        status = Mode.AddNew
        ' Clear must come before Correction and the screen fill. Otherwise the defaults would be
        ' wiped, or the old record would be shown.
        RssFeedRoot.Clear()
        Correction()
        PutInformationOnTheSreen()
        txtTitleForm.Text = "Add new " + WordObject
    End Sub
    'change the status to update and load the information of RssFeedRoot
    Public Sub ShowForUpdate(ByVal RssFeedRootID As Long)
        status = Mode.Update
        _RssFeedRootID = RssFeedRootID
        ' Keeps the ID so save can fetch the stored record again before writing.
        RssFeedRoot.Fetch(RssFeedRootID)
        ' Reads the title after Fetch, so the header shows the stored name.
        txtTitleForm.Text = "Update " + WordObject + " " + RssFeedRoot.title
        PutInformationOnTheSreen()
    End Sub
    'put the attributes on the screen
    Public Sub PutInformationOnTheSreen()
        Txttitle.Text = RssFeedRoot.title  'the text of the title
        ' Focusing here raises Txttitle_GotFocus.
        Txttitle.Focus()
        Txtlink.Text = RssFeedRoot.link  'the text of the link
        Txtdescription.Text = RssFeedRoot.description  'the text of the description
        Txtlanguage.Text = RssFeedRoot.language  'the text of the language
        TxtmanagingEditor.Text = RssFeedRoot.managingEditor  'the text of the managingEditor
        TxtwebMaster.Text = RssFeedRoot.webMaster  'the text of the webMaster
        TxtpubDate.Text = RssFeedRoot.pubDate  'the text of the pubDate
        TxtlastBuildDate.Text = RssFeedRoot.lastBuildDate  'the text of the lastBuildDate
        Txtcategory.Text = RssFeedRoot.category  'the text of the category
        Txtgenerator.Text = RssFeedRoot.generator  'the text of the generator
        Txtdocs.Text = RssFeedRoot.docs  'the text of the docs
        Txtcloud.Text = RssFeedRoot.cloud  'the text of the cloud
        Txtttl.Text = RssFeedRoot.ttl  'the text of the ttl
        Txtimage_url.Text = RssFeedRoot.image_url  'the text of the image_url
        Txtimage_link.Text = RssFeedRoot.image_link  'the text of the image_link
        Txtimage_description.Text = RssFeedRoot.image_description  'the text of the image_description
        Txtimage_title.Text = RssFeedRoot.image_title  'the text of the image_title
        Txtrating.Text = RssFeedRoot.rating  'the text of the rating
        TxttextInput.Text = RssFeedRoot.textInput  'the text of the textInput
        TxtskipHours.Text = RssFeedRoot.skipHours  'the text of the skipHours
        TxtskipDays.Text = RssFeedRoot.skipDays  'the text of the skipDays
        ' Encoding is a drop-down, so it is set through SelectedValue. A value that is not in its
        ' list leaves no visible selection.
        TxtEncoding.SelectedValue = RssFeedRoot.Encoding  'the text of the Encoding
        TxtMergeFeed.Text = RssFeedRoot.MergeFeed  'the text of the MergeFeed
        TxtMergeSequence.Text = CStr(RssFeedRoot.MergeSequence)  'the text of the MergeSequence
    End Sub

    'save the changes on the database
    Public Function save() As Boolean
        If CheckInput() = False Then
            Exit Function
        End If

        ' The cache flag is raised before the write, so it stays set even when the write below
        ' fails.
        Refresh.Refresh_RssFeedRoot = True   'reset the cache of RssFeedRoot
        ' Set to True first; each failure path resets it to False.
        Save = True
        If status = Mode.Update Then
            ' Re-reads the stored record so that fields not shown on screen keep their stored
            ' values. The screen values are then laid over it. In AddNew mode the object keeps
            ' whatever Clear and Correction left.
            RssFeedRoot.Fetch(_RssFeedRootID)
        End If

        RssFeedRoot.title = Txttitle.Text  'get the text of the title
        RssFeedRoot.link = Txtlink.Text  'get the text of the link
        RssFeedRoot.description = Txtdescription.Text  'get the text of the description
        RssFeedRoot.language = Txtlanguage.Text  'get the text of the language
        RssFeedRoot.managingEditor = TxtmanagingEditor.Text  'get the text of the managingEditor
        RssFeedRoot.webMaster = TxtwebMaster.Text  'get the text of the webMaster
        RssFeedRoot.pubDate = TxtpubDate.Text  'get the text of the pubDate
        RssFeedRoot.lastBuildDate = TxtlastBuildDate.Text  'get the text of the lastBuildDate
        RssFeedRoot.category = Txtcategory.Text  'get the text of the category
        RssFeedRoot.generator = Txtgenerator.Text  'get the text of the generator
        RssFeedRoot.docs = Txtdocs.Text  'get the text of the docs
        RssFeedRoot.cloud = Txtcloud.Text  'get the text of the cloud
        RssFeedRoot.ttl = Txtttl.Text  'get the text of the ttl
        RssFeedRoot.image_url = Txtimage_url.Text  'get the text of the image_url
        RssFeedRoot.image_link = Txtimage_link.Text  'get the text of the image_link
        RssFeedRoot.image_description = Txtimage_description.Text  'get the text of the image_description
        RssFeedRoot.image_title = Txtimage_title.Text  'get the text of the image_title
        RssFeedRoot.rating = Txtrating.Text  'get the text of the rating
        RssFeedRoot.textInput = TxttextInput.Text  'get the text of the textInput
        RssFeedRoot.skipHours = TxtskipHours.Text  'get the text of the skipHours
        RssFeedRoot.skipDays = TxtskipDays.Text  'get the text of the skipDays
        RssFeedRoot.Encoding = TxtEncoding.SelectedValue  'get the text of the Encoding
        RssFeedRoot.MergeFeed = TxtMergeFeed.Text  'get the text of the MergeFeed
        ' An empty box is turned into "0", and the box shows it, because CLng("") would throw.
        ' Text that is not numeric is rejected earlier by CheckInput.
        If TxtMergeSequence.Text = "" Then
            TxtMergeSequence.Text = "0"
        End If
        RssFeedRoot.MergeSequence = CLng(TxtMergeSequence.Text)  'get the text of the MergeSequence

        If status = Mode.Update Then
            If RssFeedRoot.Update() = False Then
                MsgBox(RssFeedRoot.ErrorMessage, MsgBoxStyle.OkOnly, "Update Error")
                Save = False
                Exit Function
            End If
        ElseIf status = Mode.AddNew Then
            If RssFeedRoot.AddNew() = False Then
                MsgBox(RssFeedRoot.ErrorMessage, MsgBoxStyle.OkOnly, "Add new Error")
                Save = False
                Exit Function
            End If
        End If
        RssFeedRoot.SaveAll()
    End Function

    'close the event and refresh the grid
    Private Sub BtnOk_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnOK.Click
        ' The caller is notified only after a successful save. A failed save leaves the panel
        ' open.
        If save() = False Then
            Exit Sub
        End If
        RaiseEvent HideScreenOk(RssFeedRoot.RssFeedRootID)
    End Sub

    'close the by cancel button and don't refresh the grid
    Private Sub BtnCancel_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnCancel.Click
        ' After at least one record has been saved with New, Cancel still raises HideScreenOk so
        ' the caller refreshes its grid. The ID sent is that of the last record saved with New.
        If MultipeAdd = False Then
            RaiseEvent HideScreenCancel()
        Else
            RaiseEvent HideScreenOk(LastSavedRssFeedRootID)
        End If
    End Sub
    'Check the correctness of the input
    Public Function CheckInput() As Boolean
        CheckInput = True ' innocent until proven guilty
        Dim EndLine As String = ""
        ' With sound on, the message has no line breaks and no message box is shown; it is only
        ' spoken.
        If options.Sound = False Then
            EndLine = vbCrLf
        End If
        ' Message starts as Nothing. VB string concatenation and comparison treat Nothing as "",
        ' so with no errors the block at the end is skipped.
        Dim Message As String
        If Txttitle.Text = "" Then 'can not be empty
            Message = Message + "Title is a required field. " + EndLine
            Txttitle.Focus()
            Txttitle.Tag = "1"
            Txttitle.Tag = "2"
            CheckInput = False
        End If
        If TxtMergeSequence.Text <> "" Then
            Try
                Dim MergeSequence As Long = CLng(TxtMergeSequence.Text)
            Catch ex As Exception When TypeOf ex Is InvalidCastException OrElse TypeOf ex Is OverflowException
                Message = Message + "Merge sequence must be a whole number. " + EndLine
                If CheckInput = True Then
                    TxtMergeSequence.Focus()
                End If
                CheckInput = False
            End Try
        End If
        If Message <> "" Then
            If options.Sound = False Then
                clsMessageBox.MessageBoxOK(Message, "Input Error", System.Windows.Window.GetWindow(Me))
            End If
            speaker.Speak("" + Message)
        End If
    End Function
    ''' <summary>
    ''' Set only in BtnNew_Click and never reset here, so it stays True for the life of this
    ''' control.
    ''' </summary>
    Private Property MultipeAdd() As Boolean
        Get
            Return _MultipeAdd
        End Get
        Set(ByVal Value As Boolean)
            _MultipeAdd = Value
        End Set
    End Property
    Private _MultipeAdd As Boolean
    Private LastSavedRssFeedRootID As Long
    Private Sub BtnNew_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnNew.Click
        If save() = False Then
            Exit Sub
        End If
        LastSavedRssFeedRootID = RssFeedRoot.RssFeedRootID
        ' The flag is set only after the save succeeds. A failed save leaves it unchanged.
        MultipeAdd = True
        ' Reopens the panel empty, with the defaults applied again, so the next record can be
        ' entered without closing.
        ShowForAddNew()
    End Sub

    Private Sub Txttitle_GotFocus(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Txttitle.GotFocus
        ClossPopups()
    End Sub

    Private Sub Txtlink_GotFocus(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Txtlink.GotFocus
        ClossPopups()
    End Sub

    Private Sub Txtdescription_GotFocus(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Txtdescription.GotFocus
        ClossPopups()
    End Sub

    Private Sub Txtlanguage_GotFocus(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Txtlanguage.GotFocus
        ClossPopups()
    End Sub

    Private Sub TxtmanagingEditor_GotFocus(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles TxtmanagingEditor.GotFocus
        ClossPopups()
    End Sub

    Private Sub TxtwebMaster_GotFocus(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles TxtwebMaster.GotFocus
        ClossPopups()
    End Sub

    Private Sub TxtpubDate_GotFocus(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles TxtpubDate.GotFocus
        ClossPopups()
    End Sub

    Private Sub TxtlastBuildDate_GotFocus(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles TxtlastBuildDate.GotFocus
        ClossPopups()
    End Sub

    Private Sub Txtcategory_GotFocus(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Txtcategory.GotFocus
        ClossPopups()
    End Sub

    Private Sub Txtgenerator_GotFocus(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Txtgenerator.GotFocus
        ClossPopups()
    End Sub

    Private Sub Txtdocs_GotFocus(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Txtdocs.GotFocus
        ClossPopups()
    End Sub

    Private Sub Txtcloud_GotFocus(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Txtcloud.GotFocus
        ClossPopups()
    End Sub

    Private Sub Txtttl_GotFocus(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Txtttl.GotFocus
        ClossPopups()
    End Sub

    Private Sub Txtimage_url_GotFocus(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Txtimage_url.GotFocus
        ClossPopups()
    End Sub

    Private Sub Txtimage_link_GotFocus(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Txtimage_link.GotFocus
        ClossPopups()
    End Sub

    Private Sub Txtimage_description_GotFocus(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Txtimage_description.GotFocus
        ClossPopups()
    End Sub

    Private Sub Txtimage_title_GotFocus(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Txtimage_title.GotFocus
        ClossPopups()
    End Sub

    Private Sub Txtrating_GotFocus(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Txtrating.GotFocus
        ClossPopups()
    End Sub

    Private Sub TxttextInput_GotFocus(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles TxttextInput.GotFocus
        ClossPopups()
    End Sub

    Private Sub TxtskipHours_GotFocus(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles TxtskipHours.GotFocus
        ClossPopups()
    End Sub

    Private Sub TxtskipDays_GotFocus(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles TxtskipDays.GotFocus
        ClossPopups()
    End Sub

    Private Sub TxtEncoding_GotFocus(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles TxtEncoding.GotFocus
        ClossPopups()
    End Sub

    Private Sub TxtMergeFeed_GotFocus(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles TxtMergeFeed.GotFocus
        ClossPopups()
    End Sub

    Private Sub TxtMergeSequence_GotFocus(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles TxtMergeSequence.GotFocus
        ClossPopups()
    End Sub

    Public Sub ClossPopups()
        Try
        Catch
        End Try
    End Sub


    ''' <summary>
    ''' Opens a modal group picker. Only the group name is copied into the field, so the category is
    ''' stored as text. If the picker is cancelled or the fetch fails, the field keeps its old text.
    ''' </summary>
    Private Sub btncategory_Click() Handles Txtcategory.Click
        Dim child As New ScrGroupsSelection, TxtcategoryObj As New ClsGroups
        child.Groups.GridEditInvisible()
        ' Window.GetWindow returns Nothing when the control is not hosted in a window, and the
        ' dialog then has no owner.
        child.Owner = Window.GetWindow(Me)
        child.ShowDialog()
        If child.ReturnOk = True Then
            If TxtcategoryObj.Fetch(child.GroupID) = True Then
                Txtcategory.Text = TxtcategoryObj.GroupName
            End If
        End If
    End Sub
    ''' <summary>
    ''' Opens a modal feed picker. Only the chosen feed's title is stored in MergeFeed, not its ID.
    ''' If the picker is cancelled or the fetch fails, the field is unchanged.
    ''' </summary>
    Private Sub btnMergeFeed_Click() Handles TxtMergeFeed.Click
        Dim child As New ScrRssFeedRootSelection, TxtMergeFeedObj As New ClsRssFeedRoot
        child.RssFeedRoot.GridEditInvisible()
        child.Owner = Window.GetWindow(Me)
        child.ShowDialog()
        If child.ReturnOk = True Then
            If TxtMergeFeedObj.Fetch(child.RssFeedRootID) = True Then
                TxtMergeFeed.Text = TxtMergeFeedObj.title
            End If
        End If
    End Sub

    Private _connectionstring As String
    ''' <summary>
    ''' The setter writes to RssFeedRoot, so RssFeedRoot must be assigned first. Assigning a new
    ''' RssFeedRoot afterwards does not pass this value on to it.
    ''' </summary>
    Public Property ConnectionString() As String
        Get
            Return _connectionstring
        End Get
        Set(ByVal Value As String)
            RssFeedRoot.ConnectionStringDatabase = Value
            _connectionstring = Value
        End Set
    End Property
End Class
