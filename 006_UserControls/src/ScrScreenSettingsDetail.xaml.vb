''' <summary>
''' Dialog around CtrlScreenSettingsDetail. The control fills itself from options when it is
''' created and writes them back on OK; the window only closes.
''' </summary>
Partial Public Class ScrScreenSettingsDetail
    Inherits System.Windows.Window

    Private Sub ScreenSettingsDetail_okClick() Handles ScreenSettingsDetail.okClick
        Me.Close()
    End Sub

    Private Sub ScreenSettingsDetail_CancelClick() Handles ScreenSettingsDetail.CancelClick
        Me.Close()
    End Sub

    ''' <summary>
    ''' Escape closes without saving, as Cancel does.
    ''' </summary>
    Private Sub Window_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown
        If e.Key = System.Windows.Input.Key.Escape Then
            Me.Close()
        End If
    End Sub

End Class
