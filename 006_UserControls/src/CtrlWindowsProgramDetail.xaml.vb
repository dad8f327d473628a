''' <summary>
''' Editor for one WindowsProgram row (Crm.ClsWindowsProgram: a program the menu starts), hosted
''' by ScrWindowsProgramDetail.
''' </summary>
Partial Public Class CtrlWindowsProgramDetail

    ''' <summary>
    ''' Raised with the saved record's WindowProgramID, or by Cancel after Save and New was used.
    ''' </summary>
    Public Event HideScreenOk(ByVal WindowProgramID As Guid)
    Public Event HideScreenCancel()

    Private Enum Mode
        Update = 1
        Addnew = 2
    End Enum
    Private status As Mode

    Public WordObject As String = "Windows Program"

    ''' <summary>
    ''' Must be assigned by the host before ShowForAddNew or ShowForUpdate.
    ''' </summary>
    Private _WindowsProgram As Crm.ClsWindowsProgram
    Property WindowsProgram() As Crm.ClsWindowsProgram
        Get
            Return _WindowsProgram
        End Get
        Set(ByVal Value As Crm.ClsWindowsProgram)
            _WindowsProgram = Value
        End Set
    End Property

    Private _WindowProgramID As Guid

    Public DefaulValues As New Hashtable

    ''' <summary>
    ''' Overlays preset values from DefaulValues onto the record. Keys are the property names;
    ''' Guid entries may be a Guid or its text.
    ''' </summary>
    Public Sub Correction()
        If DefaulValues.ContainsKey("Name") Then WindowsProgram.Name = CStr(DefaulValues("Name"))
        If DefaulValues.ContainsKey("FileName") Then WindowsProgram.FileName = CStr(DefaulValues("FileName"))
        If DefaulValues.ContainsKey("Arguments") Then WindowsProgram.Arguments = CStr(DefaulValues("Arguments"))
        If DefaulValues.ContainsKey("Action") Then WindowsProgram.Action = CStr(DefaulValues("Action"))
        If DefaulValues.ContainsKey("InstallationFile") Then WindowsProgram.InstallationFile = CStr(DefaulValues("InstallationFile"))
        If DefaulValues.ContainsKey("InstallationKey") Then WindowsProgram.InstallationKey = CStr(DefaulValues("InstallationKey"))
        If DefaulValues.ContainsKey("StartUpMap") Then WindowsProgram.StartUpMap = CStr(DefaulValues("StartUpMap"))
        If DefaulValues.ContainsKey("GroupID") Then WindowsProgram.GroupID = New Guid(DefaulValues("GroupID").ToString)
        If DefaulValues.ContainsKey("ImageBlock") Then WindowsProgram.ImageBlock = CStr(DefaulValues("ImageBlock"))
        If DefaulValues.ContainsKey("Hidden") Then WindowsProgram.Hidden = CBool(DefaulValues("Hidden"))
    End Sub

    Sub ShowForAddNew()
        status = Mode.Addnew
        ' Correction runs after Clear, or the preset values would be wiped.
        WindowsProgram.Clear()
        Correction()
        PutInformationOnTheSreen()
        txtTitleForm.Text = "Add new " & WordObject
    End Sub

    Sub ShowForUpdate(ByVal WindowProgramID As Guid)
        status = Mode.Update
        ' Kept so that save can fetch this record again before writing.
        _WindowProgramID = WindowProgramID
        WindowsProgram.Fetch(WindowProgramID)
        txtTitleForm.Text = "Update " & WordObject & " " & WindowsProgram.Name
        PutInformationOnTheSreen()
    End Sub

    Sub PutInformationOnTheSreen()
        TxtName.Text = WindowsProgram.Name
        TxtName.Focus()
        TxtFileName.Text = WindowsProgram.FileName
        TxtArguments.Text = WindowsProgram.Arguments
        TxtAction.Text = WindowsProgram.Action
        TxtInstallationFile.Text = WindowsProgram.InstallationFile
        TxtInstallationKey.Text = WindowsProgram.InstallationKey
        TxtStartUpMap.Text = WindowsProgram.StartUpMap
        Dim Groups As New Crm.ClsGroups
        CmbGroupID.Init(Groups.DvwGroups, "GroupName", "GroupID", WindowsProgram.GroupID)
        TxtImageBlock.Text = WindowsProgram.ImageBlock
        ChkHidden.IsChecked = WindowsProgram.Hidden
    End Sub

    ''' <summary>
    ''' False when the input check or the write fails; the form then stays open.
    ''' </summary>
    Function save() As Boolean
        If Not CheckInput() Then Return False
        Refresh.Refresh_WindowsProgram = True
        save = True
        ' In update mode the stored record is fetched again, so Sequence keeps its stored value.
        If status = Mode.Update Then WindowsProgram.Fetch(_WindowProgramID)

        WindowsProgram.Name = TxtName.Text
        WindowsProgram.FileName = TxtFileName.Text
        WindowsProgram.Arguments = TxtArguments.Text
        WindowsProgram.Action = TxtAction.Text
        WindowsProgram.InstallationFile = TxtInstallationFile.Text
        WindowsProgram.InstallationKey = TxtInstallationKey.Text
        WindowsProgram.StartUpMap = TxtStartUpMap.Text
        ' An empty selection leaves GroupID as it was fetched or preset.
        If CmbGroupID.SelectedValue <> "" Then WindowsProgram.GroupID = New Guid(CmbGroupID.SelectedValue)
        WindowsProgram.ImageBlock = TxtImageBlock.Text
        WindowsProgram.Hidden = CBool(ChkHidden.IsChecked)

        Select Case status
            Case Mode.Update
                If Not WindowsProgram.Update() Then
                    MsgBox(WindowsProgram.ErrorMessage, MsgBoxStyle.OkOnly, "Update Error")
                    Return False
                End If
            Case Mode.Addnew
                If Not WindowsProgram.AddNew() Then
                    MsgBox(WindowsProgram.ErrorMessage, MsgBoxStyle.OkOnly, "Add new Error")
                    Return False
                End If
        End Select
    End Function

    Private Sub BtnOk_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnOK.Click
        If Not save() Then Exit Sub
        RaiseEvent HideScreenOk(WindowsProgram.WindowProgramID)
    End Sub

    Private Sub BtnCancel_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnCancel.Click
        ' After Save and New at least one record is written, so Cancel still reports OK.
        If Not MultipeAdd Then
            RaiseEvent HideScreenCancel()
        Else
            RaiseEvent HideScreenOk(LastSavedWindowProgramID)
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
        If TxtFileName.Text = "" Then
            ErrorMessage += "Program is a required field. " & ss
            TxtFileName.Focus()
            CheckInput = False
        End If
        If ErrorMessage <> "" Then
            If Not options.Sound Then NorviTia.clsMessageBox.MessageBoxOK(ErrorMessage, "Input Error", Window.GetWindow(Me))
            speaker.Speak("" & ErrorMessage)
        End If
    End Function

    Private Property MultipeAdd As Boolean
    Private LastSavedWindowProgramID As Guid

    Private Sub BtnNew_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnNew.Click
        If Not save() Then Exit Sub
        LastSavedWindowProgramID = WindowsProgram.WindowProgramID
        MultipeAdd = True
        ShowForAddNew()
    End Sub

    Sub CmbGroupIDButtonClick() Handles CmbGroupID.ButtonClicked
        ' Only administrators may open the group editor.
        If user.Administrator Then
            Dim Dialog As New ScrGroupsGrid2
            Dim GroupID As Guid = WindowsProgram.GroupID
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
