''' <summary>
''' A file path in a text box, with a button that picks the file.
''' </summary>
Public Class CtrlFileDialog
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

    End Sub

    Public Property Text() As String
        Get
            Return TextBox1.Text
        End Get
        Set(ByVal value As String)
            TextBox1.Text = value
        End Set
    End Property

    Private Sub BtnFile_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnFile.Click
        Dim Dialog As New Microsoft.Win32.OpenFileDialog
        ' Cancel leaves Text as it was.
        If Dialog.ShowDialog() = True Then
            TextBox1.Text = Dialog.FileName
        End If
    End Sub
End Class
