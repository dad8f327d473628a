' Shared helpers read each message aloud through speaker and then show it in a modal msgboxxaml
' dialog in OK, OK/Cancel or Yes/No style. ShowDialog blocks until the dialog closes, and the
' answer is then read from the dialog's Tag. Overloads that take a window set it as the owner and
' center the dialog over it.
Imports System.Windows
Imports System.Windows.Controls

Public Class clsMessageBox
    Public Shared Function MessageBoxOK(ByVal txt As String, ByVal Title As String, ByVal TheOwner As Window) As Boolean
        speaker.Speak(txt)
        Dim vbox3  As msgboxxaml = New msgboxxaml(txt, Title, IboxStyle.OK)
        vbox3.Owner = TheOwner
        vbox3.WindowStartupLocation = System.Windows.WindowStartupLocation.CenterOwner
        vbox3.ShowDialog()
        ' The OK variants return True however the dialog was closed.
        Return True
    End Function
    Public Shared Function MessageBoxOK(ByVal txt As String, ByVal Title As String) As Boolean
        speaker.Speak(txt)
        Dim vbox3 As msgboxxaml = New msgboxxaml(txt, Title, IboxStyle.OK)
       
        vbox3.WindowStartupLocation = System.Windows.WindowStartupLocation.CenterOwner
        vbox3.ShowDialog()
        Return True
    End Function
    Public Shared Function MessageBoxOkCancel(ByVal txt As String, ByVal Title As String) As Boolean
        speaker.Speak(txt)
        Dim vbox3 As msgboxxaml = New msgboxxaml(txt, Title, IboxStyle.OkCancel)
        vbox3.ShowDialog()
        ' Only a Tag equal to "OK" counts as confirmation. Any other value, including no value at
        ' all, returns False.
        If vbox3.Tag = "OK" Then
            Return True
        Else
            Return False
        End If
    End Function
    Public Shared Function MessageBoxYesNo(ByVal txt As String, ByVal Title As String, ByVal TheOwner As Window) As Boolean
        speaker.Speak(txt)
        Dim vbox3 As msgboxxaml = New msgboxxaml(txt, Title, IboxStyle.YesNo)
        vbox3.Owner = TheOwner
        vbox3.WindowStartupLocation = System.Windows.WindowStartupLocation.CenterOwner
        vbox3.ShowDialog()
        ' The Yes/No style checks for the same "OK" tag, so True means the dialog set its Tag to
        ' "OK".
        If vbox3.Tag = "OK" Then
            Return True
        Else
            Return False
        End If
    End Function
    Public Shared Function MessageBoxYesNo(ByVal txt As String, ByVal Title As String) As Boolean
        speaker.Speak(txt)
        Dim vbox3 As msgboxxaml = New msgboxxaml(txt, Title, IboxStyle.YesNo)
       
        vbox3.ShowDialog()
        If vbox3.Tag = "OK" Then
            Return True
        Else
            Return False
        End If
    End Function
End Class
