''' <summary>
''' The program's settings, shared by every part. Other files add members as Partial.
''' </summary>
Partial Public Class options

    ''' <summary>The folder for the user's documents, ending in a backslash.</summary>
    Public Shared Property MapDocuments As String = ""
    ''' <summary>Spoken messages on or off.</summary>
    Public Shared Property Sound As Boolean

End Class
