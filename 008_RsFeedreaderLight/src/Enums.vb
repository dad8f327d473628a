''' <summary>
''' What ClsRssFeed's constructor is given: the name of a resource embedded in the application, the
''' XML text itself, a path to a local file, or XML text that was downloaded as a whole.
''' </summary>
Public Enum SourceXML
    EmbeddedFile
    XMLString
    localFile
    filestream
End Enum

''' <summary>
''' How FeedList.StartJob fills the list: Non parses the text it is given, MainList lists the
''' groups, Search marks the items of the loaded feed that hold the search word.
''' </summary>
Public Enum SearchAction
    Non
    MainList
    Search
End Enum

''' <summary>
''' The encoding FeedList downloads a feed with. Declared in this namespace so that it wins over
''' System.Text.Encoding where both are in reach.
''' </summary>
Public Enum Encoding
    UTF8
    UTF7
    UTF32
    Unicode
    ASCII
    NoEncoding
End Enum

''' <summary>
''' Min shows only a page's header; Max shows its list as well.
''' </summary>
Public Enum controlstate
    Min
    Max
End Enum
