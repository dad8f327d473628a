Namespace CommonLib

    ''' <summary>
    ''' The open and save file dialogs. Kind is the file extension ("Xml", "Alb", "HTML"), Title
    ''' names the kind of file; the chosen path is left in FileName.
    ''' </summary>
    Public Class Dialog

        Public Shared Property FileName As String = ""

        Public Shared Function OpenFileDialog(ByVal Kind As String, ByVal Title As String, ByVal Folder As String) As Boolean
            Return Show(New Microsoft.Win32.OpenFileDialog, Kind, Title, Folder)
        End Function

        Public Shared Function saveFileDialog(ByVal Kind As String, ByVal Title As String, ByVal Folder As String) As Boolean
            Return Show(New Microsoft.Win32.SaveFileDialog, Kind, Title, Folder)
        End Function

        Private Shared Function Show(ByVal Box As Microsoft.Win32.FileDialog, ByVal Kind As String, ByVal Title As String, ByVal Folder As String) As Boolean
            Box.Title = Title
            Box.Filter = Title & " (*." & Kind.ToLower & ")|*." & Kind.ToLower
            Box.DefaultExt = "." & Kind.ToLower
            Box.InitialDirectory = Folder
            If Box.ShowDialog() <> True Then Return False
            FileName = Box.FileName
            Return True
        End Function

    End Class

End Namespace
