''' <summary>
''' Editor for one PsWds row (Crm.ClsPsWds: a stored logon and password), hosted by
''' ScrPsWdsDetail.
''' </summary>
Partial Public Class CtrlPsWdsDetail

    ''' <summary>
    ''' Raised with the saved record's PsWdID, or by Cancel after Save and New was used.
    ''' </summary>
    Public Event HideScreenOk(ByVal PsWdID As Guid)
    Public Event HideScreenCancel()

    Private Enum Mode
        Update = 1
        Addnew = 2
    End Enum
    Private status As Mode

    Public WordObject As String = "Password"

    ''' <summary>
    ''' Must be assigned by the host before ShowForAddNew or ShowForUpdate.
    ''' </summary>
    Private _PsWds As Crm.ClsPsWds
    Property PsWds() As Crm.ClsPsWds
        Get
            Return _PsWds
        End Get
        Set(ByVal Value As Crm.ClsPsWds)
            _PsWds = Value
        End Set
    End Property

    Private _PsWdID As Guid

    Public DefaulValues As New Hashtable

    ''' <summary>
    ''' Overlays preset values from DefaulValues onto the record. Keys are the property names;
    ''' UserID may be a Guid or its text.
    ''' </summary>
    Public Sub Correction()
        If DefaulValues.ContainsKey("UserID") Then PsWds.UserID = New Guid(DefaulValues("UserID").ToString)
        If DefaulValues.ContainsKey("PassWordName") Then PsWds.PassWordName = CStr(DefaulValues("PassWordName"))
        If DefaulValues.ContainsKey("LogonID") Then PsWds.LogonID = CStr(DefaulValues("LogonID"))
        If DefaulValues.ContainsKey("Pswd") Then PsWds.Pswd = CStr(DefaulValues("Pswd"))
        If DefaulValues.ContainsKey("Hint") Then PsWds.Hint = CStr(DefaulValues("Hint"))
    End Sub

    Sub ShowForAddNew()
        status = Mode.Addnew
        ' Correction runs after Clear, or the preset values would be wiped.
        PsWds.Clear()
        Correction()
        PutInformationOnTheSreen()
        txtTitleForm.Text = "Add new " & WordObject
    End Sub

    Sub ShowForUpdate(ByVal PsWdID As Guid)
        status = Mode.Update
        ' Kept so that save can fetch this record again before writing.
        _PsWdID = PsWdID
        PsWds.Fetch(PsWdID)
        txtTitleForm.Text = "Update " & WordObject & " " & PsWds.PassWordName
        PutInformationOnTheSreen()
    End Sub

    Sub PutInformationOnTheSreen()
        TxtPassWordName.Text = PsWds.PassWordName
        TxtPassWordName.Focus()
        TxtLogonID.Text = PsWds.LogonID
        TxtPswd.Password = PsWds.Pswd
        TxtHint.Text = PsWds.Hint
    End Sub

    ''' <summary>
    ''' False when the input check or the write fails; the form then stays open.
    ''' </summary>
    Function save() As Boolean
        If Not CheckInput() Then Return False
        save = True
        ' In update mode the stored record is fetched again, so UserID keeps its stored value.
        If status = Mode.Update Then PsWds.Fetch(_PsWdID)

        PsWds.PassWordName = TxtPassWordName.Text
        PsWds.LogonID = TxtLogonID.Text
        PsWds.Pswd = TxtPswd.Password
        PsWds.Hint = TxtHint.Text

        Select Case status
            Case Mode.Update
                If Not PsWds.Update() Then
                    MsgBox(PsWds.ErrorMessage, MsgBoxStyle.OkOnly, "Update Error")
                    Return False
                End If
            Case Mode.Addnew
                If Not PsWds.AddNew() Then
                    MsgBox(PsWds.ErrorMessage, MsgBoxStyle.OkOnly, "Add new Error")
                    Return False
                End If
        End Select
    End Function

    Private Sub BtnOk_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnOK.Click
        If Not save() Then Exit Sub
        RaiseEvent HideScreenOk(PsWds.PsWdID)
    End Sub

    Private Sub BtnCancel_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnCancel.Click
        ' After Save and New at least one record is written, so Cancel still reports OK.
        If Not MultipeAdd Then
            RaiseEvent HideScreenCancel()
        Else
            RaiseEvent HideScreenOk(LastSavedPsWdID)
        End If
    End Sub

    Function CheckInput() As Boolean
        CheckInput = True
        Dim ss As String = ""
        ' Line breaks only when sound is off: the text is then shown in a box, else only spoken.
        If Not options.Sound Then ss = vbCrLf
        Dim ErrorMessage As String = ""

        If TxtPassWordName.Text = "" Then
            ErrorMessage += "Name is a required field. " & ss
            TxtPassWordName.Focus()
            CheckInput = False
        End If
        If ErrorMessage <> "" Then
            If Not options.Sound Then NorviTia.clsMessageBox.MessageBoxOK(ErrorMessage, "Input Error", Window.GetWindow(Me))
            speaker.Speak("" & ErrorMessage)
        End If
    End Function

    Private Property MultipeAdd As Boolean
    Private LastSavedPsWdID As Guid

    Private Sub BtnNew_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnNew.Click
        If Not save() Then Exit Sub
        LastSavedPsWdID = PsWds.PsWdID
        MultipeAdd = True
        ShowForAddNew()
    End Sub

End Class
