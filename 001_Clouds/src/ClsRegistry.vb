''' <summary>
''' Reads the registry.
''' </summary>
Public Class ClsRegistry

    ''' <summary>
    ''' The value Name of the key Key under Hive as text; an empty Name reads the key's default
    ''' value. DefaultValue when the key or the value is missing.
    ''' </summary>
    Public Shared Function RegValue(ByVal Hive As Microsoft.Win32.RegistryHive, ByVal Key As String, ByVal Name As String, ByVal DefaultValue As String) As String
        Using BaseKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.RegistryKey.OpenBaseKey(Hive, Microsoft.Win32.RegistryView.Default)
            Using SubKey As Microsoft.Win32.RegistryKey = BaseKey.OpenSubKey(Key)
                If SubKey Is Nothing Then Return DefaultValue
                Return CStr(SubKey.GetValue(Name, DefaultValue))
            End Using
        End Using
    End Function

End Class
