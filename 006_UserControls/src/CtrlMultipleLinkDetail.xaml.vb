''' <summary>
''' Editor for one MultipleLink row (Crm.ClsMultipleLink: a named collection of links),
''' hosted by ScrMultipleLinkDetail.
''' </summary>
Partial Public Class CtrlMultipleLinkDetail

    ''' <summary>
    ''' Raised with the saved record's MutipleLinkID, or by Cancel after Save and New was used.
    ''' </summary>
    Public Event HideScreenOk(ByVal MutipleLinkID As Guid)
    Public Event HideScreenCancel()

    Private Enum Mode
        Update = 1
        Addnew = 2
    End Enum
    Private status As Mode

    Public WordObject As String = "Multiple Link"

    ''' <summary>
    ''' Must be assigned by the host before ShowForAddNew or ShowForUpdate.
    ''' </summary>
    Private _MultipleLink As Crm.ClsMultipleLink
    Property MultipleLink() As Crm.ClsMultipleLink
        Get
            Return _MultipleLink
        End Get
        Set(ByVal Value As Crm.ClsMultipleLink)
            _MultipleLink = Value
        End Set
    End Property

    Private _MutipleLinkID As Guid

    Public DefaulValues As New Hashtable

    ''' <summary>
    ''' Overlays preset values from DefaulValues onto the record. Keys are the property names;
    ''' Guid entries may be a Guid or its text.
    ''' </summary>
    Public Sub Correction()
        If DefaulValues.ContainsKey("Name") Then MultipleLink.Name = CStr(DefaulValues("Name"))
        If DefaulValues.ContainsKey("GroupID") Then MultipleLink.GroupID = New Guid(DefaulValues("GroupID").ToString)
        If DefaulValues.ContainsKey("UserID") Then MultipleLink.UserID = New Guid(DefaulValues("UserID").ToString)
        If DefaulValues.ContainsKey("OneTabItems") Then MultipleLink.OneTabItems = CLng(DefaulValues("OneTabItems"))
        If DefaulValues.ContainsKey("OneTabView") Then MultipleLink.OneTabView = CBool(DefaulValues("OneTabView"))
        If DefaulValues.ContainsKey("FitOnePage") Then MultipleLink.FitOnePage = CBool(DefaulValues("FitOnePage"))
        If DefaulValues.ContainsKey("LinksSameTab") Then MultipleLink.LinksSameTab = CBool(DefaulValues("LinksSameTab"))
        If DefaulValues.ContainsKey("RemoveTabs") Then MultipleLink.RemoveTabs = CBool(DefaulValues("RemoveTabs"))
        If DefaulValues.ContainsKey("ImageBlock") Then MultipleLink.ImageBlock = CStr(DefaulValues("ImageBlock"))
    End Sub

    Sub ShowForAddNew()
        status = Mode.Addnew
        ' Correction runs after Clear, or the preset values would be wiped.
        MultipleLink.Clear()
        Correction()
        PutInformationOnTheSreen()
        txtTitleForm.Text = "Add new " & WordObject
    End Sub

    Sub ShowForUpdate(ByVal MutipleLinkID As Guid)
        status = Mode.Update
        ' Kept so that save can fetch this record again before writing.
        _MutipleLinkID = MutipleLinkID
        MultipleLink.Fetch(MutipleLinkID)
        txtTitleForm.Text = "Update " & WordObject & " " & MultipleLink.Name
        PutInformationOnTheSreen()
    End Sub

    Sub PutInformationOnTheSreen()
        TxtName.Text = MultipleLink.Name
        TxtName.Focus()
        Dim Groups As New Crm.ClsGroups
        CmbGroupID.Init(Groups.DvwGroups, "GroupName", "GroupID", MultipleLink.GroupID)
        TxtOneTabItems.Text = CStr(MultipleLink.OneTabItems)
        ChkOneTabView.IsChecked = MultipleLink.OneTabView
        ChkFitOnePage.IsChecked = MultipleLink.FitOnePage
        ChkLinksSameTab.IsChecked = MultipleLink.LinksSameTab
        ChkRemoveTabs.IsChecked = MultipleLink.RemoveTabs
        TxtImageBlock.Text = MultipleLink.ImageBlock
    End Sub

    ''' <summary>
    ''' False when the input check or the write fails; the form then stays open.
    ''' </summary>
    Function save() As Boolean
        If Not CheckInput() Then Return False
        Refresh.Refresh_MultipleLink = True
        save = True
        ' In update mode the stored record is fetched again, so UserID keeps its stored value.
        If status = Mode.Update Then MultipleLink.Fetch(_MutipleLinkID)

        MultipleLink.Name = TxtName.Text
        ' An empty selection leaves GroupID as it was fetched or preset.
        If CmbGroupID.SelectedValue <> "" Then MultipleLink.GroupID = New Guid(CmbGroupID.SelectedValue)
        If TxtOneTabItems.Text = "" Then TxtOneTabItems.Text = "0"
        MultipleLink.OneTabItems = CLng(TxtOneTabItems.Text)
        MultipleLink.OneTabView = CBool(ChkOneTabView.IsChecked)
        MultipleLink.FitOnePage = CBool(ChkFitOnePage.IsChecked)
        MultipleLink.LinksSameTab = CBool(ChkLinksSameTab.IsChecked)
        MultipleLink.RemoveTabs = CBool(ChkRemoveTabs.IsChecked)
        MultipleLink.ImageBlock = TxtImageBlock.Text

        Select Case status
            Case Mode.Update
                If Not MultipleLink.Update() Then
                    MsgBox(MultipleLink.ErrorMessage, MsgBoxStyle.OkOnly, "Update Error")
                    Return False
                End If
            Case Mode.Addnew
                ' A new collection belongs to the current user.
                MultipleLink.UserID = user.UserID
                MultipleLink.PrivateItem = user.PrivateItem
                If Not MultipleLink.AddNew() Then
                    MsgBox(MultipleLink.ErrorMessage, MsgBoxStyle.OkOnly, "Add new Error")
                    Return False
                End If
        End Select
    End Function

    Private Sub BtnOk_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnOK.Click
        If Not save() Then Exit Sub
        RaiseEvent HideScreenOk(MultipleLink.MutipleLinkID)
    End Sub

    Private Sub BtnCancel_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnCancel.Click
        ' After Save and New at least one record is written, so Cancel still reports OK.
        If Not MultipeAdd Then
            RaiseEvent HideScreenCancel()
        Else
            RaiseEvent HideScreenOk(LastSavedMutipleLinkID)
        End If
    End Sub

    Function CheckInput() As Boolean
        CheckInput = True
        Dim ss As String = ""
        ' Line breaks only when sound is off: the text is then shown in a box, else only spoken.
        If Not options.Sound Then ss = vbCrLf
        Dim ErrorMessage As String = ""

        If status = Mode.Addnew Then
            If MultipleLink.ExistsName(TxtName.Text) Then
                ErrorMessage += "A record with the Name " & TxtName.Text & " already exists " & ss
                TxtName.Focus()
                CheckInput = False
            End If
        End If
        If TxtName.Text = "" Then
            ErrorMessage += "Name is a required field. " & ss
            TxtName.Focus()
            CheckInput = False
        End If
        If ErrorMessage <> "" Then
            If Not options.Sound Then NorviTia.clsMessageBox.MessageBoxOK(ErrorMessage, "Input Error", Window.GetWindow(Me))
            speaker.Speak("" & ErrorMessage)
        End If
    End Function

    Private Property MultipeAdd As Boolean
    Private LastSavedMutipleLinkID As Guid

    Private Sub BtnNew_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnNew.Click
        If Not save() Then Exit Sub
        LastSavedMutipleLinkID = MultipleLink.MutipleLinkID
        MultipeAdd = True
        ShowForAddNew()
    End Sub

    Sub CmbGroupIDButtonClick() Handles CmbGroupID.ButtonClicked
        ' Only administrators may open the group editor.
        If user.Administrator Then
            Dim Dialog As New ScrGroupsGrid2
            Dim GroupID As Guid = MultipleLink.GroupID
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
