''' <summary>
''' The buttons of CtrlInternet's navigation bar and when each is shown (CtrlInternet.SetToolbar):
''' in a page that shares the view with others (VisibilePartial), in a page shown alone
''' (VisibileFull), and only while the page is wider than VisibleWidth pixels. The less used a
''' button, the wider the page must be.
''' </summary>
Public Class ToolbarInternet
    Public items As New List(Of ToolbarInternetItem)

    Public Sub New()
        items.Add(New ToolbarInternetItem("BtnMaxTabs", True, False, 0))
        items.Add(New ToolbarInternetItem("BtnNavPrevious", True, True, 0))
        items.Add(New ToolbarInternetItem("BtnCloseAndBack", True, True, 0))
        items.Add(New ToolbarInternetItem("BtnNavNext", True, True, 0))
        items.Add(New ToolbarInternetItem("BtnRefresh", True, True, 0))
        items.Add(New ToolbarInternetItem("BtnNavHome", True, True, 300))
        items.Add(New ToolbarInternetItem("BtnGo", True, True, 300))
        items.Add(New ToolbarInternetItem("BtnRssFeeds", True, True, 400))
        items.Add(New ToolbarInternetItem("BtnClearChildeen", False, True, 500))
        items.Add(New ToolbarInternetItem("BtnNewTab", False, True, 500))
        items.Add(New ToolbarInternetItem("BtnAddFovites", True, True, 500))
        items.Add(New ToolbarInternetItem("BtnClossAllExceptThis", False, True, 600))
        items.Add(New ToolbarInternetItem("BtnPassWord", True, True, 600))
        items.Add(New ToolbarInternetItem("BtnDefefaultBrowser", True, True, 600))
        items.Add(New ToolbarInternetItem("BtnPrint", False, True, 700))
        items.Add(New ToolbarInternetItem("BtnSearch", False, True, 700))
        items.Add(New ToolbarInternetItem("BtnUserData", False, True, 700))
        items.Add(New ToolbarInternetItem("BtnSpeak", False, True, 800))
    End Sub
End Class

''' <summary>
''' One button of the navigation bar, by its x:Name in CtrlInternet.xaml.
''' </summary>
Public Class ToolbarInternetItem
    Public NameElement As String
    Public VisibilePartial As Boolean
    Public VisibileFull As Boolean
    Public VisibleWidth As Integer

    Public Sub New(ByVal NameElement As String, ByVal VisibilePartial As Boolean, ByVal VisibileFull As Boolean, ByVal VisibleWidth As Integer)
        Me.NameElement = NameElement
        Me.VisibilePartial = VisibilePartial
        Me.VisibileFull = VisibileFull
        Me.VisibleWidth = VisibleWidth
    End Sub
End Class
