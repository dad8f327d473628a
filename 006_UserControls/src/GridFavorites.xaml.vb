''' <summary>
''' The favourites (Favorites table) for maintenance; New and Edit open ScrFavoritesDetail.
''' </summary>
Partial Public Class GridFavorites

    ''' <summary>
    ''' Created by CreateTable and shared by the list, both detail windows and deletes.
    ''' </summary>
    Public Property Favorites As Crm.ClsFavorites

    Public Sub New()
        InitializeComponent()
        ' Takes no connection string; CreateTable uses whatever the ConnectionString property
        ' holds when initCtrl runs.
        InitGrid(LstFavorites, CmbQueries, GrdSelection, BtnNew, BtnSearch)
    End Sub

    Protected Overrides ReadOnly Property NameSelection As String
        Get
            Return "Favorites Screen"
        End Get
    End Property
    Protected Overrides ReadOnly Property KeyField As String
        Get
            Return "FavoriteID"
        End Get
    End Property
    Protected Overrides ReadOnly Property NameField As String
        Get
            Return "Name"
        End Get
    End Property

    Protected Overrides Sub CreateTable()
        Favorites = New Crm.ClsFavorites
        ' Unlike the browser and connection grids, the connection string is set through a property
        ' after construction.
        Favorites.ConnectionStringDatabase = ConnectionString
    End Sub

    Protected Overrides Function GetList(ByVal Criteria As String) As DataView
        Return Favorites.GetListFavorites(Criteria)
    End Function

    Protected Overrides Function ShowAddNew() As Guid
        Dim d As New ScrFavoritesDetail
        ' Adds the default group's GroupID to DefaulValues only when the caller has not supplied
        ' one, so a new favourite always starts with a group.
        DefaultGroup()
        d.Favorites = Favorites
        d.DefaulValues = DefaulValues
        d.StatusAddNew()
        d.Owner = Window.GetWindow(Me)
        d.ShowDialog()
        ' On a save the shared Favorites object holds the new record, and its FavoriteID becomes
        ' the row the base grid selects.
        If d.Tag = "OK" Then Return Favorites.FavoriteID
        Return Guid.Empty
    End Function

    Protected Overrides Function ShowUpdate(ByVal ID As Guid) As Boolean
        Dim d As New ScrFavoritesDetail
        d.Favorites = Favorites
        ' Edit passes neither DefaulValues nor a connection string; the window works on the shared
        ' Favorites object.
        d.StatusUpdate(ID)
        d.Owner = Window.GetWindow(Me)
        d.ShowDialog()
        Return d.Tag = "OK"
    End Function

    Protected Overrides Function DeleteItem(ByVal ID As Guid) As Boolean
        Favorites.Fetch(ID)
        ' A failed delete is reported here; the False result stops the base grid from raising
        ' Changed or reloading.
        If Not Favorites.Delete() Then
            MsgBox(Favorites.ErrorMessage)
            Return False
        End If
        Return True
    End Function

    Protected Overrides Sub Changed()
        ' The base grid calls this after every successful add, edit or delete, so the favourites
        ' flag is raised each time.
        Refresh.Refresh_Favorites = True
    End Sub

    Protected Overrides Function SearchFields() As CommonLib.ClsFieldsSearchCollection
        Dim Fields As New CommonLib.ClsFieldsSearchCollection
        AddField(Fields, "Name", "Name", CommonLib.ETypeField.String_)
        AddField(Fields, "Url", "Url", CommonLib.ETypeField.String_)
        AddField(Fields, "Description", "Description", CommonLib.ETypeField.String_)
        ' The name is qualified with the table, as Favorites.GroupID. Its choices come from
        ' GroupValues, one per group whose GroupName is not null.
        AddField(Fields, "Favorites.GroupID", "Group", CommonLib.ETypeField.Combobox_, GroupValues)
        AddField(Fields, "NewWindowSametab", "New Same Tab", CommonLib.ETypeField.Boolean_)
        AddField(Fields, "NavigationHide", "Hide navigation bar", CommonLib.ETypeField.Boolean_)
        AddField(Fields, "DefaultBrowser", "Default Browser", CommonLib.ETypeField.Boolean_)
        AddField(Fields, "ConfirmationBeforeClose", "Confirmation before closing this tab", CommonLib.ETypeField.Boolean_)
        AddField(Fields, "OpenRssFeeds", "Open Rss Feeds", CommonLib.ETypeField.Boolean_)
        AddField(Fields, "Hidden", "Hidden", CommonLib.ETypeField.Boolean_)
        ' WidthTab is searched as a whole number.
        AddField(Fields, "WidthTab", "Width Multiview", CommonLib.ETypeField.Integer_)
        Return Fields
    End Function

End Class
