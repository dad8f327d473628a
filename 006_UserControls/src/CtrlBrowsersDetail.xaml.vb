''' <summary>
''' Editor for one Browsers row (Crm.ClsBrowsers: another browser a page can be opened in),
''' hosted by ScrBrowsersDetail.
''' </summary>
Partial Public Class CtrlBrowsersDetail

    ''' <summary>
    ''' Raised with the saved record's BrowserID, or by Cancel after Save and New was used.
    ''' </summary>
    Public Event HideScreenOk(ByVal BrowserID As Guid)
    Public Event HideScreenCancel()

    Private Enum Mode
        Update = 1
        Addnew = 2
    End Enum
    Private status As Mode

    Public WordObject As String = "Browser"

    ''' <summary>
    ''' Must be assigned by the host before ShowForAddNew or ShowForUpdate.
    ''' </summary>
    Private _Browsers As Crm.ClsBrowsers
    Property Browsers() As Crm.ClsBrowsers
        Get
            Return _Browsers
        End Get
        Set(ByVal Value As Crm.ClsBrowsers)
            _Browsers = Value
        End Set
    End Property

    Private _BrowserID As Guid

    Public DefaulValues As New Hashtable

    ''' <summary>
    ''' Overlays preset values from DefaulValues onto the record. Keys are the property names.
    ''' </summary>
    Public Sub Correction()
        If DefaulValues.ContainsKey("BrowserName") Then Browsers.BrowserName = CStr(DefaulValues("BrowserName"))
        If DefaulValues.ContainsKey("Executable") Then Browsers.Executable = CStr(DefaulValues("Executable"))
        If DefaulValues.ContainsKey("Download") Then Browsers.Download = CStr(DefaulValues("Download"))
        If DefaulValues.ContainsKey("RegistryKey") Then Browsers.RegistryKey = CStr(DefaulValues("RegistryKey"))
    End Sub

    Sub ShowForAddNew()
        status = Mode.Addnew
        ' Correction runs after Clear, or the preset values would be wiped.
        Browsers.Clear()
        Correction()
        PutInformationOnTheSreen()
        txtTitleForm.Text = "Add new " & WordObject
    End Sub

    Sub ShowForUpdate(ByVal BrowserID As Guid)
        status = Mode.Update
        ' Kept so that save can fetch this record again before writing.
        _BrowserID = BrowserID
        Browsers.Fetch(BrowserID)
        txtTitleForm.Text = "Update " & WordObject & " " & Browsers.BrowserName
        PutInformationOnTheSreen()
    End Sub

    Sub PutInformationOnTheSreen()
        TxtBrowserName.Text = Browsers.BrowserName
        TxtBrowserName.Focus()
        TxtExecutable.Text = Browsers.Executable
        TxtDownload.Text = Browsers.Download
        TxtRegistryKey.Text = Browsers.RegistryKey
    End Sub

    ''' <summary>
    ''' False when the input check or the write fails; the form then stays open.
    ''' </summary>
    Function save() As Boolean
        If Not CheckInput() Then Return False
        save = True
        If status = Mode.Update Then Browsers.Fetch(_BrowserID)

        Browsers.BrowserName = TxtBrowserName.Text
        Browsers.Executable = TxtExecutable.Text
        Browsers.Download = TxtDownload.Text
        Browsers.RegistryKey = TxtRegistryKey.Text

        Select Case status
            Case Mode.Update
                If Not Browsers.Update() Then
                    MsgBox(Browsers.ErrorMessage, MsgBoxStyle.OkOnly, "Update Error")
                    Return False
                End If
            Case Mode.Addnew
                If Not Browsers.AddNew() Then
                    MsgBox(Browsers.ErrorMessage, MsgBoxStyle.OkOnly, "Add new Error")
                    Return False
                End If
        End Select
    End Function

    Private Sub BtnOk_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnOK.Click
        If Not save() Then Exit Sub
        RaiseEvent HideScreenOk(Browsers.BrowserID)
    End Sub

    Private Sub BtnCancel_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnCancel.Click
        ' After Save and New at least one record is written, so Cancel still reports OK.
        If Not MultipeAdd Then
            RaiseEvent HideScreenCancel()
        Else
            RaiseEvent HideScreenOk(LastSavedBrowserID)
        End If
    End Sub

    Function CheckInput() As Boolean
        CheckInput = True
        Dim ss As String = ""
        ' Line breaks only when sound is off: the text is then shown in a box, else only spoken.
        If Not options.Sound Then ss = vbCrLf
        Dim ErrorMessage As String = ""

        If TxtBrowserName.Text = "" Then
            ErrorMessage += "Name is a required field. " & ss
            TxtBrowserName.Focus()
            CheckInput = False
        End If
        If TxtExecutable.Text = "" Then
            ErrorMessage += "Program is a required field. " & ss
            TxtExecutable.Focus()
            CheckInput = False
        End If
        If ErrorMessage <> "" Then
            If Not options.Sound Then NorviTia.clsMessageBox.MessageBoxOK(ErrorMessage, "Input Error", Window.GetWindow(Me))
            speaker.Speak("" & ErrorMessage)
        End If
    End Function

    Private Property MultipeAdd As Boolean
    Private LastSavedBrowserID As Guid

    Private Sub BtnNew_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnNew.Click
        If Not save() Then Exit Sub
        LastSavedBrowserID = Browsers.BrowserID
        MultipeAdd = True
        ShowForAddNew()
    End Sub

End Class
