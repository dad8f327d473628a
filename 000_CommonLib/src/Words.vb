Namespace CommonLib

    ''' <summary>
    ''' Fixed words of the program: the prefixes of the links that are no web pages (a phone call,
    ''' a mail, a text to read aloud) and the prefix of the file name of a web cloud's XML file.
    ''' </summary>
    Public Class Words
        Public Const Phone As String = "callto:"
        Public Const Mail As String = "mailto:"
        Public Const Speak As String = "speak:"
        Public Const PrefixWebCloud As String = "webcloud"
    End Class

End Namespace
