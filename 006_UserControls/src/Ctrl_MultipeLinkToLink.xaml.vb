''' <summary>
''' The favourite groups (MultipleLink) and the links each holds (MultipleLink_To_Link): a link is
''' a favourite, news feed, search robot, map or cloud (TypeLinkID 1 to 5), shown in Sequence
''' order. New and Edit of a favourite group open ScrMultipleLinkDetail.
''' </summary>
Partial Public Class Ctrl_MultipeLinkToLink

    ''' <summary>
    ''' The single ClsMultipleLink object that BindData lists from, that every ScrMultipleLinkDetail
    ''' opened by New and Edit works on, and that Delete fetches the selected group into before
    ''' deleting it.
    ''' </summary>
    Private MultipleLink As New Crm.ClsMultipleLink
    ''' <summary>Per TypeLinkID: the records that can be linked, and their key column.</summary>
    Private ReadOnly LinkTables As New Dictionary(Of Integer, DataView)
    ''' <summary>
    ''' Gives the column holding a record's key for each TypeLinkID. BindLinks matches a link's
    ''' ReferenceID against this column, and BtnAdd reads the chosen record's key from it; its keys
    ''' are the same 1 to 5 as LinkTypes.
    ''' </summary>
    Private ReadOnly LinkKeys As New Dictionary(Of Integer, String) From {{1, "FavoriteID"}, {2, "RssFeedID"}, {3, "SearchRobotsID"}, {4, "MapID"}, {5, "CloudID"}}
    ''' <summary>
    ''' Gives the display name for each TypeLinkID. It is bound directly to CmbType, and BindLinks
    ''' also uses it to skip link rows whose TypeLinkID is not one of these five.
    ''' </summary>
    Private ReadOnly LinkTypes As New Dictionary(Of Integer, String) From {{1, "Favorite"}, {2, "News feed"}, {3, "Search robot"}, {4, "Map"}, {5, "Cloud"}}

    Public Sub New()
        InitializeComponent()
        CmbType.ItemsSource = LinkTypes
        ' Must run before either SelectedIndex below is set, because the SelectionChanged handlers
        ' those assignments fire read LinkTables.
        LoadLinkTables()
        BindData()
        ' With no groups nothing is selected, and the link list stays unbound.
        If LstMultipleLink.Items.Count > 0 Then LstMultipleLink.SelectedIndex = 0
        ' Selecting the first type fires CmbType_SelectionChanged, which fills CmbItem with the
        ' favourites.
        CmbType.SelectedIndex = 0
    End Sub

    ''' <summary>
    ''' Called only from the constructor, so the five lookup views stay as they were when the
    ''' control was built; each is sorted by Name, which is also the order CmbItem shows them in.
    ''' </summary>
    Private Sub LoadLinkTables()
        LinkTables(1) = New Crm.ClsFavorites().GetListFavorites()
        LinkTables(2) = New Crm.ClsRssFeed().GetListRssFeed()
        LinkTables(3) = New Crm.ClsSearchRobots().GetListSearchRobots()
        LinkTables(4) = New Crm.ClsMap().GetListMap()
        LinkTables(5) = New Crm.ClsClouds().GetListClouds()
        For Each Table As DataView In LinkTables.Values
            Table.Sort = "Name"
        Next
    End Sub

    Private Sub BindData()
        Dim Dvw As DataView = MultipleLink.GetListMultipleLink()
        Dvw.Sort = "Name"
        ' Binding a fresh view drops the old selection, which is why BtnEdit looks the edited
        ' group up again afterwards.
        LstMultipleLink.DataContext = Dvw
    End Sub

    Private ReadOnly Property SelectedMultipleLinkID As Guid
        Get
            Dim rv As DataRowView = CType(LstMultipleLink.SelectedItem, DataRowView)
            ' Guid.Empty is the "no group selected" marker tested by BindLinks, BtnAdd and
            ' BtnEdit.
            If rv Is Nothing Then Return Guid.Empty
            Return CType(rv("MutipleLinkID"), Guid)
        End Get
    End Property

    ''' <summary>
    ''' The links of the selected favourite group, with the type and name of what each links to.
    ''' </summary>
    Private Sub BindLinks()
        ' Without a selected group the link list is cleared rather than showing every group's
        ' links.
        If SelectedMultipleLinkID = Guid.Empty Then
            LstLinks.DataContext = Nothing
            Exit Sub
        End If
        Dim Links As New Crm.ClsMultipleLink_To_Link
        ' Reads the links of all groups; the view is narrowed to the selected group only after the
        ' names are filled in.
        Dim Dvw As DataView = Links.GetListMultipleLink_To_Link()
        ' Adds two display-only columns to the fetched table, filled row by row below with the
        ' type's name and the linked record's Name.
        Dvw.Table.Columns.Add("TypeName", GetType(String))
        Dvw.Table.Columns.Add("LinkName", GetType(String))
        For Each Row As DataRow In Dvw.Table.Rows
            Dim TypeLinkID As Integer = CInt(Row("TypeLinkID"))
            ' A row whose TypeLinkID is outside 1 to 5 keeps both added columns null.
            If LinkTypes.ContainsKey(TypeLinkID) Then
                Row("TypeName") = LinkTypes(TypeLinkID)
                ' Builds a temporary view over the type's lookup table, filtered on its key
                ' column. For example, TypeLinkID 2 filters the news-feed table on RssFeedID equal
                ' to the row's ReferenceID.
                Dim Table As New DataView(LinkTables(TypeLinkID).Table, LinkKeys(TypeLinkID) & " = '" & Row("ReferenceID").ToString & "'", "", DataViewRowState.CurrentRows)
                ' If the referenced record is no longer in the lookup table, LinkName stays null.
                If Table.Count > 0 Then Row("LinkName") = Table(0)("Name")
            End If
        Next
        ' Narrows the view to the selected group and orders its links by Sequence.
        Dvw.RowFilter = "MultipleLinkID = '" & SelectedMultipleLinkID.ToString & "'"
        Dvw.Sort = "Sequence"
        LstLinks.DataContext = Dvw
    End Sub

    Private Sub LstMultipleLink_SelectionChanged(ByVal sender As Object, ByVal e As SelectionChangedEventArgs) Handles LstMultipleLink.SelectionChanged
        BindLinks()
    End Sub

    Private Sub CmbType_SelectionChanged(ByVal sender As Object, ByVal e As SelectionChangedEventArgs) Handles CmbType.SelectionChanged
        ' With no type chosen, CmbItem keeps whatever items it had before.
        If CmbType.SelectedValue Is Nothing Then Exit Sub
        ' CmbItem is given the same DataView object stored in LinkTables, so it shows that table's
        ' Name order.
        CmbItem.ItemsSource = LinkTables(CInt(CmbType.SelectedValue))
    End Sub

    Private Sub BtnAdd_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles BtnAdd.Click
        Dim Item As DataRowView = CType(CmbItem.SelectedItem, DataRowView)
        ' A link needs both a selected group and a chosen record; otherwise the click does
        ' nothing.
        If SelectedMultipleLinkID = Guid.Empty Or Item Is Nothing Then Exit Sub
        Dim Link As New Crm.ClsMultipleLink_To_Link
        Link.MultipleLinkID = SelectedMultipleLinkID
        Link.TypeLinkID = CInt(CmbType.SelectedValue)
        ' Reads the record's key from the column named for its type, for example MapID for type 4.
        Link.ReferenceID = CType(Item(LinkKeys(Link.TypeLinkID)), Guid)
        ' On failure the error is shown, and the list is neither flagged nor reloaded.
        If Not Link.AddNew() Then
            MsgBox(Link.ErrorMessage)
            Exit Sub
        End If
        ' Raises the Refresh flag so that other screens know the favourite groups changed.
        Refresh.Refresh_MultipleLink = True
        BindLinks()
    End Sub

    Private Sub BtnRemove_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles BtnRemove.Click
        ' One object is reused: each selected link is fetched into it and then deleted, in turn.
        Dim Link As New Crm.ClsMultipleLink_To_Link
        For Each rv As DataRowView In LstLinks.SelectedItems
            Link.Fetch(CType(rv("MultipleToLinkID"), Guid))
            Link.Delete()
        Next
        ' The flag is raised and the list reloaded even when no link was selected.
        Refresh.Refresh_MultipleLink = True
        BindLinks()
    End Sub

    Private Sub BtnNew_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles BtnNew.Click
        Dim d As New ScrMultipleLinkDetail
        ' The detail window works on this control's shared ClsMultipleLink object.
        d.MultipleLink = MultipleLink
        d.StatusAddNew()
        d.Owner = Window.GetWindow(Me)
        d.ShowDialog()
        ' A Tag of "OK" means the window saved; any other outcome leaves the list as it was.
        If d.Tag = "OK" Then
            Refresh.Refresh_MultipleLink = True
            BindData()
        End If
    End Sub

    Private Sub BtnEdit_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles BtnEdit.Click, LstMultipleLink.MouseDoubleClick
        If SelectedMultipleLinkID = Guid.Empty Then Exit Sub
        ' The key is kept before the dialog opens, because BindData replaces the list and its
        ' selection.
        Dim ID As Guid = SelectedMultipleLinkID
        Dim d As New ScrMultipleLinkDetail
        d.MultipleLink = MultipleLink
        d.StatusUpdate(ID)
        d.Owner = Window.GetWindow(Me)
        d.ShowDialog()
        If d.Tag = "OK" Then
            Refresh.Refresh_MultipleLink = True
            BindData()
            ' Finds the edited group in the rebound list and selects it again, which fires
            ' SelectionChanged and so reloads its links.
            For Each rv As DataRowView In CType(LstMultipleLink.DataContext, DataView)
                If CType(rv("MutipleLinkID"), Guid) = ID Then LstMultipleLink.SelectedItem = rv
            Next
        End If
    End Sub

    ''' <summary>Deletes the favourite group with its links.</summary>
    Private Sub BtnDelete_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles BtnDelete.Click
        Dim rv As DataRowView = CType(LstMultipleLink.SelectedItem, DataRowView)
        If rv Is Nothing Then Exit Sub
        If Not NorviTia.clsMessageBox.MessageBoxYesNo("Do you want to delete the current record " & rv("Name").ToString & "?", "Delete", Window.GetWindow(Me)) Then Exit Sub
        Dim Link As New Crm.ClsMultipleLink_To_Link
        ' Fetches every link and filters to the selected group, so that the group's links are
        ' deleted before the group itself.
        Dim Links As DataView = Link.GetListMultipleLink_To_Link()
        Links.RowFilter = "MultipleLinkID = '" & SelectedMultipleLinkID.ToString & "'"
        For Each LinkRow As DataRowView In Links
            Link.Fetch(CType(LinkRow("MultipleToLinkID"), Guid))
            Link.Delete()
        Next
        ' This still reads the group confirmed above, because the list is not rebound until the
        ' end.
        MultipleLink.Fetch(SelectedMultipleLinkID)
        ' If the group delete fails, the error is shown, but its links have already been deleted
        ' and the list is rebound anyway.
        If Not MultipleLink.Delete() Then MsgBox(MultipleLink.ErrorMessage)
        Refresh.Refresh_MultipleLink = True
        BindData()
    End Sub

End Class
