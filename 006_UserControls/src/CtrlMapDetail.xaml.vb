''' <summary>
''' Editor for one Map row (Crm.ClsMap: a folder shown in a tab), hosted by ScrMapDetail.
''' </summary>
Partial Public Class CtrlMapDetail

    ''' <summary>
    ''' Raised with the saved record's MapID, or by Cancel after Save and New was used.
    ''' </summary>
    Public Event HideScreenOk(ByVal MapID As Guid)
    Public Event HideScreenCancel()

    Private Enum Mode
        Update = 1
        Addnew = 2
    End Enum
    Private status As Mode

    Public WordObject As String = "Map"

    ''' <summary>
    ''' Must be assigned by the host before ShowForAddNew or ShowForUpdate.
    ''' </summary>
    Private _Map As Crm.ClsMap
    Property Map() As Crm.ClsMap
        Get
            Return _Map
        End Get
        Set(ByVal Value As Crm.ClsMap)
            _Map = Value
        End Set
    End Property

    Private _MapID As Guid

    Public DefaulValues As New Hashtable

    ''' <summary>
    ''' Overlays preset values from DefaulValues onto the record. Keys are the property names;
    ''' GroupID may be a Guid or its text.
    ''' </summary>
    Public Sub Correction()
        If DefaulValues.ContainsKey("Name") Then Map.Name = CStr(DefaulValues("Name"))
        If DefaulValues.ContainsKey("Map") Then Map.Map = CStr(DefaulValues("Map"))
        If DefaulValues.ContainsKey("UseSpecialMap") Then Map.UseSpecialMap = CBool(DefaulValues("UseSpecialMap"))
        If DefaulValues.ContainsKey("SpecialMapID") Then Map.SpecialMapID = CLng(DefaulValues("SpecialMapID"))
        If DefaulValues.ContainsKey("GroupID") Then Map.GroupID = New Guid(DefaulValues("GroupID").ToString)
        If DefaulValues.ContainsKey("WidthTab") Then Map.WidthTab = CLng(DefaulValues("WidthTab"))
        If DefaulValues.ContainsKey("ImageBlock") Then Map.ImageBlock = CStr(DefaulValues("ImageBlock"))
        If DefaulValues.ContainsKey("Hidden") Then Map.Hidden = CBool(DefaulValues("Hidden"))
    End Sub

    Sub ShowForAddNew()
        status = Mode.Addnew
        ' Correction runs after Clear, or the preset values would be wiped.
        Map.Clear()
        Correction()
        PutInformationOnTheSreen()
        txtTitleForm.Text = "Add new " & WordObject
    End Sub

    Sub ShowForUpdate(ByVal MapID As Guid)
        status = Mode.Update
        ' Kept so that save can fetch this record again before writing.
        _MapID = MapID
        Map.Fetch(MapID)
        txtTitleForm.Text = "Update " & WordObject & " " & Map.Name
        PutInformationOnTheSreen()
    End Sub

    Sub PutInformationOnTheSreen()
        TxtName.Text = Map.Name
        TxtName.Focus()
        TxtMap.Text = Map.Map
        ChkUseSpecialMap.IsChecked = Map.UseSpecialMap
        TxtSpecialMapID.Text = CStr(Map.SpecialMapID)
        Dim Groups As New Crm.ClsGroups
        CmbGroupID.Init(Groups.DvwGroups, "GroupName", "GroupID", Map.GroupID)
        TxtWidthTab.Text = CStr(Map.WidthTab)
        TxtImageBlock.Text = Map.ImageBlock
        ChkHidden.IsChecked = Map.Hidden
    End Sub

    ''' <summary>
    ''' False when the input check or the write fails; the form then stays open.
    ''' </summary>
    Function save() As Boolean
        If Not CheckInput() Then Return False
        Refresh.Refresh_Map = True
        save = True
        If status = Mode.Update Then Map.Fetch(_MapID)

        Map.Name = TxtName.Text
        Map.Map = TxtMap.Text
        Map.UseSpecialMap = CBool(ChkUseSpecialMap.IsChecked)
        If TxtSpecialMapID.Text = "" Then TxtSpecialMapID.Text = "0"
        Map.SpecialMapID = CLng(TxtSpecialMapID.Text)
        ' An empty selection leaves GroupID as it was fetched or preset.
        If CmbGroupID.SelectedValue <> "" Then Map.GroupID = New Guid(CmbGroupID.SelectedValue)
        If TxtWidthTab.Text = "" Then TxtWidthTab.Text = "0"
        Map.WidthTab = CLng(TxtWidthTab.Text)
        Map.ImageBlock = TxtImageBlock.Text
        Map.Hidden = CBool(ChkHidden.IsChecked)

        Select Case status
            Case Mode.Update
                If Not Map.Update() Then
                    MsgBox(Map.ErrorMessage, MsgBoxStyle.OkOnly, "Update Error")
                    Return False
                End If
            Case Mode.Addnew
                ' A new map belongs to the current user.
                Map.UserID = user.UserID
                Map.PrivateItem = user.PrivateItem
                If Not Map.AddNew() Then
                    MsgBox(Map.ErrorMessage, MsgBoxStyle.OkOnly, "Add new Error")
                    Return False
                End If
        End Select
    End Function

    Private Sub BtnOk_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnOK.Click
        If Not save() Then Exit Sub
        RaiseEvent HideScreenOk(Map.MapID)
    End Sub

    Private Sub BtnCancel_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnCancel.Click
        ' After Save and New at least one record is written, so Cancel still reports OK.
        If Not MultipeAdd Then
            RaiseEvent HideScreenCancel()
        Else
            RaiseEvent HideScreenOk(LastSavedMapID)
        End If
    End Sub

    Function CheckInput() As Boolean
        CheckInput = True
        Dim ss As String = ""
        ' Line breaks only when sound is off: the text is then shown in a box, else only spoken.
        If Not options.Sound Then ss = vbCrLf
        Dim ErrorMessage As String = ""

        If TxtName.Text = "" Then
            ErrorMessage += "Name is a required field. " & ss
            TxtName.Focus()
            CheckInput = False
        End If
        If TxtMap.Text = "" AndAlso Not CBool(ChkUseSpecialMap.IsChecked) Then
            ErrorMessage += "Folder is a required field. " & ss
            TxtMap.Focus()
            CheckInput = False
        End If
        If ErrorMessage <> "" Then
            If Not options.Sound Then NorviTia.clsMessageBox.MessageBoxOK(ErrorMessage, "Input Error", Window.GetWindow(Me))
            speaker.Speak("" & ErrorMessage)
        End If
    End Function

    Private Property MultipeAdd As Boolean
    Private LastSavedMapID As Guid

    Private Sub BtnNew_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnNew.Click
        If Not save() Then Exit Sub
        LastSavedMapID = Map.MapID
        MultipeAdd = True
        ShowForAddNew()
    End Sub

    Sub CmbGroupIDButtonClick() Handles CmbGroupID.ButtonClicked
        ' Only administrators may open the group editor.
        If user.Administrator Then
            Dim Dialog As New ScrGroupsGrid2
            Dim GroupID As Guid = Map.GroupID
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
