Namespace CommonLib

    ''' <summary>How a search field is entered and compared: text, yes/no, number or a choice from a list.</summary>
    Public Enum ETypeField
        String_ = 1
        Boolean_ = 2
        Integer_ = 3
        Combobox_ = 4
    End Enum

    ''' <summary>
    ''' A field that the search panel offers: Name is the column as the list's SQL knows it, Caption
    ''' the label, CmbValueList the ClsTextID choices of a Combobox_ field.
    ''' </summary>
    Public Class ClsFieldsSearch
        Public Property Name As String = ""
        Public Property Caption As String = ""
        Public Property TypeField As ETypeField = ETypeField.String_
        Public Property CmbValueList As ArrayList
    End Class

    ''' <summary>The fields a screen offers for searching.</summary>
    Public Class ClsFieldsSearchCollection
        Inherits List(Of ClsFieldsSearch)

        Public Sub ClearAll()
            Clear()
        End Sub
    End Class

    ''' <summary>A choice of a list: the text shown and the ID it stands for.</summary>
    Public Class ClsTextID
        Public Property text As String = ""
        Public Property ID As String = ""
    End Class

End Namespace
