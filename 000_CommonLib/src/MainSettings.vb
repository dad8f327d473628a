Imports System.Globalization

Partial Public Class options

    ''' <summary>The settings the main window binds to.</summary>
    Public Shared ReadOnly Property MainSettings As New MainSettings

End Class

''' <summary>The settings the main window binds to: its language.</summary>
Public Class MainSettings
    Public Property SelectedLanguage As New SelectedLanguage
End Class

''' <summary>
''' The language the program shows. No setting names one, so it is the language Windows shows the
''' user.
''' </summary>
Public Class SelectedLanguage
    ''' <summary>The language's IETF tag, e.g. "en-US".</summary>
    Public Property Initials As String = CultureInfo.CurrentUICulture.IetfLanguageTag
End Class
