''' <summary>
''' Editor for one SearchRobots row (Crm.ClsSearchRobots), hosted by ScrSearchRobotsDetail.
''' </summary>
Partial Public Class CtrlSearchRobotsDetail

    ''' <summary>
    ''' Raised with the saved record's SearchRobotsID, or by Cancel after Save and New was used.
    ''' </summary>
    Public Event HideScreenOk(ByVal SearchRobotsID As Guid)
    ''' <summary>
    ''' Raised by Cancel only while MultipeAdd is False, that is, when no Save and New has
    ''' succeeded; otherwise Cancel raises HideScreenOk instead.
    ''' </summary>
    Public Event HideScreenCancel()

    ''' <summary>
    ''' ShowForAddNew and ShowForUpdate set this; save reads it to choose between AddNew and Update,
    ''' and to decide whether to fetch the stored record again first.
    ''' </summary>
    Private Enum Mode
        Update = 1
        Addnew = 2
    End Enum
    ''' <summary>
    ''' Until a Show method runs, status is 0, which matches neither Case in save, so save writes
    ''' nothing yet returns True.
    ''' </summary>
    Private status As Mode

    ''' <summary>
    ''' Joined into the form title, e.g. "Add new Search Robot" or "Update Search Robot " followed
    ''' by the record's name.
    ''' </summary>
    Public WordObject As String = "Search Robot"

    ''' <summary>
    ''' Must be assigned by the host before ShowForAddNew or ShowForUpdate.
    ''' </summary>
    Private _SearchRobots As Crm.ClsSearchRobots
    Property SearchRobots() As Crm.ClsSearchRobots
        Get
            Return _SearchRobots
        End Get
        Set(ByVal Value As Crm.ClsSearchRobots)
            _SearchRobots = Value
        End Set
    End Property

    ''' <summary>
    ''' Set only by ShowForUpdate; save fetches this key again before copying the screen values, so
    ''' it works on the stored record.
    ''' </summary>
    Private _SearchRobotsID As Guid

    ''' <summary>
    ''' Read only by Correction, which only ShowForAddNew calls, so presets never touch a record
    ''' opened for update.
    ''' </summary>
    Public DefaulValues As New Hashtable

    ''' <summary>
    ''' Overlays preset values from DefaulValues onto the record. Keys are the property names;
    ''' Guid entries may be a Guid or its text.
    ''' </summary>
    Public Sub Correction()
        If DefaulValues.ContainsKey("Name") Then SearchRobots.Name = CStr(DefaulValues("Name"))
        If DefaulValues.ContainsKey("Url") Then SearchRobots.Url = CStr(DefaulValues("Url"))
        If DefaulValues.ContainsKey("Description") Then SearchRobots.Description = CStr(DefaulValues("Description"))
        ' Text that is not in Guid format makes the Guid constructor throw a FormatException.
        If DefaulValues.ContainsKey("GroupID") Then SearchRobots.GroupID = New Guid(DefaulValues("GroupID").ToString)
        If DefaulValues.ContainsKey("AutoLoad") Then SearchRobots.AutoLoad = CBool(DefaulValues("AutoLoad"))
        If DefaulValues.ContainsKey("DualView") Then SearchRobots.DualView = CBool(DefaulValues("DualView"))
        ' CLng rounds a fractional value to an even whole number, e.g. "12.5" gives 12.
        If DefaulValues.ContainsKey("DualWidth") Then SearchRobots.DualWidth = CLng(DefaulValues("DualWidth"))
        If DefaulValues.ContainsKey("OpenLinksNewScreen") Then SearchRobots.OpenLinksNewScreen = CBool(DefaulValues("OpenLinksNewScreen"))
        If DefaulValues.ContainsKey("OpenRssFeeds") Then SearchRobots.OpenRssFeeds = CBool(DefaulValues("OpenRssFeeds"))
        If DefaulValues.ContainsKey("RemoveTabs") Then SearchRobots.RemoveTabs = CBool(DefaulValues("RemoveTabs"))
        If DefaulValues.ContainsKey("NeverClose") Then SearchRobots.NeverClose = CBool(DefaulValues("NeverClose"))
        If DefaulValues.ContainsKey("WidthTab") Then SearchRobots.WidthTab = CLng(DefaulValues("WidthTab"))
        If DefaulValues.ContainsKey("ImageBlock") Then SearchRobots.ImageBlock = CStr(DefaulValues("ImageBlock"))
        If DefaulValues.ContainsKey("DefaultValue") Then SearchRobots.DefaultValue = CBool(DefaulValues("DefaultValue"))
        If DefaulValues.ContainsKey("Hidden") Then SearchRobots.Hidden = CBool(DefaulValues("Hidden"))
    End Sub

    Sub ShowForAddNew()
        status = Mode.Addnew
        ' Correction runs after Clear, or the preset values would be wiped.
        SearchRobots.Clear()
        Correction()
        ' Filled after Correction, so the fields show the preset values.
        PutInformationOnTheSreen()
        txtTitleForm.Text = "Add new " & WordObject
    End Sub

    Sub ShowForUpdate(ByVal SearchRobotsID As Guid)
        status = Mode.Update
        _SearchRobotsID = SearchRobotsID
        ' Fetch loads the shared SearchRobots object before the title reads its Name.
        SearchRobots.Fetch(SearchRobotsID)
        txtTitleForm.Text = "Update " & WordObject & " " & SearchRobots.Name
        PutInformationOnTheSreen()
    End Sub

    Sub PutInformationOnTheSreen()
        TxtName.Text = SearchRobots.Name
        TxtName.Focus()
        TxtUrl.Text = SearchRobots.Url
        TxtDescription.Text = SearchRobots.Description
        Dim Groups As New Crm.ClsGroups
        ' The group list is read again on each fill, and the record's GroupID is passed as the
        ' preselected value.
        CmbGroupID.Init(Groups.DvwGroups, "GroupName", "GroupID", SearchRobots.GroupID)
        ChkAutoLoad.IsChecked = SearchRobots.AutoLoad
        ChkDualView.IsChecked = SearchRobots.DualView
        TxtDualWidth.Text = CStr(SearchRobots.DualWidth)
        ChkOpenLinksNewScreen.IsChecked = SearchRobots.OpenLinksNewScreen
        ChkOpenRssFeeds.IsChecked = SearchRobots.OpenRssFeeds
        ChkRemoveTabs.IsChecked = SearchRobots.RemoveTabs
        ChkNeverClose.IsChecked = SearchRobots.NeverClose
        TxtWidthTab.Text = CStr(SearchRobots.WidthTab)
        TxtImageBlock.Text = SearchRobots.ImageBlock
        ChkDefaultValue.IsChecked = SearchRobots.DefaultValue
        ChkHidden.IsChecked = SearchRobots.Hidden
    End Sub

    ''' <summary>
    ''' False when the input check or the write fails; the form then stays open.
    ''' </summary>
    Function save() As Boolean
        ' The input check runs first, so invalid input sets no refresh flag and fetches nothing.
        If Not CheckInput() Then Return False
        ' Set once the input passes, whether or not the write below succeeds.
        Refresh.Refresh_SearchRobots = True
        save = True
        ' In Add mode the object still holds the cleared record with the Correction presets.
        If status = Mode.Update Then SearchRobots.Fetch(_SearchRobotsID)

        SearchRobots.Name = TxtName.Text
        SearchRobots.Url = TxtUrl.Text
        SearchRobots.Description = TxtDescription.Text
        ' With no group picked, GroupID keeps the record's value: the stored one on update, the
        ' cleared or preset one on add.
        If CmbGroupID.SelectedValue <> "" Then SearchRobots.GroupID = New Guid(CmbGroupID.SelectedValue)
        SearchRobots.AutoLoad = CBool(ChkAutoLoad.IsChecked)
        SearchRobots.DualView = CBool(ChkDualView.IsChecked)
        ' An empty box becomes "0" on screen too; non-numeric text such as "abc" makes CLng throw,
        ' since CheckInput does not test numbers.
        If TxtDualWidth.Text = "" Then TxtDualWidth.Text = "0"
        SearchRobots.DualWidth = CLng(TxtDualWidth.Text)
        SearchRobots.OpenLinksNewScreen = CBool(ChkOpenLinksNewScreen.IsChecked)
        SearchRobots.OpenRssFeeds = CBool(ChkOpenRssFeeds.IsChecked)
        SearchRobots.RemoveTabs = CBool(ChkRemoveTabs.IsChecked)
        SearchRobots.NeverClose = CBool(ChkNeverClose.IsChecked)
        If TxtWidthTab.Text = "" Then TxtWidthTab.Text = "0"
        SearchRobots.WidthTab = CLng(TxtWidthTab.Text)
        SearchRobots.ImageBlock = TxtImageBlock.Text
        SearchRobots.DefaultValue = CBool(ChkDefaultValue.IsChecked)
        SearchRobots.Hidden = CBool(ChkHidden.IsChecked)

        ' save is already True, so only a failed Update or AddNew returns False, after showing
        ' ErrorMessage.
        Select Case status
            Case Mode.Update
                If Not SearchRobots.Update() Then
                    MsgBox(SearchRobots.ErrorMessage, MsgBoxStyle.OkOnly, "Update Error")
                    Return False
                End If
            Case Mode.Addnew
                If Not SearchRobots.AddNew() Then
                    MsgBox(SearchRobots.ErrorMessage, MsgBoxStyle.OkOnly, "Add new Error")
                    Return False
                End If
        End Select
    End Function

    Private Sub BtnOk_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnOK.Click
        ' The key is read from the record after the write, so the host gets the ID of the row just
        ' saved.
        If Not save() Then Exit Sub
        RaiseEvent HideScreenOk(SearchRobots.SearchRobotsID)
    End Sub

    Private Sub BtnCancel_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnCancel.Click
        ' After Save and New at least one record is written, so Cancel still reports OK.
        If Not MultipeAdd Then
            RaiseEvent HideScreenCancel()
        Else
            ' This is the ID from the latest Save and New, not from every record added in the
            ' session.
            RaiseEvent HideScreenOk(LastSavedSearchRobotsID)
        End If
    End Sub

    Function CheckInput() As Boolean
        CheckInput = True
        Dim ss As String = ""
        ' Line breaks only when sound is off: the text is then shown in a box, else only spoken.
        If Not options.Sound Then ss = vbCrLf
        Dim ErrorMessage As String = ""

        ' Both checks always run, so the message lists every missing field; if Name and Url are
        ' both empty, focus ends on TxtUrl.
        If TxtName.Text = "" Then
            ErrorMessage += "Name is a required field. " & ss
            TxtName.Focus()
            CheckInput = False
        End If
        If TxtUrl.Text = "" Then
            ErrorMessage += "Url is a required field. " & ss
            TxtUrl.Focus()
            CheckInput = False
        End If
        If ErrorMessage <> "" Then
            If Not options.Sound Then NorviTia.clsMessageBox.MessageBoxOK(ErrorMessage, "Input Error", Window.GetWindow(Me))
            ' Speak is called whether or not sound is on.
            speaker.Speak("" & ErrorMessage)
        End If
    End Function

    Private Property MultipeAdd As Boolean
    Private LastSavedSearchRobotsID As Guid

    Private Sub BtnNew_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnNew.Click
        If Not save() Then Exit Sub
        ' Kept before ShowForAddNew clears the record and its ID.
        LastSavedSearchRobotsID = SearchRobots.SearchRobotsID
        MultipeAdd = True
        ' This also switches a form opened for update into Add mode, so the next save adds a new
        ' row.
        ShowForAddNew()
    End Sub

    Sub CmbGroupIDButtonClick() Handles CmbGroupID.ButtonClicked
        ' Only administrators may open the group editor.
        If user.Administrator Then
            Dim Dialog As New ScrGroupsGrid2
            ' The record's group is the fallback; a group picked on screen but not yet saved
            ' overrides it.
            Dim GroupID As Guid = SearchRobots.GroupID
            If CmbGroupID.SelectedValue <> "" Then GroupID = New Guid(CmbGroupID.SelectedValue)
            Dialog.Owner = Window.GetWindow(Me)
            Dialog.ShowDialog()
            ' Reloaded so that new groups appear; the group picked on screen stays selected.
            Dim Groups As New Crm.ClsGroups
            CmbGroupID.Init(Groups.DvwGroups, "GroupName", "GroupID", GroupID)
        Else
            NorviTia.clsMessageBox.MessageBoxOK("You don't have the user rights to add new categories", "No User Rights", Window.GetWindow(Me))
        End If
    End Sub

End Class
