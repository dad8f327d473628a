''' <summary>
''' Reads an INI file, such as an Internet shortcut (.url): "[Section]" lines and "Key=Value" lines
''' below them. Section and key names are matched without regard to case.
''' </summary>
Public Class tlxIni
    Private FileName As String

    Public Sub New(ByVal FileName As String)
        Me.FileName = FileName
    End Sub

    ''' <summary>
    ''' The value of the first Key in Section, without the spaces around it; DefaultValue when
    ''' there is none.
    ''' </summary>
    Public Function GetString(ByVal Section As String, ByVal Key As String, ByVal DefaultValue As String) As String
        Dim CurrentSection As String = ""
        For Each Line As String In IO.File.ReadAllLines(FileName, System.Text.Encoding.Default)
            Line = Line.Trim
            If Line.StartsWith("[") AndAlso Line.EndsWith("]") Then
                CurrentSection = Line.Substring(1, Line.Length - 2).Trim
            ElseIf String.Equals(CurrentSection, Section, StringComparison.OrdinalIgnoreCase) Then
                Dim Pos As Integer = Line.IndexOf("="c)
                If Pos > 0 AndAlso String.Equals(Line.Substring(0, Pos).Trim, Key, StringComparison.OrdinalIgnoreCase) Then
                    Return Line.Substring(Pos + 1).Trim
                End If
            End If
        Next
        Return DefaultValue
    End Function

End Class
