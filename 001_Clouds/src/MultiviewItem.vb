''' <summary>
''' Holds per-view display state. Width copies the first non-zero value it receives into
''' WidthOriginal, so the starting width stays available after later resizes, and RefreshNeeded
''' starts True.
''' </summary>
Public Class MultiviewItem
    Private _RefreshNeeded As Boolean = True
    Public Maxstate As Boolean
    Public RssFeedopen As Boolean
    Public IsMobile As Boolean
    Public RssFeedGuid As Int64
    Public CalculatedWidth As Integer
    Public WidthOriginal As Integer
    Property RefreshNeeded() As Boolean
        Get
            Return _RefreshNeeded
        End Get
        Set(ByVal value As Boolean)
            _RefreshNeeded = value
        End Set
    End Property

    Private _Width As Integer
    Property Width As Integer
        Get
            Return _Width
        End Get
        Set(ByVal value As Integer)
            _Width = value
            If WidthOriginal = 0 Then
                WidthOriginal = value
            End If
        End Set
    End Property
    Private LastElement As Boolean
End Class
