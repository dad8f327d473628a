''' <summary>
''' Editor for one Favorites row (Crm.ClsFavorites), hosted by ScrFavoritesDetail.
''' </summary>
Partial Public Class CtrlFavoritesDetail

    ''' <summary>
    ''' Raised with the saved record's FavoriteID, or by Cancel after Save and New was used.
    ''' </summary>
    Public Event HideScreenOk(ByVal FavoriteID As Guid)
    Public Event HideScreenCancel()

    Private Enum Mode
        Update = 1
        Addnew = 2
    End Enum
    Private status As Mode

    Public WordObject As String = "Favorite"

    ''' <summary>
    ''' Must be assigned by the host before ShowForAddNew or ShowForUpdate.
    ''' </summary>
    Private _Favorites As Crm.ClsFavorites
    Property Favorites() As Crm.ClsFavorites
        Get
            Return _Favorites
        End Get
        Set(ByVal Value As Crm.ClsFavorites)
            _Favorites = Value
        End Set
    End Property

    Private _FavoriteID As Guid

    Public DefaulValues As New Hashtable

    ''' <summary>
    ''' Overlays preset values from DefaulValues onto the record. Keys are the property names;
    ''' Guid entries may be a Guid or its text.
    ''' </summary>
    Public Sub Correction()
        If DefaulValues.ContainsKey("Name") Then Favorites.Name = CStr(DefaulValues("Name"))
        If DefaulValues.ContainsKey("Url") Then Favorites.Url = CStr(DefaulValues("Url"))
        If DefaulValues.ContainsKey("Description") Then Favorites.Description = CStr(DefaulValues("Description"))
        If DefaulValues.ContainsKey("GroupID") Then Favorites.GroupID = New Guid(DefaulValues("GroupID").ToString)
        If DefaulValues.ContainsKey("UserID") Then Favorites.UserID = New Guid(DefaulValues("UserID").ToString)
        If DefaulValues.ContainsKey("WidthTab") Then Favorites.WidthTab = CLng(DefaulValues("WidthTab"))
        If DefaulValues.ContainsKey("NewWindowSametab") Then Favorites.NewWindowSametab = CBool(DefaulValues("NewWindowSametab"))
        If DefaulValues.ContainsKey("NavigationHide") Then Favorites.NavigationHide = CBool(DefaulValues("NavigationHide"))
        If DefaulValues.ContainsKey("DefaultBrowser") Then Favorites.DefaultBrowser = CBool(DefaulValues("DefaultBrowser"))
        If DefaulValues.ContainsKey("ConfirmationBeforeClose") Then Favorites.ConfirmationBeforeClose = CBool(DefaulValues("ConfirmationBeforeClose"))
        If DefaulValues.ContainsKey("OpenRssFeeds") Then Favorites.OpenRssFeeds = CBool(DefaulValues("OpenRssFeeds"))
        If DefaulValues.ContainsKey("ImageBlock") Then Favorites.ImageBlock = CStr(DefaulValues("ImageBlock"))
        If DefaulValues.ContainsKey("Hidden") Then Favorites.Hidden = CBool(DefaulValues("Hidden"))
    End Sub

    Sub ShowForAddNew()
        status = Mode.Addnew
        ' Correction runs after Clear, or the preset values would be wiped.
        Favorites.Clear()
        Correction()
        PutInformationOnTheSreen()
        txtTitleForm.Text = "Add new " & WordObject
    End Sub

    Sub ShowForUpdate(ByVal FavoriteID As Guid)
        status = Mode.Update
        ' Kept so that save can fetch this record again before writing.
        _FavoriteID = FavoriteID
        Favorites.Fetch(FavoriteID)
        txtTitleForm.Text = "Update " & WordObject & " " & Favorites.Name
        PutInformationOnTheSreen()
    End Sub

    Sub PutInformationOnTheSreen()
        TxtName.Text = Favorites.Name
        TxtName.Focus()
        TxtUrl.Text = Favorites.Url
        TxtDescription.Text = Favorites.Description
        Dim Groups As New Crm.ClsGroups
        CmbGroupID.Init(Groups.DvwGroups, "GroupName", "GroupID", Favorites.GroupID)
        ChkNewWindowSametab.IsChecked = Favorites.NewWindowSametab
        ChkNavigationHide.IsChecked = Favorites.NavigationHide
        ChkDefaultBrowser.IsChecked = Favorites.DefaultBrowser
        ChkConfirmationBeforeClose.IsChecked = Favorites.ConfirmationBeforeClose
        ChkOpenRssFeeds.IsChecked = Favorites.OpenRssFeeds
        TxtWidthTab.Text = CStr(Favorites.WidthTab)
        TxtImageBlock.Text = Favorites.ImageBlock
        ChkHidden.IsChecked = Favorites.Hidden
    End Sub

    ''' <summary>
    ''' False when the input check or the write fails; the form then stays open.
    ''' </summary>
    Function save() As Boolean
        If Not CheckInput() Then Return False
        Refresh.Refresh_Favorites = True
        save = True
        ' In update mode the stored record is fetched again, so the fields this form does not
        ' show (Sequence, UserID, Checked, SearchInSite ...) keep their stored values.
        If status = Mode.Update Then Favorites.Fetch(_FavoriteID)

        Favorites.Name = TxtName.Text
        Favorites.Url = TxtUrl.Text
        Favorites.Description = TxtDescription.Text
        ' An empty selection leaves GroupID as it was fetched or preset.
        If CmbGroupID.SelectedValue <> "" Then Favorites.GroupID = New Guid(CmbGroupID.SelectedValue)
        Favorites.NewWindowSametab = CBool(ChkNewWindowSametab.IsChecked)
        Favorites.NavigationHide = CBool(ChkNavigationHide.IsChecked)
        Favorites.DefaultBrowser = CBool(ChkDefaultBrowser.IsChecked)
        Favorites.ConfirmationBeforeClose = CBool(ChkConfirmationBeforeClose.IsChecked)
        Favorites.OpenRssFeeds = CBool(ChkOpenRssFeeds.IsChecked)
        If TxtWidthTab.Text = "" Then TxtWidthTab.Text = "0"
        Favorites.WidthTab = CLng(TxtWidthTab.Text)
        Favorites.ImageBlock = TxtImageBlock.Text
        Favorites.Hidden = CBool(ChkHidden.IsChecked)

        Select Case status
            Case Mode.Update
                If Not Favorites.Update() Then
                    MsgBox(Favorites.ErrorMessage, MsgBoxStyle.OkOnly, "Update Error")
                    Return False
                End If
            Case Mode.Addnew
                ' A new favorite belongs to the current user.
                Favorites.UserID = user.UserID
                Favorites.PrivateItem = user.PrivateItem
                If Not Favorites.AddNew() Then
                    MsgBox(Favorites.ErrorMessage, MsgBoxStyle.OkOnly, "Add new Error")
                    Return False
                End If
        End Select
    End Function

    Private Sub BtnOk_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnOK.Click
        If Not save() Then Exit Sub
        RaiseEvent HideScreenOk(Favorites.FavoriteID)
    End Sub

    Private Sub BtnCancel_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnCancel.Click
        ' After Save and New at least one record is written, so Cancel still reports OK.
        If Not MultipeAdd Then
            RaiseEvent HideScreenCancel()
        Else
            RaiseEvent HideScreenOk(LastSavedFavoriteID)
        End If
    End Sub

    Function CheckInput() As Boolean
        CheckInput = True
        Dim ss As String = ""
        ' Line breaks only when sound is off: the text is then shown in a box, else only spoken.
        If Not options.Sound Then ss = vbCrLf
        Dim ErrorMessage As String = ""

        If status = Mode.Addnew Then
            If Favorites.ExistsName(TxtName.Text) Then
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
        If TxtUrl.Text = "" Then
            ErrorMessage += "Url is a required field. " & ss
            TxtUrl.Focus()
            CheckInput = False
        End If
        If ErrorMessage <> "" Then
            If Not options.Sound Then NorviTia.clsMessageBox.MessageBoxOK(ErrorMessage, "Input Error", Window.GetWindow(Me))
            speaker.Speak("" & ErrorMessage)
        End If
    End Function

    Private Property MultipeAdd As Boolean
    Private LastSavedFavoriteID As Guid

    Private Sub BtnNew_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnNew.Click
        If Not save() Then Exit Sub
        LastSavedFavoriteID = Favorites.FavoriteID
        MultipeAdd = True
        ShowForAddNew()
    End Sub

    Sub CmbGroupIDButtonClick() Handles CmbGroupID.ButtonClicked
        ' Only administrators may open the group editor.
        If user.Administrator Then
            Dim Dialog As New ScrGroupsGrid2
            Dim GroupID As Guid = Favorites.GroupID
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
