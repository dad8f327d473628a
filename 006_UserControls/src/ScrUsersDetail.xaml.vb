''' <summary>
''' Dialog around CtrlUsersDetail. Assign Users, call StatusUpdate, then ShowDialog. Afterwards Tag
''' is "OK" or "CANCEL". The window is hidden, not closed, so Tag stays readable.
''' </summary>
Partial Public Class ScrUsersDetail
    Inherits System.Windows.Window

    Private _Users As Crm.ClsUsers
    Public Property Users() As Crm.ClsUsers
        Get
            Return _Users
        End Get
        Set(ByVal value As Crm.ClsUsers)
            _Users = value
        End Set
    End Property

    ''' <summary>
    ''' Users must be assigned first, because it is handed to the control here.
    ''' </summary>
    Public Sub StatusUpdate(ByVal UserID As Guid)
        UsersDetail.Users = Users
        UsersDetail.ShowForUpdate(UserID)
    End Sub

    Private Sub UsersDetail_HideScreenOk(ByVal UserID As Guid) Handles UsersDetail.HideScreenOk
        Me.Tag = "OK"
        Me.Hide()
    End Sub

    Private Sub UsersDetail_HideScreenCancel() Handles UsersDetail.HideScreenCancel
        CancelClick()
    End Sub

    Public Sub CancelClick()
        Me.Tag = "CANCEL"
        Me.Hide()
    End Sub

    ''' <summary>
    ''' Escape cancels the same way as the control's own cancel.
    ''' </summary>
    Private Sub Window_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown
        If e.Key = System.Windows.Input.Key.Escape Then
            CancelClick()
        End If
    End Sub

End Class
