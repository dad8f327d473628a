''' <summary>
''' Asks a user's logon and password. OK with a matching pair sets Tag to "OK" and UserID to that
''' user; Cancel leaves Tag empty.
''' </summary>
Partial Public Class ScreenLogon
    Inherits System.Windows.Window

    Public UserID As Guid

    Public Sub SetLogon(ByVal Logon As String)
        TxtLogon.Text = Logon
        If Logon <> "" Then TxtPassWord.Focus() Else TxtLogon.Focus()
    End Sub

    Private Sub BtnOK_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles BtnOK.Click
        Dim Users As New Crm.ClsUsers
        Dim Dvw As DataView = Users.GetListUsers()
        For i As Integer = 0 To Dvw.Count - 1
            If String.Equals(Dvw(i)("Logon").ToString, TxtLogon.Text, StringComparison.OrdinalIgnoreCase) AndAlso Users.Fetch(CType(Dvw(i)("UserID"), Guid)) AndAlso Users.PassWord = TxtPassWord.Password Then
                UserID = CType(Dvw(i)("UserID"), Guid)
                Tag = "OK"
                Close()
                Exit Sub
            End If
        Next
        NorviTia.clsMessageBox.MessageBoxOK("The logon or the password is not right", "Logon", Me)
    End Sub

    Private Sub BtnCancel_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles BtnCancel.Click
        Close()
    End Sub

End Class
