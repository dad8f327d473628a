''' <summary>
''' Editor for one Users row (Crm.ClsUsers: a user's personal data), hosted by ScrUsersDetail.
''' </summary>
Partial Public Class CtrlUsersDetail

    ''' <summary>
    ''' Raised with the saved record's UserID.
    ''' </summary>
    Public Event HideScreenOk(ByVal UserID As Guid)
    ''' <summary>
    ''' Raised by Cancel without saving anything.
    ''' </summary>
    Public Event HideScreenCancel()

    ''' <summary>
    ''' Used in the title as "Update User " followed by the first name and the name.
    ''' </summary>
    Public WordObject As String = "User"

    ''' <summary>
    ''' Must be assigned by the host before ShowForUpdate.
    ''' </summary>
    Private _Users As Crm.ClsUsers
    Property Users() As Crm.ClsUsers
        Get
            Return _Users
        End Get
        Set(ByVal Value As Crm.ClsUsers)
            _Users = Value
        End Set
    End Property

    ''' <summary>
    ''' Set only by ShowForUpdate; save fetches this key again, because this control only updates
    ''' and has no add mode.
    ''' </summary>
    Private _UserID As Guid

    Sub ShowForUpdate(ByVal UserID As Guid)
        _UserID = UserID
        ' Fetch fills the shared Users object before the title and the fields read it.
        Users.Fetch(UserID)
        txtTitleForm.Text = "Update " & WordObject & " " & Users.FirstName & " " & Users.Name
        PutInformationOnTheSreen()
    End Sub

    Sub PutInformationOnTheSreen()
        TxtName.Text = Users.Name
        TxtName.Focus()
        TxtFirstName.Text = Users.FirstName
        TxtLogon.Text = Users.Logon
        ' The stored password is placed in the password box, and save writes whatever that box
        ' holds back to the record.
        TxtPassWord.Password = Users.PassWord
        TxtEmail.Text = Users.Email
        TxtSecondEmail.Text = Users.SecondEmail
        TxtCompanyName.Text = Users.CompanyName
        TxtJobTitle.Text = Users.JobTitle
        TxtStreet.Text = Users.Street
        TxtZip.Text = Users.Zip
        TxtCity.Text = Users.City
        TxtState.Text = Users.State
        TxtCountry.Text = Users.Country
        TxtPhoneHome.Text = Users.PhoneHome
        TxtPhoneWork.Text = Users.PhoneWork
        TxtMobilePhone.Text = Users.MobilePhone
        TxtFax.Text = Users.Fax
        TxtWebsiteHome.Text = Users.WebsiteHome
        TxtWebsiteProf.Text = Users.WebsiteProf
        TxtFree1.Text = Users.Free1
        TxtFree2.Text = Users.Free2
        TxtFree3.Text = Users.Free3
        TxtFree4.Text = Users.Free4
        TxtFree5.Text = Users.Free5
    End Sub

    ''' <summary>
    ''' False when the input check or the write fails; the form then stays open.
    ''' </summary>
    Function save() As Boolean
        ' The input check runs first, so invalid input fetches nothing and writes nothing.
        If Not CheckInput() Then Return False
        save = True
        ' The stored record is fetched again, so UserGroupID keeps its stored value.
        Users.Fetch(_UserID)

        ' Every shown field is overwritten with the screen text, empty strings included; an
        ' emptied box clears the stored value.
        Users.Name = TxtName.Text
        Users.FirstName = TxtFirstName.Text
        Users.Logon = TxtLogon.Text
        Users.PassWord = TxtPassWord.Password
        Users.Email = TxtEmail.Text
        Users.SecondEmail = TxtSecondEmail.Text
        Users.CompanyName = TxtCompanyName.Text
        Users.JobTitle = TxtJobTitle.Text
        Users.Street = TxtStreet.Text
        Users.Zip = TxtZip.Text
        Users.City = TxtCity.Text
        Users.State = TxtState.Text
        Users.Country = TxtCountry.Text
        Users.PhoneHome = TxtPhoneHome.Text
        Users.PhoneWork = TxtPhoneWork.Text
        Users.MobilePhone = TxtMobilePhone.Text
        Users.Fax = TxtFax.Text
        Users.WebsiteHome = TxtWebsiteHome.Text
        Users.WebsiteProf = TxtWebsiteProf.Text
        Users.Free1 = TxtFree1.Text
        Users.Free2 = TxtFree2.Text
        Users.Free3 = TxtFree3.Text
        Users.Free4 = TxtFree4.Text
        Users.Free5 = TxtFree5.Text

        ' Update is the only write path; on failure the record's ErrorMessage is shown and False
        ' keeps the form open.
        If Not Users.Update() Then
            MsgBox(Users.ErrorMessage, MsgBoxStyle.OkOnly, "Update Error")
            Return False
        End If
    End Function

    Private Sub BtnOk_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnOK.Click
        If Not save() Then Exit Sub
        ' UserID is read from the record after a successful update.
        RaiseEvent HideScreenOk(Users.UserID)
    End Sub

    Private Sub BtnCancel_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnCancel.Click
        RaiseEvent HideScreenCancel()
    End Sub

    Function CheckInput() As Boolean
        CheckInput = True
        Dim ss As String = ""
        ' Line breaks only when sound is off: the text is then shown in a box, else only spoken.
        If Not options.Sound Then ss = vbCrLf
        Dim ErrorMessage As String = ""

        ' Name is the only required field, so an empty Logon or Email passes the check.
        If TxtName.Text = "" Then
            ErrorMessage += "Name is a required field. " & ss
            TxtName.Focus()
            CheckInput = False
        End If
        If ErrorMessage <> "" Then
            If Not options.Sound Then NorviTia.clsMessageBox.MessageBoxOK(ErrorMessage, "Input Error", Window.GetWindow(Me))
            ' Speak is called whether or not sound is on; the box appears only when sound is off.
            speaker.Speak("" & ErrorMessage)
        End If
    End Function

End Class
