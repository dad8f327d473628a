''' <summary>
''' Editor for one UserGroups row (Crm.ClsUserGroups: the rights of a user group), hosted by
''' ScrUserGroupsDetail.
''' </summary>
Partial Public Class CtrlUserGroupsDetail

    ''' <summary>
    ''' Raised with the saved record's UserGroupID, or by Cancel after Save and New was used.
    ''' </summary>
    Public Event HideScreenOk(ByVal UserGroupID As Guid)
    Public Event HideScreenCancel()

    Private Enum Mode
        Update = 1
        Addnew = 2
    End Enum
    Private status As Mode

    Public WordObject As String = "User Group"

    ''' <summary>
    ''' Must be assigned by the host before ShowForAddNew or ShowForUpdate.
    ''' </summary>
    Private _UserGroups As Crm.ClsUserGroups
    Property UserGroups() As Crm.ClsUserGroups
        Get
            Return _UserGroups
        End Get
        Set(ByVal Value As Crm.ClsUserGroups)
            _UserGroups = Value
        End Set
    End Property

    Private _UserGroupID As Guid

    Public DefaulValues As New Hashtable

    ''' <summary>
    ''' Overlays preset values from DefaulValues onto the record. Keys are the property names.
    ''' </summary>
    Public Sub Correction()
        If DefaulValues.ContainsKey("Administrator") Then UserGroups.Administrator = CBool(DefaulValues("Administrator"))
        If DefaulValues.ContainsKey("EveryThingExceptThis") Then UserGroups.EveryThingExceptThis = CBool(DefaulValues("EveryThingExceptThis"))
        If DefaulValues.ContainsKey("ForbiddenIsAllowed") Then UserGroups.ForbiddenIsAllowed = CBool(DefaulValues("ForbiddenIsAllowed"))
        If DefaulValues.ContainsKey("UserCanAddPrivateLinks") Then UserGroups.UserCanAddPrivateLinks = CBool(DefaulValues("UserCanAddPrivateLinks"))
    End Sub

    Sub ShowForAddNew()
        status = Mode.Addnew
        ' Correction runs after Clear, or the preset values would be wiped.
        UserGroups.Clear()
        Correction()
        PutInformationOnTheSreen()
        txtTitleForm.Text = "Add new " & WordObject
    End Sub

    Sub ShowForUpdate(ByVal UserGroupID As Guid)
        status = Mode.Update
        ' Kept so that save can fetch this record again before writing.
        _UserGroupID = UserGroupID
        UserGroups.Fetch(UserGroupID)
        txtTitleForm.Text = "Update " & WordObject
        PutInformationOnTheSreen()
    End Sub

    Sub PutInformationOnTheSreen()
        ChkAdministrator.IsChecked = UserGroups.Administrator
        ChkAdministrator.Focus()
        ChkEveryThingExceptThis.IsChecked = UserGroups.EveryThingExceptThis
        ChkForbiddenIsAllowed.IsChecked = UserGroups.ForbiddenIsAllowed
        ChkUserCanAddPrivateLinks.IsChecked = UserGroups.UserCanAddPrivateLinks
    End Sub

    ''' <summary>
    ''' False when the write fails; the form then stays open.
    ''' </summary>
    Function save() As Boolean
        save = True
        If status = Mode.Update Then UserGroups.Fetch(_UserGroupID)

        UserGroups.Administrator = CBool(ChkAdministrator.IsChecked)
        UserGroups.EveryThingExceptThis = CBool(ChkEveryThingExceptThis.IsChecked)
        UserGroups.ForbiddenIsAllowed = CBool(ChkForbiddenIsAllowed.IsChecked)
        UserGroups.UserCanAddPrivateLinks = CBool(ChkUserCanAddPrivateLinks.IsChecked)

        Select Case status
            Case Mode.Update
                If Not UserGroups.Update() Then
                    MsgBox(UserGroups.ErrorMessage, MsgBoxStyle.OkOnly, "Update Error")
                    Return False
                End If
            Case Mode.Addnew
                If Not UserGroups.AddNew() Then
                    MsgBox(UserGroups.ErrorMessage, MsgBoxStyle.OkOnly, "Add new Error")
                    Return False
                End If
        End Select
    End Function

    Private Sub BtnOk_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnOK.Click
        If Not save() Then Exit Sub
        RaiseEvent HideScreenOk(UserGroups.UserGroupID)
    End Sub

    Private Sub BtnCancel_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnCancel.Click
        ' After Save and New at least one record is written, so Cancel still reports OK.
        If Not MultipeAdd Then
            RaiseEvent HideScreenCancel()
        Else
            RaiseEvent HideScreenOk(LastSavedUserGroupID)
        End If
    End Sub

    Private Property MultipeAdd As Boolean
    Private LastSavedUserGroupID As Guid

    Private Sub BtnNew_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnNew.Click
        If Not save() Then Exit Sub
        LastSavedUserGroupID = UserGroups.UserGroupID
        MultipeAdd = True
        ShowForAddNew()
    End Sub

End Class
