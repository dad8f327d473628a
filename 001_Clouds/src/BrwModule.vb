''' <summary>
''' Windows' own dialogs for the browser the tabs use.
''' </summary>
Public Module BrwModule

    ''' <summary>
    ''' The Internet Options of the control panel.
    ''' </summary>
    Public Sub ShowInternetOptions()
        Process.Start("rundll32.exe", "shell32.dll,Control_RunDLL inetcpl.cpl")
    End Sub

    ''' <summary>
    ''' The Internet Options opened at their Privacy page (the third, index 2).
    ''' </summary>
    Public Sub ShowPrivacyReport()
        Process.Start("rundll32.exe", "shell32.dll,Control_RunDLL inetcpl.cpl,,2")
    End Sub

End Module
