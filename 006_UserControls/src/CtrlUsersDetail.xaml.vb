''' <summary>
''' Editor for one Users row (Crm.ClsUsers: a user's personal data), hosted by ScrUsersDetail.
''' </summary>
Partial Public Class CtrlUsersDetail

    ''' <summary>
    ''' Raised with the saved record's UserID, or by Cancel after Save and New was used.
    ''' </summary>
    Public Event HideScreenOk(ByVal UserID As Guid)
    Public Event HideScreenCancel()

    Private Enum Mode
        Update = 1
        Addnew = 2
    End Enum
    Private status As Mode

    Public WordObject As String = "User"

    ''' <summary>
    ''' Must be assigned by the host before ShowForAddNew or ShowForUpdate.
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

    Private _UserID As Guid

    Public DefaulValues As New Hashtable

    ''' <summary>
    ''' Overlays preset values from DefaulValues onto the record. Keys are the property names;
    ''' UserGroupID may be a Guid or its text.
    ''' </summary>
    Public Sub Correction()
        If DefaulValues.ContainsKey("UserGroupID") Then Users.UserGroupID = New Guid(DefaulValues("UserGroupID").ToString)
        If DefaulValues.ContainsKey("Name") Then Users.Name = CStr(DefaulValues("Name"))
        If DefaulValues.ContainsKey("FirstName") Then Users.FirstName = CStr(DefaulValues("FirstName"))
        If DefaulValues.ContainsKey("Logon") Then Users.Logon = CStr(DefaulValues("Logon"))
        If DefaulValues.ContainsKey("PassWord") Then Users.PassWord = CStr(DefaulValues("PassWord"))
        If DefaulValues.ContainsKey("Email") Then Users.Email = CStr(DefaulValues("Email"))
        If DefaulValues.ContainsKey("SecondEmail") Then Users.SecondEmail = CStr(DefaulValues("SecondEmail"))
        If DefaulValues.ContainsKey("CompanyName") Then Users.CompanyName = CStr(DefaulValues("CompanyName"))
        If DefaulValues.ContainsKey("JobTitle") Then Users.JobTitle = CStr(DefaulValues("JobTitle"))
        If DefaulValues.ContainsKey("Street") Then Users.Street = CStr(DefaulValues("Street"))
        If DefaulValues.ContainsKey("Zip") Then Users.Zip = CStr(DefaulValues("Zip"))
        If DefaulValues.ContainsKey("City") Then Users.City = CStr(DefaulValues("City"))
        If DefaulValues.ContainsKey("State") Then Users.State = CStr(DefaulValues("State"))
        If DefaulValues.ContainsKey("Country") Then Users.Country = CStr(DefaulValues("Country"))
        If DefaulValues.ContainsKey("PhoneHome") Then Users.PhoneHome = CStr(DefaulValues("PhoneHome"))
        If DefaulValues.ContainsKey("PhoneWork") Then Users.PhoneWork = CStr(DefaulValues("PhoneWork"))
        If DefaulValues.ContainsKey("MobilePhone") Then Users.MobilePhone = CStr(DefaulValues("MobilePhone"))
        If DefaulValues.ContainsKey("Fax") Then Users.Fax = CStr(DefaulValues("Fax"))
        If DefaulValues.ContainsKey("WebsiteHome") Then Users.WebsiteHome = CStr(DefaulValues("WebsiteHome"))
        If DefaulValues.ContainsKey("WebsiteProf") Then Users.WebsiteProf = CStr(DefaulValues("WebsiteProf"))
        If DefaulValues.ContainsKey("Free1") Then Users.Free1 = CStr(DefaulValues("Free1"))
        If DefaulValues.ContainsKey("Free2") Then Users.Free2 = CStr(DefaulValues("Free2"))
        If DefaulValues.ContainsKey("Free3") Then Users.Free3 = CStr(DefaulValues("Free3"))
        If DefaulValues.ContainsKey("Free4") Then Users.Free4 = CStr(DefaulValues("Free4"))
        If DefaulValues.ContainsKey("Free5") Then Users.Free5 = CStr(DefaulValues("Free5"))
    End Sub

    Sub ShowForAddNew()
        status = Mode.Addnew
        ' Correction runs after Clear, or the preset values would be wiped.
        Users.Clear()
        Correction()
        PutInformationOnTheSreen()
        txtTitleForm.Text = "Add new " & WordObject
    End Sub

    Sub ShowForUpdate(ByVal UserID As Guid)
        status = Mode.Update
        ' Kept so that save can fetch this record again before writing.
        _UserID = UserID
        Users.Fetch(UserID)
        txtTitleForm.Text = "Update " & WordObject & " " & Users.FirstName & " " & Users.Name
        PutInformationOnTheSreen()
    End Sub

    Sub PutInformationOnTheSreen()
        TxtName.Text = Users.Name
        TxtName.Focus()
        TxtFirstName.Text = Users.FirstName
        TxtLogon.Text = Users.Logon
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
        If Not CheckInput() Then Return False
        save = True
        ' In update mode the stored record is fetched again, so UserGroupID keeps its stored value.
        If status = Mode.Update Then Users.Fetch(_UserID)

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

        Select Case status
            Case Mode.Update
                If Not Users.Update() Then
                    MsgBox(Users.ErrorMessage, MsgBoxStyle.OkOnly, "Update Error")
                    Return False
                End If
            Case Mode.Addnew
                If Not Users.AddNew() Then
                    MsgBox(Users.ErrorMessage, MsgBoxStyle.OkOnly, "Add new Error")
                    Return False
                End If
        End Select
    End Function

    Private Sub BtnOk_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnOK.Click
        If Not save() Then Exit Sub
        RaiseEvent HideScreenOk(Users.UserID)
    End Sub

    Private Sub BtnCancel_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnCancel.Click
        ' After Save and New at least one record is written, so Cancel still reports OK.
        If Not MultipeAdd Then
            RaiseEvent HideScreenCancel()
        Else
            RaiseEvent HideScreenOk(Users.UserID)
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
        If ErrorMessage <> "" Then
            If Not options.Sound Then NorviTia.clsMessageBox.MessageBoxOK(ErrorMessage, "Input Error", Window.GetWindow(Me))
            speaker.Speak("" & ErrorMessage)
        End If
    End Function

    Private Property MultipeAdd As Boolean

    Private Sub BtnNew_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnNew.Click
        If Not save() Then Exit Sub
        MultipeAdd = True
        ShowForAddNew()
    End Sub

End Class
