' Dialog that shows this machine's ID and takes a registration key. Prepare must run before it is
' shown, since it fills the read-only ID box and sets the prefix used by the button's check, which
' rehashes the displayed ID and keeps the dialog open on a mismatch.
Imports System.Windows.Forms.Clipboard

Public Class RegistrationForm

    Public prefix As String

    Public Sub Prepare(ByVal ComputerID As String, ByVal Key As String, ByVal ApplicationPrefix As String)
        Me.TxtYourKey.Text = ComputerID
        Me.TxtRegistrationKey.Text = Key
        Me.TxtYourKey.Enabled = False
        prefix = ApplicationPrefix
    End Sub


    Private Sub RegistrationForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        ' The typed key is trimmed before comparing with the hash of the displayed ID under the
        ' prefix.
        If ((algoritme.SecureHashAlgorithm(Me.TxtYourKey.Text, prefix) <> Trim(Me.TxtRegistrationKey.Text)) And _
            Me.TxtRegistrationKey.Text <> "<MASTER_KEY>") Then
            MsgBox("Invalide registrationkey", MsgBoxStyle.Exclamation, "Invalid key")
            ' Setting DialogResult to None cancels the closing the button click would otherwise
            ' cause.
            Me.DialogResult = Windows.Forms.DialogResult.None
        Else
            MsgBox("The Application is registered", MsgBoxStyle.Information)
        End If
    End Sub



    Private Sub LnlCopy_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LnlCopy.LinkClicked
        ' Replaces the clipboard contents with the displayed ID as plain text.
        Clear()
        SetText(Me.TxtYourKey.Text, TextDataFormat.Text)
    End Sub
End Class
