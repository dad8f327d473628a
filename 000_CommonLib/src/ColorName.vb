''' <summary>
''' Colours by name ("Blue", "AliceBlue") or by hexadecimal value ("#FF000080").
''' </summary>
Public Class ColorName

    Public Const Navy As String = "#FF000080"
    Public Const Orange As String = "#FFFFA500"
    Public Const Lavender As String = "#FFE6E6FA"
    Public Const Blue As String = "#FF0000FF"
    Public Const White As String = "#FFFFFFFF"

    ''' <summary>A colour name or #hex value; an unknown name throws FormatException.</summary>
    Public Shared Function GetColorFromString(ByVal Name As String) As Color
        Return CType(ColorConverter.ConvertFromString(Name), Color)
    End Function

    Public Shared Function GetColorFromHexa(ByVal Hexa As String) As Color
        Return GetColorFromString(Hexa)
    End Function

End Class
