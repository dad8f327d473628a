' A message window whose two buttons are relabelled per IboxStyle and which records the choice in
' Tag before closing. The first button or Enter stores "OK"; the second button or Escape stores
' "CANCEL". Its height is fitted to the message panel once loaded.
Imports System.Windows
Imports System.Windows.Controls

Public Class msgboxxaml


    Public Sub New(ByVal Message As String, ByVal Title As String, ByVal BoxStype As IboxStyle)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.Title = Title
        Select Case BoxStype
            Case IboxStyle.OK
                ' Hidden still reserves layout space, so the width is also set to 0 to take the
                ' Cancel button out of the row.
                BtnCancel.Visibility = Visibility.Hidden
                BtnOk.ButtonType = ButtonStyle.Ok
                BtnCancel.Width = 0
            Case IboxStyle.OkCancel
                BtnCancel.Visibility = Visibility.Visible
                BtnOk.ButtonType = ButtonStyle.Ok
                BtnCancel.ButtonType = ButtonStyle.Cancel
            Case IboxStyle.YesNo

                BtnCancel.Visibility = Visibility.Visible
                ' Yes reuses the OK path, so a Yes answer leaves "OK" in Tag and No leaves
                ' "CANCEL".
                BtnOk.ButtonType = ButtonStyle.Yes
                BtnCancel.ButtonType = ButtonStyle.no
        End Select
        TxtTitle.Text = Title
        TxtText.Text = Message
    End Sub
    Private Sub Button_AccessKeyPressed(ByVal sender As System.Object, ByVal e As System.Windows.Input.AccessKeyPressedEventArgs)

    End Sub
    Private Sub Button1_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnOk.Click
        Call HideWindowOK()
    End Sub
    Private Sub Button2_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnCancel.Click
        Call HideWindowCancel()
    End Sub
    Sub HideWindowOK()
        Me.Tag = "OK"
        Close()
    End Sub
    Sub HideWindowCancel()
        Me.Tag = "CANCEL"
        Close()
    End Sub
    Private Sub msgboxxaml_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown
        ' Escape yields "CANCEL" even in the OK-only style, where the Cancel button is hidden.
        If e.Key = Input.Key.Escape Then
            Call HideWindowCancel()
        End If
        If e.Key = Input.Key.Enter Then
            Call HideWindowOK()
        End If

    End Sub

    Private Sub msgboxxaml_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        ' 30 plus the panel's rendered height plus 20: a panel 100 high gives a window 150 high.
        Me.Height = 30 + Pnltxt.ActualHeight + 20
    End Sub

    Private Sub msgboxxaml_PreviewMouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles Me.PreviewMouseDoubleClick

    End Sub
End Class
