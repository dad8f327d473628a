''' <summary>
''' One entry of DropDownPre.SelectionList; the combo shows and selects Value.
''' </summary>
Public Class PropertyList
    Public Property [Property] As String
    Public Property Value As String
End Class
