''' <summary>
''' A folder path in a text box, with a button that picks the folder.
''' </summary>
Public Class CtrlMapDialog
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

    ''' <summary>
    ''' The folder dialog opens in the program's own folder.
    ''' </summary>
    Public Property OfProgramma As Boolean

    ''' <summary>
    ''' Text gets the folder with a closing path separator, so a file name can be appended to it
    ''' as it is (options.MapDocuments is used that way).
    ''' </summary>
    Public Property GetPath As Boolean

    Private Sub BtnMap_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnMap.Click
        Dim Dialog As New System.Windows.Forms.FolderBrowserDialog
        If OfProgramma Then
            Dialog.SelectedPath = System.AppDomain.CurrentDomain.BaseDirectory
        End If
        ' Cancel leaves Text as it was.
        If Dialog.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
            If GetPath Then
                TextBox1.Text = CommonLib.CommonFunctions.plusbar(Dialog.SelectedPath)
            Else
                TextBox1.Text = Dialog.SelectedPath
            End If
        End If
    End Sub
End Class
