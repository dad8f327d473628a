' Provides a WPF list control for RSS feed items. It shows a DataView of records and lets the user
' add, edit, delete, copy, move and reorder them, and run saved or ad-hoc searches. Records come
' through a Crm.ClsRssFeedItem instance held in RssFeedItem, whose DvwRssFeedItem view is sorted
' by Sequence and bound to LstRssFeedItem through the DvwRssFeedItem property. initCtrl must run
' after ConnectionString is set and before any command, because it creates that instance and binds
' the first view. After each change the list is reloaded, either by re-running the current search
' SQL from ColActionFields or by resetting the list, reapplying Filter and calling BindData. When
' Redirect is True, the add, update and delete commands raise events for the host instead of
' opening detail dialogs.
Imports Microsoft.Win32
Imports System.ComponentModel
Imports System.Data
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports CrmTime
Imports CrmSecurity
Imports System.Windows.Media.Effects
Imports System.Windows.Input
Imports System.Windows.Controls.Primitives
Imports NorviTia
Partial Public Class GridRssFeedItem
    Inherits UserControl
    ''' <summary>
    ''' Raised after a record added through the built-in detail dialog is accepted, carrying the new
    ''' record's ID.
    ''' </summary>
    Public Event AddNew(ByVal RssFeedItemID As Long)
    ''' <summary>
    ''' Click_AddNew, Click_Delete and Click_Update are raised in place of the built-in dialogs when
    ''' Redirect is True; the DataRowView passed is Nothing when no row is selected.
    ''' </summary>
    Public Event Click_AddNew()
    Public Event Click_Delete(ByVal RvSelected As DataRowView)
    Public Event Click_Update(ByVal RvSelected As DataRowView)
    Public Redirect As Boolean
    Public Event SelectionChanged(ByVal RssFeedItemID As Long)
    Public Event NavigateClick(ByVal url As String, ByVal name As String, ByVal uniqueIdentifier As String, ByVal Parent As String, ByVal confirmation As Boolean)

    ''' <summary>
    ''' These remember the last clicked header's field and direction, so a second click on the same
    ''' header flips the direction; BindData resets the field to Sequence.
    ''' </summary>
    Private CurrentSortField As String
    Private CurrentSortDirection As String
    ''' <summary>
    ''' Handed to the detail screen when a new record is added.
    ''' </summary>
    Public DefaulValues As New Hashtable

    ''' <summary>
    ''' Passed unchanged to every ClsQueryManiputation call here, so saved queries are loaded, saved
    ''' and deleted under this one value.
    ''' </summary>
    Dim NameSelection As Object = "RssFeedItem Screen"
    ''' <summary>
    ''' True while the query combo is being filled, so CmbQueries_SelectionChanged ignores the
    ''' selection changes that filling causes.
    ''' </summary>
    Dim IsLoadingQueries As Boolean

    Private Sub HpMove_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles HpMove.Click
        ActionMoveCopy(True)
    End Sub

    ''' <summary>
    ''' Handles both the Move and Copy buttons. After the user picks an RssFeedRoot in a modal
    ''' dialog, the selected record is fetched, given that RssFeedRootID and passed to AddNew. The
    ''' ID is read before the dialog opens. Only when AddNew returns True and Move is set does
    ''' DeleteRecord run, on the row still selected. In non-redirect mode the user is therefore
    ''' still asked to confirm the delete; with Redirect the Click_Delete event is raised instead.
    ''' </summary>
    Sub ActionMoveCopy(ByVal Move As Boolean)
        If IsRowSelected = False Then
            MsgBox("Select first a Row", MsgBoxStyle.Information)
        Else

            Dim RssFeedItemID As Long = SelectValue
            Dim SelectScr As New ScrRssFeedRootSelection
            SelectScr.RssFeedRoot.GridEditInvisible()
            SelectScr.Owner = Window.GetWindow(Me)
            SelectScr.ShowDialog()
            If SelectScr.ReturnOk Then
                Dim Item As New Crm.ClsRssFeedItem

                Item.Fetch(RssFeedItemID)
                Item.RssFeedRootID = SelectScr.RssFeedRootID
                If Item.AddNew Then
                    If Move Then
                        DeleteRecord()
                    End If
                End If
            End If
        End If
    End Sub

    Private Sub HpCopy_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles HpCopy.Click
        ActionMoveCopy(False)
    End Sub
    ''' <summary>
    ''' Creates the data object, hands it the connection string and binds the first view, then
    ''' selects row 0 when there is one. It must run before any command that uses RssFeedItem, since
    ''' neither constructor creates it.
    ''' </summary>
    Public Sub initCtrl()

        Dim _RssFeedItem As New Crm.ClsRssFeedItem
        RssFeedItem = _RssFeedItem
        _RssFeedItem.ConnectionStringDatabase = ConnectionString
        BindData()
        SelectFirstRow()


    End Sub

    Public Property ConnectionString() As String
    ''' <summary>
    ''' Stores the connection string for initCtrl; unlike the parameterless constructor, it does not
    ''' load saved queries or set the search and arrow button states.
    ''' </summary>
    Sub New(ByVal ConnectionString As String)
        ' Chiamata richiesta dalla finestra di progettazione.
        InitializeComponent()

        ' Aggiungere le eventuali istruzioni di inizializzazione dopo la chiamata a InitializeComponent().

        _ConnectionString = ConnectionString
    End Sub

    Public Property UniqueIdentifier() As String = ""

    ''' <summary>
    ''' Sorts the view by the column named in the header's Tag. A header clicked while it is the
    ''' current field in ASC order turns to DESC; every other click gives ASC. For example, clicking
    ''' Title three times gives ASC, DESC, ASC, and then clicking Link gives ASC. The Up and Down
    ''' buttons are disabled and dimmed because they reorder by Sequence; BindData enables them
    ''' again.
    ''' </summary>
    Private Sub GridViewColumnHeader_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        Dim column As GridViewColumnHeader = _
            CType(e.OriginalSource, GridViewColumnHeader)
        Dim SortField As String
        Dim Direction As String = ""

        SortField = CType(column.Tag, String)
        If SortField = CurrentSortField And CurrentSortDirection = "ASC" Then
            Direction = "DESC"
        Else
            Direction = "ASC"
        End If
        CurrentSortDirection = Direction
        CurrentSortField = SortField
        DvwRssFeedItem.Sort = SortField & " " & Direction

        BtnUp.IsEnabled = False
        BtnDown.IsEnabled = False
        BtnDown.Opacity = 0.5
        BtnUp.Opacity = 0.5
    End Sub

    ''' <summary>
    ''' The hyperlink's Tag holds the URL. Name and identifier are sent empty, this control's
    ''' UniqueIdentifier goes as the parent, and no confirmation is asked.
    ''' </summary>
    Private Sub Link_link(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        Dim l As Documents.Hyperlink = CType(sender, Documents.Hyperlink)
        RaiseEvent NavigateClick(l.Tag, "", "", UniqueIdentifier, False)
    End Sub

#Region "Properties"

    Private _IsRowSelected As Boolean
    Private _SelectValue As Long
#End Region


    ''' <summary>
    ''' The getter recomputes the value from the list's selection on each read, so a value set from
    ''' outside lasts only until the next read.
    ''' </summary>
    Public Property IsRowSelected() As Boolean
        Get
            If LstRssFeedItem.SelectedIndex = -1 Then
                _IsRowSelected = False
            Else
                _IsRowSelected = True
            End If
            Return _IsRowSelected

        End Get
        Set(ByVal value As Boolean)
            _IsRowSelected = value
        End Set
    End Property

    ''' <summary>
    ''' Returns the RssFeedItemID of the selected row. With no selection it returns the last ID read
    ''' or set, which is 0 before any selection.
    ''' </summary>
    Public Property SelectValue() As Long
        Get

            Dim rv As DataRowView = LstRssFeedItem.SelectedItem
            If Not rv Is Nothing Then
                _SelectValue = rv.Item("RssFeedItemID")
            End If
            Return _SelectValue
        End Get
        Set(ByVal value As Long)
            _SelectValue = value
        End Set
    End Property
    ''' <summary>
    ''' Returns the selected index, which is -1 with no selection; assignments are ignored.
    ''' </summary>
    Public Property GetSelectedRows()
        Get
            Return LstRssFeedItem.SelectedIndex
        End Get
        Set(ByVal value)
        End Set
    End Property
    ''' <summary>
    ''' Selects and scrolls to row 0 and returns True when the view has rows; on an empty view
    ''' nothing is selected and the function returns the default False.
    ''' </summary>
    Public Function SelectFirstRow() As Boolean
        If DvwRssFeedItem.Count > 0 Then
            SelectRow(0)
            Return True
        End If
    End Function
    ''' <summary>
    ''' Sets the selected index and scrolls that row into view; callers pass indexes in the current
    ''' view order.
    ''' </summary>
    Public Sub SelectRow(ByVal Row As Integer)
        LstRssFeedItem.SelectedIndex = Row
        Dim rv As DataRowView = LstRssFeedItem.SelectedItem
        LstRssFeedItem.ScrollIntoView(rv)
    End Sub

    ''' <summary>
    ''' Loads the saved queries into the combo first, because statusSearchButton reads the combo's
    ''' selected QueryItem.
    ''' </summary>
    Public Sub New()

        ' Chiamata richiesta dalla finestra di progettazione.
        InitializeComponent()

        ' Aggiungere le eventuali istruzioni di inizializzazione dopo la chiamata a InitializeComponent().
        OpenQueries()

        statusSearchButton()
        statusButton()


    End Sub
    Dim _DvwRssFeedItem As System.Data.DataView
    Dim _RssFeedItem As Crm.ClsRssFeedItem
    Dim _FilerValue As Integer

    ''' <summary>
    ''' Passes the selected query's Editable flag to the search collection; it needs a QueryItem
    ''' selected in CmbQueries.
    ''' </summary>
    Public Sub statusSearchButton()
        Dim objItem As QueryItem
        objItem = CmbQueries.SelectedItem
        ColActionFields.statusSearchButton(objItem.Editable)
    End Sub
    ''' <summary>
    ''' Setting the view also makes it the list's DataContext, which is how a reloaded list or a
    ''' search result reaches the screen.
    ''' </summary>
    Public Property DvwRssFeedItem() As System.Data.DataView
        Get
            Return _DvwRssFeedItem
        End Get
        Set(ByVal value As System.Data.DataView)
            _DvwRssFeedItem = value
            LstRssFeedItem.DataContext = _DvwRssFeedItem
        End Set
    End Property

    Public Property RssFeedItem() As Crm.ClsRssFeedItem
        Get
            Return _RssFeedItem
        End Get
        Set(ByVal value As Crm.ClsRssFeedItem)
            _RssFeedItem = value
        End Set
    End Property

    ''' <summary>
    ''' Sorts the data object's view by Sequence, marks Sequence as the current sort field, enables
    ''' Up and Down, and binds the view. No value is returned, so callers get False.
    ''' </summary>
    Public Function BindData() As Boolean

        CurrentSortField = "Sequence"
        BtnUp.IsEnabled = True
        BtnDown.IsEnabled = True
        RssFeedItem.DvwRssFeedItem.Sort = "Sequence"
        DvwRssFeedItem = RssFeedItem.DvwRssFeedItem
    End Function

    Dim _Filter As String
    ''' <summary>
    ''' Stores the filter so later reloads can reapply it, then filters, sorts by Sequence and
    ''' binds. Unlike BindData, it leaves the sort field and the Up and Down buttons as they are.
    ''' </summary>
    Public Function BindDataFilter(ByVal Filter As String) As Boolean
        _Filter = Filter
        RssFeedItem.DvwRssFeedItem.RowFilter = Filter
        RssFeedItem.DvwRssFeedItem.Sort = "Sequence"
        DvwRssFeedItem = RssFeedItem.DvwRssFeedItem
    End Function
    ''' <summary>
    ''' Opens the detail screen in add mode with the shared data object and default values. A Tag of
    ''' OK means the record was saved. The list is then reloaded, by the current search SQL when
    ''' there is one, otherwise by resetting the list and reapplying Filter. The last row is
    ''' selected before AddNew is raised with the new ID.
    ''' </summary>
    Public Sub AddNewRecord()
        Dim scr As New ScrRssFeedItemDetail
        scr.RssFeedItem = RssFeedItem
        scr.DefaulValues = DefaulValues
        scr.StatusAddNew()
        scr.Owner = Window.GetWindow(Me)
        scr.ShowDialog()
        If scr.Tag = "OK" Then
            If ColActionFields.SQL <> "" Then
                searchSQl()
            Else

                ' Filter is reapplied before BindData so the reloaded list keeps the filter set
                ' through BindDataFilter.
                RssFeedItem.ResetList()
                RssFeedItem.DvwRssFeedItem.RowFilter = Filter
                BindData()
            End If


            SelectRow(RssFeedItem.DvwRssFeedItem.Count - 1)
            RaiseEvent AddNew(scr.RssFeedItemID)
        End If
    End Sub

    ''' <summary>
    ''' With Redirect the host handles adding through Click_AddNew; otherwise the built-in dialog is
    ''' used.
    ''' </summary>
    Private Sub NewClick(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnNew.Click
        If Redirect Then
            RaiseEvent Click_AddNew()
        Else
            AddNewRecord()
        End If

    End Sub

    ''' <summary>
    ''' Scans the view in order and selects the first row whose ID matches; with no match the
    ''' selection is left unchanged.
    ''' </summary>
    Public Sub SelectRowByID(ByVal RssFeedItemID As Long)
        Dim i As Integer
        For i = 0 To DvwRssFeedItem.Count - 1
            If DvwRssFeedItem.Item(i).Item("RssFeedItemID") = RssFeedItemID Then
                LstRssFeedItem.SelectedItem = DvwRssFeedItem.Item(i)
                Exit For
            End If
        Next
    End Sub

    ''' <summary>
    ''' Makes the row whose icon was clicked the selected row, so the following command works on it.
    ''' The Image's Tag holds the row's ID, and the row is reselected only when it differs from the
    ''' current one. A sender that is not an Image, or a Tag that does not convert to an integer,
    ''' throws; the empty Catch then leaves the selection as it was.
    ''' </summary>
    Public Sub SelectRecordPicture(ByVal sender As Object)


        Try
            Dim image As Image = CType(sender, Image)
            Dim rv As DataRowView = LstRssFeedItem.SelectedItem

            If rv Is Nothing Then
                SelectRowByID(CInt(image.Tag))
            Else
                If CInt(rv.Item("RssFeedItemID")) <> CInt(image.Tag) Then
                    SelectRowByID(CInt(image.Tag))
                End If
            End If
        Catch
        End Try

    End Sub
    Public Sub UpdateRecordIcon(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)
        SelectRecordPicture(sender)
        UpdateRecord()
    End Sub

    ''' <summary>
    ''' When more than one row is selected, all of them are deleted after a single Yes/No prompt
    ''' that shows the count. Each ID is fetched into a new data object and deleted, then the list
    ''' is reloaded. With one row or none, the clicked row is selected and DeleteRecord handles it
    ''' with its own confirmation.
    ''' </summary>
    Public Sub DeleteRecordIcon(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)
        Dim RssFeedItemList As List(Of Long) = New List(Of Long)
        For i As Integer = 0 To LstRssFeedItem.SelectedItems.Count - 1
            Dim drSel As DataRowView
            drSel = LstRssFeedItem.SelectedItems(i)
            If Not drSel Is Nothing Then
                RssFeedItemList.Add(drSel.Item("RssFeedItemID"))
            End If
        Next

        If RssFeedItemList.Count > 1 Then
            If clsMessageBox.MessageBoxYesNo("Do you want to delete the selected records " & RssFeedItemList.Count.ToString, "Delete Multiple Records", Window.GetWindow(Me)) Then
                For i As Integer = 0 To RssFeedItemList.Count - 1


                    ' This local shadows the property only inside the loop; after Next,
                    ' RssFeedItem again means the control's data object, which is reloaded below.
                    Dim RssFeedItem As New Crm.ClsRssFeedItem
                    RssFeedItem.Fetch(RssFeedItemList.Item(i))
                    RssFeedItem.Delete()
                Next
                If ColActionFields.SQL <> "" Then
                    searchSQl()
                Else

                    RssFeedItem.ResetList()
                    RssFeedItem.DvwRssFeedItem.RowFilter = Filter
                    BindData()
                End If
            End If
            Return
        End If
        SelectRecordPicture(sender)

        DeleteRecord()
    End Sub


    Public Property FilterValue() As Integer
        Get
            Return _FilerValue
        End Get
        Set(ByVal value As Integer)
            _FilerValue = value
        End Set
    End Property

    Public Property Filter() As String
        Get
            Return _Filter
        End Get
        Set(ByVal value As String)
            _Filter = value
        End Set
    End Property

    ''' <summary>
    ''' Redirect sends the selected row to the host. Otherwise the detail screen opens in update
    ''' mode for the selected ID, and after an OK the list is reloaded as in AddNewRecord. The old
    ''' index is selected again whether or not the dialog was accepted, so the same position stays
    ''' highlighted after the reload.
    ''' </summary>
    Public Sub UpdateRecord()
        If Redirect Then
            Dim rv As DataRowView = LstRssFeedItem.SelectedItem
            RaiseEvent Click_Update(rv)
        Else
            If IsRowSelected = False Then
                MsgBox("Select first a Row", MsgBoxStyle.Information)
            Else

                Dim rowToSelect As Integer = GetSelectedRows
                Dim RssFeedItemId As Long = SelectValue
                Dim scr As New ScrRssFeedItemDetail
                scr.RssFeedItem = RssFeedItem
                scr.StatusUpdate(RssFeedItemId)
                scr.Owner = Window.GetWindow(Me)
                scr.ShowDialog()
                If scr.Tag = "OK" Then
                    If ColActionFields.SQL <> "" Then
                        searchSQl()
                    Else

                        RssFeedItem.ResetList()
                        RssFeedItem.DvwRssFeedItem.RowFilter = Filter
                        BindData()
                    End If
                End If
                SelectRow(rowToSelect)
            End If
        End If


    End Sub

    ''' <summary>
    ''' With Redirect the host gets the selected row. Otherwise the selected record is fetched so
    ''' its title can appear in the prompt, and on Yes it is deleted. A failed Delete shows the
    ''' object's ErrorMessage and leaves the list as it is. After a successful delete the list is
    ''' reloaded and the row above the deleted one is selected, or row 0.
    ''' </summary>
    Public Sub DeleteRecord()
        If Redirect Then
            Dim rv As DataRowView = LstRssFeedItem.SelectedItem
            RaiseEvent Click_Delete(rv)
        Else
            Dim RssFeedItemid As Long = SelectValue
            RssFeedItem.Fetch(RssFeedItemid)
            If clsMessageBox.MessageBoxYesNo("Do you want to delete the current record " & RssFeedItem.title & "?", "Albatross Rss", Window.GetWindow(Me)) Then
                Dim index As Integer = LstRssFeedItem.SelectedIndex
                If Not RssFeedItem.Delete() Then
                    MsgBox(RssFeedItem.ErrorMessage)
                Else
                    RssFeedItem.SaveAll()
                    Refresh.Refresh_RssFeedItem = True
                    If ColActionFields.SQL <> "" Then
                        searchSQl()
                    Else

                        RssFeedItem.ResetList()
                        RssFeedItem.DvwRssFeedItem.RowFilter = Filter
                        BindData()
                    End If
                    If RssFeedItem.DvwRssFeedItem.Count > 0 Then
                        ' The index is the deleted row's old position: index 3 selects row 2,
                        ' while index 1 or 0 gives index - 1 of 0 or -1, which fails the test and
                        ' selects row 0.
                        If index - 1 > 0 Then
                            SelectRow(index - 1)
                        Else
                            SelectRow(0)
                        End If
                    End If

                End If
            End If
        End If


    End Sub
    ''' <summary>
    ''' Updates the arrow states and tells the host the new ID; with no selection, SelectValue gives
    ''' the last ID read.
    ''' </summary>
    Private Sub LstRssFeedItem_SelectionChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles LstRssFeedItem.SelectionChanged
        statusButton()
        Dim rowToSelect As Integer = GetSelectedRows
        Dim RssFeedItemId As Long = SelectValue
        RaiseEvent SelectionChanged(RssFeedItemId)
    End Sub
    ''' <summary>
    ''' The list is sized smaller than the given area: 500 by 400 gives a list 465 wide and 340
    ''' high.
    ''' </summary>
    Public Sub setHeigtWidth(ByVal height As Integer, ByVal width As Integer)
        LstRssFeedItem.Width = width - 35
        LstRssFeedItem.Height = height - 60
    End Sub


    ''' <summary>
    ''' Sums the widths of the column headers; each column's Header must be a GridViewColumnHeader
    ''' or the cast throws. The setter only stores _IdealWidth, which the getter does not read.
    ''' </summary>
    Public Property IdealWidth() As Integer
        Get
            Dim myGridView As GridView = CType(LstRssFeedItem.View, GridView)
            Dim iw As Integer

            For Each col As GridViewColumn In myGridView.Columns

                Dim ct As GridViewColumnHeader = CType(col.Header, GridViewColumnHeader)
                iw += ct.Width
            Next
            Return iw
        End Get
        Set(ByVal value As Integer)
            _IdealWidth = value
        End Set
    End Property
    ''' <summary>
    ''' Adds 13.88888889 for each column plus one more to the header width sum, and replaces any
    ''' total under 300 with 350. For four columns of 50: 200 + 5 × 13.88888889 = 269.44, which
    ''' becomes 269 as an Integer, is under 300, and so returns 350.
    ''' </summary>
    Public Function GetIdealWidth() As Integer
        Dim myGridView As GridView = CType(LstRssFeedItem.View, GridView)
        GetIdealWidth = IdealWidth + (((myGridView.Columns.Count + 1) * 13.88888889))
        If GetIdealWidth < 300 Then
            GetIdealWidth = 350

        End If
    End Function
    Private _IdealWidth As Integer
    ''' <summary>
    ''' A double-click edits the selected row, the same as the update command.
    ''' </summary>
    Private Sub LstRssFeedItem_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles LstRssFeedItem.MouseDoubleClick
        UpdateRecord()
    End Sub

    Private Sub GridRssFeedItem_SizeChanged(ByVal sender As Object, ByVal e As System.Windows.SizeChangedEventArgs) Handles Me.SizeChanged

    End Sub

#Region "Search"
    ''' <summary>
    ''' Runs the search when the criteria collection raises SearchClick.
    ''' </summary>
    Public Sub DoitSql() Handles ColActionFields.SearchClick
        searchSQl()
    End Sub
    ''' <summary>
    ''' Every reload goes through here while ColActionFields.SQL is non-empty, so edits keep showing
    ''' the active search results.
    ''' </summary>
    Public Sub searchSQl()
        Try
            ' If the query fails, the error is reported and the previous view stays bound.
            DvwRssFeedItem = RssFeedItem.GetListRssFeedItem(ColActionFields.SQL)
        Catch ex As Exception
            clsMessageBox.MessageBoxOK(ex.Message, "Albatross Rss", Window.GetWindow(Me))
        End Try

    End Sub

    ''' <summary>
    ''' Builds a fresh set of empty search criteria, then refreshes the search button state for the
    ''' selected query.
    ''' </summary>
    Private Sub BtnSearch_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnSearch.Click
        SearchInit()
        statusSearchButton()
    End Sub

    ''' <summary>
    ''' Reloads the saved query list, also after a save-as or a delete, with IsLoadingQueries raised
    ''' around the fill.
    ''' </summary>
    Public Sub OpenQueries()
        IsLoadingQueries = True
        ClsQueryManiputation.OpenQueries(CmbQueries, NameSelection)
        IsLoadingQueries = False
    End Sub

    ''' <summary>
    ''' Changes made before the control is loaded are ignored. Index 0 stands for no saved query:
    ''' the criteria panel is cleared and the full filtered list is reloaded. Any other entry
    ''' rebuilds the search fields, loads that query's criteria into ColActionFields by name, and
    ''' runs it.
    ''' </summary>
    Private Sub CmbQueries_SelectionChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles CmbQueries.SelectionChanged
        If Me.IsLoaded = False Or IsLoadingQueries Then
            Return
        End If
        statusSearchButton()

        If CmbQueries.SelectedIndex = 0 Then
            GrdSelection.Children.Clear()
            RssFeedItem.ResetList()
            RssFeedItem.DvwRssFeedItem.RowFilter = Filter
            BindData()
        Else
            SearchInit()
            Dim objItem As QueryItem
            objItem = CmbQueries.SelectedItem
            ClsQueryManiputation.Open(objItem.Name, NameSelection, ColActionFields)
            searchSQl()
        End If

    End Sub

    ''' <summary>
    ''' Runs on the HideClick event: clears the criteria, returns the combo to entry 0, empties the
    ''' panel, and reloads the filtered list.
    ''' </summary>
    Private Sub SaveQuery() Handles ColActionFields.HideClick
        ColActionFields.ClearAll()
        CmbQueries.SelectedIndex = 0
        GrdSelection.Children.Clear()
        RssFeedItem.ResetList()
        RssFeedItem.DvwRssFeedItem.RowFilter = Filter
        BindData()
    End Sub

    ''' <summary>
    ''' Builds the searchable field list from scratch on each call. Previous fields and criteria are
    ''' cleared, and one descriptor per column is added with its Name, on-screen Caption and value
    ''' type. The collection is then installed, a criterion is added, and the input controls are
    ''' drawn into GrdSelection.
    ''' </summary>
    Public Sub SearchInit()
        ColActionFields.AllFields.ClearAll()
        ColActionFields.ClearAll()
        Dim col As New CommonLib.ClsFieldsSearchCollection
        Dim Field As CommonLib.ClsFieldsSearch

        Field = New CommonLib.ClsFieldsSearch
        Field.Name = "title"
        Field.Caption = "Title"
        Field.TypeField = CommonLib.ETypeField.String_

        col.Add(Field)

        Field = New CommonLib.ClsFieldsSearch
        Field.Name = "link"
        Field.Caption = "Link"
        Field.TypeField = CommonLib.ETypeField.String_

        col.Add(Field)

        Field = New CommonLib.ClsFieldsSearch
        Field.Name = "author"
        Field.Caption = "author"
        Field.TypeField = CommonLib.ETypeField.String_

        col.Add(Field)

        Field = New CommonLib.ClsFieldsSearch
        Field.Name = "category"
        Field.Caption = "Category"
        Field.TypeField = CommonLib.ETypeField.String_

        col.Add(Field)

        Field = New CommonLib.ClsFieldsSearch
        Field.Name = "enclosure"
        Field.Caption = "Enclosure"
        Field.TypeField = CommonLib.ETypeField.String_

        col.Add(Field)

        Field = New CommonLib.ClsFieldsSearch
        ' pubDate is given the String_ type, like the text fields, not a separate date type.
        Field.Name = "pubDate"
        Field.Caption = "Pub Date"
        Field.TypeField = CommonLib.ETypeField.String_

        col.Add(Field)

        Field = New CommonLib.ClsFieldsSearch
        Field.Name = "source"
        Field.Caption = "Source"
        Field.TypeField = CommonLib.ETypeField.String_

        col.Add(Field)

        Field = New CommonLib.ClsFieldsSearch
        Field.Name = "FontColor"
        Field.Caption = "Font Color"
        Field.TypeField = CommonLib.ETypeField.String_

        col.Add(Field)

        Field = New CommonLib.ClsFieldsSearch
        Field.Name = "FontSizeText"
        Field.Caption = "Size Text"
        Field.TypeField = CommonLib.ETypeField.Integer_

        col.Add(Field)

        Field = New CommonLib.ClsFieldsSearch
        Field.Name = "ItemBorder"
        Field.Caption = "Width Border"
        Field.TypeField = CommonLib.ETypeField.Integer_

        col.Add(Field)

        Field = New CommonLib.ClsFieldsSearch
        Field.Name = "ItemBorderColor"
        Field.Caption = "Border Color"
        Field.TypeField = CommonLib.ETypeField.String_

        col.Add(Field)

        Field = New CommonLib.ClsFieldsSearch
        Field.Name = "ItemBorderBackground"
        Field.Caption = "Background "
        Field.TypeField = CommonLib.ETypeField.String_

        col.Add(Field)

        Field = New CommonLib.ClsFieldsSearch
        Field.Name = "TargetLink"
        Field.Caption = "Target Link"
        Field.TypeField = CommonLib.ETypeField.String_

        col.Add(Field)

        Field = New CommonLib.ClsFieldsSearch
        Field.Name = "ItemImage"
        Field.Caption = "Image Item"
        Field.TypeField = CommonLib.ETypeField.String_

        col.Add(Field)

        Field = New CommonLib.ClsFieldsSearch
        Field.Name = "ImageSource"
        Field.Caption = "Image"
        Field.TypeField = CommonLib.ETypeField.String_

        col.Add(Field)

        Field = New CommonLib.ClsFieldsSearch
        Field.Name = "FillUniform"
        Field.Caption = "Fill Image (PNG)"
        Field.TypeField = CommonLib.ETypeField.Boolean_

        col.Add(Field)

        Field = New CommonLib.ClsFieldsSearch
        Field.Name = "ExpanderFeedUrl"
        Field.Caption = "Child Rss Feed"
        Field.TypeField = CommonLib.ETypeField.String_

        col.Add(Field)

        Field = New CommonLib.ClsFieldsSearch
        Field.Name = "ExpanderTitle"
        Field.Caption = "Child Title"
        Field.TypeField = CommonLib.ETypeField.String_

        col.Add(Field)

        Field = New CommonLib.ClsFieldsSearch
        Field.Name = "ExpanderExpanded"
        Field.Caption = "Child Expanded"
        Field.TypeField = CommonLib.ETypeField.Boolean_

        col.Add(Field)

        Field = New CommonLib.ClsFieldsSearch
        Field.Name = "ExpanderWebService"
        Field.Caption = "Use Web Service"
        Field.TypeField = CommonLib.ETypeField.Boolean_

        col.Add(Field)

        Field = New CommonLib.ClsFieldsSearch
        Field.Name = "ExpandeEncode"
        Field.Caption = "Encode"
        Field.TypeField = CommonLib.ETypeField.String_

        col.Add(Field)

        Field = New CommonLib.ClsFieldsSearch
        Field.Name = "ReadInvisible"
        Field.Caption = "Read Invisible"
        Field.TypeField = CommonLib.ETypeField.Boolean_

        col.Add(Field)

        Field = New CommonLib.ClsFieldsSearch
        Field.Name = "Keep"
        Field.Caption = "Keep"
        Field.TypeField = CommonLib.ETypeField.Boolean_

        col.Add(Field)

        Field = New CommonLib.ClsFieldsSearch
        Field.Name = "ItemVisible"
        Field.Caption = "Item Visible"
        Field.TypeField = CommonLib.ETypeField.Boolean_

        col.Add(Field)


        ColActionFields.AllFields = col
        ColActionFields.AddCriteria()
        ColActionFields.BuildScreen(GrdSelection)

    End Sub

    ''' <summary>
    ''' Declared WithEvents so the search, hide and query save and delete events it raises reach the
    ''' handlers in this control.
    ''' </summary>
    Private WithEvents ColActionFields As New CommonLib.ClsFieldsSearchActionCollection


    ''' <summary>
    ''' Saves the current criteria over the query selected in the combo, under that query's name.
    ''' </summary>
    Private Sub BtnQrySave_Click() Handles ColActionFields.ViewSaveClick

        Dim objItem As QueryItem
        objItem = CmbQueries.SelectedItem
        ClsQueryManiputation.save(objItem.Name, NameSelection, ColActionFields)
    End Sub

    ''' <summary>
    ''' InputBox returns an empty string on Cancel, so nothing is saved then; after a save the combo
    ''' is reloaded so the new query appears.
    ''' </summary>
    Private Sub BtnQrySaveAs_Click() Handles ColActionFields.ViewSaveAsClick
        Dim Name As String

        Name = InputBox("Name for Query", "Save")
        If Name <> "" Then
            ClsQueryManiputation.save(Name, NameSelection, ColActionFields)
            OpenQueries()
        End If
    End Sub

    ''' <summary>
    ''' Deletes the selected query, clears the criteria panel and reloads the combo.
    ''' </summary>
    Private Sub BtnQryDelete_Click() Handles ColActionFields.ViewDeleteClick
        Dim objItem As QueryItem
        objItem = CmbQueries.SelectedItem
        ClsQueryManiputation.DeleteQuery(objItem, NameSelection)
        GrdSelection.Children.Clear()
        OpenQueries()
    End Sub
#End Region

    Private Sub BtnDown_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnDown.Click
        CommandDown()
    End Sub

    Private Sub BtnUp_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnUp.Click
        CommandUp()
    End Sub

    ''' <summary>
    ''' Moves the selected record one place up by swapping its Sequence with the row above and
    ''' saving both. It then reloads, re-sorts by Sequence and selects the row one index higher.
    ''' When both Sequence values are equal, the row above is given one less so the order still
    ''' changes: 5 and 5 become 4 for the selected row and 5 for the row above. On the first row
    ''' nothing changes.
    ''' </summary>
    Sub CommandUp()
        Try
            Dim drSel As DataRowView
            Dim SelectedRow As Integer
            drSel = LstRssFeedItem.SelectedItem
            SelectedRow = LstRssFeedItem.SelectedIndex
            Refresh.Refresh_RssFeedItem = True

            ' With no selection, drSel is Nothing and reading its item throws; the empty Catch
            ' then leaves the list unchanged and skips statusButton.
            For i As Integer = 0 To DvwRssFeedItem.Count - 1
                If DvwRssFeedItem(i).Item("RssFeedItemID") = drSel.Item("RssFeedItemID") Then

                    If i <> 0 Then
                        Dim sequence1 As Long
                        Dim sequence2 As Long
                        sequence1 = CLng(DvwRssFeedItem(i).Item("Sequence"))
                        sequence2 = CLng(DvwRssFeedItem(i - 1).Item("Sequence"))
                        If sequence1 = sequence2 Then
                            sequence2 -= 1
                        End If

                        Dim Id1 As Long
                        Dim Id2 As Long
                        Id1 = CLng(DvwRssFeedItem(i).Item("RssFeedItemID"))
                        Id2 = CLng(DvwRssFeedItem(i - 1).Item("RssFeedItemID"))


                        ' The local object shadows the RssFeedItem property, so Me.RssFeedItem is
                        ' written out below to reload the control's own list.
                        Dim RssFeedItem As New Crm.ClsRssFeedItem
                        RssFeedItem.Fetch(Id1)
                        RssFeedItem.Sequence = sequence2
                        RssFeedItem.Update()

                        RssFeedItem.Fetch(Id2)
                        RssFeedItem.Sequence = sequence1
                        RssFeedItem.Update()

                        Me.RssFeedItem.ResetList()
                        Me.RssFeedItem.DvwRssFeedItem.RowFilter = Filter

                        BindData()
                        SelectRow(SelectedRow - 1)
                        Exit For
                    End If

                End If
            Next
            statusButton()
        Catch exc As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Works like CommandUp, but for the row below. Equal Sequence values give the row below one
    ''' more, so 7 and 7 become 8 for the selected row and 7 for the row below. The last row is left
    ''' as it is.
    ''' </summary>
    Sub CommandDown()
        Try
            Dim drSel As DataRowView
            Dim SelectedRow As Integer
            drSel = LstRssFeedItem.SelectedItem
            SelectedRow = LstRssFeedItem.SelectedIndex
            Refresh.Refresh_RssFeedItem = True

            For i As Integer = 0 To DvwRssFeedItem.Count - 1
                If DvwRssFeedItem(i).Item("RssFeedItemID") = drSel.Item("RssFeedItemID") Then

                    If i <> DvwRssFeedItem.Count - 1 Then
                        Dim sequence1 As Long
                        Dim sequence2 As Long
                        sequence1 = CLng(DvwRssFeedItem(i).Item("Sequence"))
                        sequence2 = CLng(DvwRssFeedItem(i + 1).Item("Sequence"))
                        If sequence1 = sequence2 Then
                            sequence2 += 1
                        End If

                        Dim Id1 As Long
                        Dim Id2 As Long
                        Id1 = CLng(DvwRssFeedItem(i).Item("RssFeedItemID"))
                        Id2 = CLng(DvwRssFeedItem(i + 1).Item("RssFeedItemID"))


                        Dim RssFeedItem As New Crm.ClsRssFeedItem
                        RssFeedItem.Fetch(Id1)
                        RssFeedItem.Sequence = sequence2
                        RssFeedItem.Update()

                        RssFeedItem.Fetch(Id2)
                        RssFeedItem.Sequence = sequence1
                        RssFeedItem.Update()

                        Me.RssFeedItem.ResetList()
                        Me.RssFeedItem.DvwRssFeedItem.RowFilter = Filter

                        BindData()
                        SelectRow(SelectedRow + 1)
                        Exit For
                    End If

                End If
            Next
            statusButton()
        Catch exc As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Only opacity is changed, not IsEnabled. With the list empty, SelectedIndex -1 equals
    ''' Items.Count - 1, so Down is dimmed; with nothing selected in a non-empty list, both stay at
    ''' full opacity.
    ''' </summary>
    Sub statusButton()
        If LstRssFeedItem.SelectedIndex = LstRssFeedItem.Items.Count - 1 Then
            BtnDown.Opacity = 0.5
        Else
            BtnDown.Opacity = 1
        End If
        If LstRssFeedItem.SelectedIndex = 0 Then

            BtnUp.Opacity = 0.5
        Else
            BtnUp.Opacity = 1
        End If

    End Sub

    ''' <summary>
    ''' Collapsed, unlike Hidden, also frees the space the New button took in the layout.
    ''' </summary>
    Public Sub HideButton()
        BtnNew.Visibility = Windows.Visibility.Collapsed
    End Sub
  End Class
