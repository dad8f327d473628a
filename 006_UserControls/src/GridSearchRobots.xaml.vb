''' <summary>
''' The search robots (SearchRobots table) for maintenance; New and Edit open ScrSearchRobotsDetail.
''' </summary>
Partial Public Class GridSearchRobots

    Public Property SearchRobots As Crm.ClsSearchRobots

    Public Sub New()
        InitializeComponent()
        ' Must follow InitializeComponent, since the controls passed in are created there.
        InitGrid(LstSearchRobots, CmbQueries, GrdSelection, BtnNew, BtnSearch)
    End Sub

    Protected Overrides ReadOnly Property NameSelection As String
        Get
            Return "SearchRobots Screen"
        End Get
    End Property
    Protected Overrides ReadOnly Property KeyField As String
        Get
            Return "SearchRobotsID"
        End Get
    End Property
    Protected Overrides ReadOnly Property NameField As String
        Get
            Return "Name"
        End Get
    End Property

    ''' <summary>
    ''' SearchRobots is Nothing until here, and GetList, ShowAddNew, ShowUpdate and DeleteItem all
    ''' use it.
    ''' </summary>
    Protected Overrides Sub CreateTable()
        SearchRobots = New Crm.ClsSearchRobots
        SearchRobots.ConnectionStringDatabase = ConnectionString
    End Sub

    Protected Overrides Function GetList(ByVal Criteria As String) As DataView
        Return SearchRobots.GetListSearchRobots(Criteria)
    End Function

    Protected Overrides Function ShowAddNew() As Guid
        Dim d As New ScrSearchRobotsDetail
        ' DefaultGroup runs before DefaulValues is copied to the dialog, so anything it sets there
        ' reaches the new record's editor.
        DefaultGroup()
        ' The dialog edits this same object, so after OK SearchRobotsID is read straight from it.
        d.SearchRobots = SearchRobots
        d.DefaulValues = DefaulValues
        ' StatusAddNew only after SearchRobots and DefaulValues are assigned, because it hands
        ' them to the detail control.
        d.StatusAddNew()
        d.Owner = Window.GetWindow(Me)
        d.ShowDialog()
        ' Any Tag other than "OK", such as a cancel or Escape, returns Guid.Empty.
        If d.Tag = "OK" Then Return SearchRobots.SearchRobotsID
        Return Guid.Empty
    End Function

    Protected Overrides Function ShowUpdate(ByVal ID As Guid) As Boolean
        Dim d As New ScrSearchRobotsDetail
        d.SearchRobots = SearchRobots
        ' An edit passes only the ID; no DefaulValues are handed over.
        d.StatusUpdate(ID)
        d.Owner = Window.GetWindow(Me)
        d.ShowDialog()
        Return d.Tag = "OK"
    End Function

    Protected Overrides Function DeleteItem(ByVal ID As Guid) As Boolean
        ' Delete acts on the row Fetch loaded; a failure shows ErrorMessage and returns False.
        SearchRobots.Fetch(ID)
        If Not SearchRobots.Delete() Then
            MsgBox(SearchRobots.ErrorMessage)
            Return False
        End If
        Return True
    End Function

    Protected Overrides Sub Changed()
        ' Only the SearchRobots refresh flag is set, unlike groups, which refresh everything.
        Refresh.Refresh_SearchRobots = True
    End Sub

    Protected Overrides Function SearchFields() As CommonLib.ClsFieldsSearchCollection
        Dim Fields As New CommonLib.ClsFieldsSearchCollection
        AddField(Fields, "Name", "Name", CommonLib.ETypeField.String_)
        AddField(Fields, "Url", "Url", CommonLib.ETypeField.String_)
        AddField(Fields, "Description", "Description", CommonLib.ETypeField.String_)
        ' The group column is qualified with the table name, and its combobox choices come from
        ' GroupValues.
        AddField(Fields, "SearchRobots.GroupID", "Group", CommonLib.ETypeField.Combobox_, GroupValues)
        AddField(Fields, "AutoLoad", "Auto load", CommonLib.ETypeField.Boolean_)
        AddField(Fields, "DualView", "Dual view", CommonLib.ETypeField.Boolean_)
        AddField(Fields, "OpenLinksNewScreen", "Open links in a new tab", CommonLib.ETypeField.Boolean_)
        AddField(Fields, "OpenRssFeeds", "Open Rss Feeds", CommonLib.ETypeField.Boolean_)
        AddField(Fields, "RemoveTabs", "Remove tabs", CommonLib.ETypeField.Boolean_)
        AddField(Fields, "NeverClose", "Never close", CommonLib.ETypeField.Boolean_)
        AddField(Fields, "DefaultValue", "Default", CommonLib.ETypeField.Boolean_)
        AddField(Fields, "Hidden", "Hidden", CommonLib.ETypeField.Boolean_)
        ' WidthTab is searched as a whole number under the label "Width Multiview", as in GridMap.
        AddField(Fields, "WidthTab", "Width Multiview", CommonLib.ETypeField.Integer_)
        Return Fields
    End Function

End Class
