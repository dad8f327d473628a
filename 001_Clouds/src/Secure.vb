''' <summary>
''' Switches off, for the current user, the browser warnings that interrupt a secured (https) site
''' while it loads: the prompt for mixed secure and insecure content (Internet zone, setting 1609)
''' and the warning on changing between secure and insecure pages (WarnonZoneCrossing). SetOff keeps
''' the values it found and SetToOriginal puts them back; a value that was not there is removed
''' again.
''' </summary>
Public Class Secure
    Private Const InternetSettings As String = "Software\Microsoft\Windows\CurrentVersion\Internet Settings"

    Private Keys() As String = {InternetSettings & "\Zones\3", InternetSettings}
    Private Names() As String = {"1609", "WarnonZoneCrossing"}
    Private Originals(1) As Object
    Private IsOff As Boolean

    Public Sub SetOff()
        For i As Integer = 0 To Keys.Length - 1
            Using Key As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.CreateSubKey(Keys(i))
                If Not IsOff Then Originals(i) = Key.GetValue(Names(i))
                Key.SetValue(Names(i), 0, Microsoft.Win32.RegistryValueKind.DWord)
            End Using
        Next
        IsOff = True
    End Sub

    Public Sub SetToOriginal()
        If Not IsOff Then Exit Sub
        For i As Integer = 0 To Keys.Length - 1
            Using Key As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.CreateSubKey(Keys(i))
                If Originals(i) Is Nothing Then
                    Key.DeleteValue(Names(i), False)
                Else
                    Key.SetValue(Names(i), Originals(i), Microsoft.Win32.RegistryValueKind.DWord)
                End If
            End Using
        Next
        IsOff = False
    End Sub
End Class
