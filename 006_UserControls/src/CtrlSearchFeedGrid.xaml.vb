' A WPF user control that shows search-feed records from a DataView in a list with a GridView.
' Users can sort by clicking column headers, narrow the list with saved or ad-hoc queries, and
' add, edit, delete or export records. Construction loads the saved queries into CmbQueries, but
' no rows appear until ConnectionString is set and initCtrl is called. After a successful add,
' edit or delete, the list is rebound through searchSQl when ColActionFields holds query SQL;
' otherwise the list is reset and the stored Filter is reapplied. When Redirect is True, add,
' update and delete are passed to the host through events instead of the built-in detail dialog.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input

Partial Public Class GridSearchFeed
	Inherits UserControl
    Public Event SelectionChanged(ByVal SearchFeedID As Guid)
    Public Event NavigateClick(ByVal url As String, ByVal name As String, ByVal uniqueIdentifier As String, ByVal Parent As String, ByVal confirmation As Boolean)
    Private _ConnectionString As String
    ''' <summary>
    ''' Must run after ConnectionString is set, because the new ClsSearchFeed copies the connection
    ''' string before BindData asks it for its DataView; the first row is then selected if the view
    ''' has any rows.
    ''' </summary>
    Public Sub initCtrl()
        Dim objSearchFeed As New Crm.ClsSearchFeed
        SearchFeed = objSearchFeed
        SearchFeed.ConnectionStringDatabase = Me.ConnectionString
        BindData()
        SelectFirstRow()
    End Sub
    Public Property ConnectionString() As String
        Get
            Return _ConnectionString
        End Get
        Set(ByVal value As String)
            _ConnectionString = value
        End Set
    End Property
    ''' <summary>
    ''' Chains to the parameterless constructor first, so queries are loaded before the connection
    ''' string is stored; initCtrl still has to be called to bind data.
    ''' </summary>
    Public Sub New(ByVal ConnectionString As String)

        ' New() builds the control and loads the saved queries.
        Me.New()
        _ConnectionString = ConnectionString

    End Sub

    Private _UniqueIdentifier As String = ""
    Public Property UniqueIdentifier() As String
        Get
            Return _UniqueIdentifier
        End Get
        Set(ByVal value As String)
            _UniqueIdentifier = value
        End Set
    End Property
    ''' <summary>
    ''' Remember the last sorted column and direction between header clicks so a repeated click can
    ''' toggle the order.
    ''' </summary>
    Dim CurrentSortField As String
    Dim CurrentSortDirection As String
    ''' <summary>
    ''' The header's Tag holds the DataView column name. Clicking a new column sorts ascending, and
    ''' clicking the same column flips ASC to DESC and back: with Tag "NameSearch", the first click
    ''' gives "NameSearch ASC", the second "NameSearch DESC" and the third "NameSearch ASC" again.
    ''' </summary>
    Private Sub GridViewColumnHeader_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)
        ' Retrieve the column that was clicked on 
        Dim column As GridViewColumnHeader = CType(e.OriginalSource, GridViewColumnHeader)
        ' Get the column name that was clicked on 
        Dim sortBy As String
        Dim sort As String = ""
        sortBy = column.Tag
        ' If we're already sorting on this column then reverse the sort direction 
        If sortBy = CurrentSortField And CurrentSortDirection = "ASC" Then
            sort = "DESC"
        Else
            sort = "ASC"
        End If

        CurrentSortDirection = sort
        CurrentSortField = sortBy
        DvwSearchFeed.Sort = sortBy + " " + sort
    End Sub
    Private _IsRowSelected As Boolean
    ''' <summary>
    ''' The getter ignores the stored field and always recomputes from the list's SelectedIndex, so
    ''' the setter has no lasting effect on what is read.
    ''' </summary>
    Public Property IsRowSelected() As Boolean
        Get
            If LstSearchFeed.SelectedIndex = -1 Then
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
    Private _SelectValue As Guid
    ''' <summary>
    ''' Reads the SearchFeedID of the selected row; when nothing is selected it returns whatever
    ''' Guid was last stored instead of clearing it.
    ''' </summary>
    Public Property SelectValue() As Guid
        Get
            Dim rv As DataRowView = LstSearchFeed.SelectedItem
            If Not rv Is Nothing Then
                _SelectValue = rv.Item("SearchFeedID")
            End If
            Return _SelectValue
        End Get
        Set(ByVal value As Guid)
            _SelectValue = value
        End Set
    End Property

    ''' <summary>
    ''' Returns the selected index (-1 for none), not row objects; assignments are ignored.
    ''' </summary>
    Public Property GetSelectedRows() As Object
        Get
            Return LstSearchFeed.SelectedIndex
        End Get
        Set(ByVal value As Object)
        End Set
    End Property

    ''' <summary>
    ''' Returns True only when the view has at least one row and row 0 was selected.
    ''' </summary>
    Public Function SelectFirstRow() As Boolean
        If DvwSearchFeed.Count > 0 Then
            SelectRow(0)
            Return True

        End If
        Return False
    End Function
    ''' <summary>
    ''' Setting the index and then scrolling to the resulting item keeps the chosen row visible in
    ''' long lists.
    ''' </summary>
    Public Sub SelectRow(ByVal Row As Integer)
        Me.LstSearchFeed.SelectedIndex = Row

        Dim rv As DataRowView = CType(LstSearchFeed.SelectedItem, DataRowView)
        LstSearchFeed.ScrollIntoView(rv)
    End Sub
    ''' <summary>
    ''' Handed to the detail dialog when a new record is created.
    ''' </summary>
    Public DefaulValues As New Hashtable
    ''' <summary>
    ''' OpenQueries fills CmbQueries before statusSearchButton reads its selected item, so this
    ''' order matters.
    ''' </summary>
    Public Sub New()

        ' Add any initialization after the InitializeComponent() call.
        InitializeComponent()
        OpenQueries()
        statusSearchButton()
    End Sub
    ''' <summary>
    ''' Passes the selected query's Editable flag to ColActionFields so the search button state
    ''' follows the chosen query.
    ''' </summary>
    Public Sub statusSearchButton()
        Dim q As QueryItem = CType(Me.CmbQueries.SelectedItem, QueryItem)
        Me.ColActionFields.statusSearchButton(q.Editable)

    End Sub
    Private _DvwSearchFeed As DataView

    ''' <summary>
    ''' Assigning a view also makes it the list's DataContext, which is how every rebind reaches the
    ''' screen.
    ''' </summary>
    Public Property DvwSearchFeed() As DataView
        Get
            Return _DvwSearchFeed
        End Get
        Set(ByVal value As DataView)
            _DvwSearchFeed = value

            LstSearchFeed.DataContext = Me._DvwSearchFeed
        End Set
    End Property

    Private _SearchFeed As Crm.ClsSearchFeed
    Public Property SearchFeed() As Crm.ClsSearchFeed
        Get
            Return _SearchFeed
        End Get
        Set(ByVal value As Crm.ClsSearchFeed)
            _SearchFeed = value

        End Set
    End Property

    ''' <summary>
    ''' Rebinds to the ClsSearchFeed's current DataView, so any RowFilter or Sort already set on
    ''' that view carries over.
    ''' </summary>
    Public Function BindData() As Boolean

        Me.DvwSearchFeed = SearchFeed.DvwSearchFeed

    End Function
    Private _FilerValue As Integer

    Private _Filter As String
    ''' <summary>
    ''' Stores the filter so that later refreshes, which reset the list and reassign RowFilter from
    ''' Filter, keep the same restriction.
    ''' </summary>
    Public Function BindDataFilter(ByVal Filter As String) As Boolean
        _Filter = Filter
        Me.SearchFeed.DvwSearchFeed.RowFilter = Filter
        Me.DvwSearchFeed = SearchFeed.DvwSearchFeed

    End Function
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


    Public Event AddNew(ByVal SearchFeedID As Guid)
    ''' <summary>
    ''' Opens the detail dialog in add mode on the shared ClsSearchFeed; the dialog reports a save
    ''' by setting Tag to "OK". Only then is the list refreshed, the last row of the view selected
    ''' and AddNew raised with the new record's ID.
    ''' </summary>
    Public Sub AddNewRecord()
        Dim scr As New ScrSearchFeedDetail
        scr.SearchFeed = Me.SearchFeed
        scr.DefaulValues = DefaulValues
        scr.StatusAddNew()
        scr.Owner = Window.GetWindow(Me)
        scr.ShowDialog()

        If scr.Tag = "OK" Then

            If ColActionFields.SQL <> "" Then
                searchSQl()
            Else
                Me.SearchFeed.ResetList()
                Me.SearchFeed.DvwSearchFeed.RowFilter = Me.Filter
                BindData()
            End If
            Me.SelectRow(Me.SearchFeed.DvwSearchFeed.Count - 1)

            RaiseEvent AddNew(scr.SearchFeedID)
        End If
    End Sub

    Public Event Click_AddNew()
    ''' <summary>
    ''' When True, the New, update and delete actions raise Click_AddNew, Click_Update or
    ''' Click_Delete for the host instead of opening dialogs here.
    ''' </summary>
    Public Redirect As Boolean
    Private Sub NewClick(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnNew.Click
        If Redirect = True Then
            RaiseEvent Click_AddNew()
        Else
            Me.AddNewRecord()
        End If
    End Sub
    ''' <summary>
    ''' Linear scan of the bound view; if no row has the given ID, the selection is left unchanged.
    ''' </summary>
    Public Sub SelectRowByID(ByVal SearchFeedID As Guid)

        Dim i As Integer
        For i = 0 To Me.DvwSearchFeed.Count - 1
            If CType(Me.DvwSearchFeed(i)("SearchFeedID"), Guid) = SearchFeedID Then
                Me.LstSearchFeed.SelectedItem = DvwSearchFeed(i)
                Exit For
            End If
        Next
    End Sub

    ''' <summary>
    ''' Row icons carry their record's Guid in Tag, and clicking an icon may not select its row, so
    ''' this moves the selection to the icon's row before an action uses SelectValue. Any exception
    ''' here is swallowed and the selection stays as it was.
    ''' </summary>
    Public Sub SelectRecordPicture(ByVal sender As Object)
        Dim img As Image
        Dim rv As DataRowView
        Try
            img = CType(sender, Image)
            rv = CType(Me.LstSearchFeed.SelectedItem, DataRowView)

            If rv Is Nothing Then


                SelectRowByID(CType(img.Tag, Guid))
                Exit Sub
            End If
            If Crm.ClsGuid.ToGuid(CType(rv("SearchFeedID"), Guid)) <> Crm.ClsGuid.ToGuid(CType(img.Tag, Guid)) Then

                SelectRowByID(CType(img.Tag, Guid))

            End If
        Catch

        End Try
    End Sub

    Public Sub UpdateRecordIcon(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)
        SelectRecordPicture(sender)
        UpdateRecord()
    End Sub

    ''' <summary>
    ''' With more than one selected row, a single confirmation covers all of them, and each ID is
    ''' fetched into a fresh ClsSearchFeed and deleted before one refresh. With zero or one selected
    ''' row, the clicked icon's row is selected and handled by DeleteRecord.
    ''' </summary>
    Public Sub DeleteRecordIcon(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)
        Dim lg As New List(Of Guid)
        Dim i As Integer
        Dim rv As DataRowView
        Dim scr As Crm.ClsSearchFeed
        For i = 0 To Me.LstSearchFeed.SelectedItems.Count - 1

            rv = CType(Me.LstSearchFeed.SelectedItems(i), DataRowView)

            If Not rv Is Nothing Then
                lg.Add(CType(rv("SearchFeedID"), Guid))
            End If

        Next
        If lg.Count > 1 Then
            If NorviTia.clsMessageBox.MessageBoxYesNo("Do you want to delete the selected records " & lg.Count.ToString, "Delete Multiple Records", Window.GetWindow(Me)) = True Then
                For i = 0 To lg.Count - 1
                    scr = New Crm.ClsSearchFeed
                    scr.Fetch(lg(i))
                    scr.Delete()
                Next

                If ColActionFields.SQL <> "" Then
                    searchSQl()
                Else
                    Me.SearchFeed.ResetList()
                    Me.SearchFeed.DvwSearchFeed.RowFilter = Me.Filter
                    BindData()
                End If
            End If
        Else
            SelectRecordPicture(sender)
            DeleteRecord()
        End If

    End Sub

    ''' <summary>
    ''' In built-in mode the index is captured before the dialog opens and reselected afterwards, so
    ''' reselection is by position rather than by ID and may land on a different record if the
    ''' refresh reorders rows.
    ''' </summary>
    Public Sub UpdateRecord()
        If Redirect = True Then
            Dim rv As DataRowView = CType(Me.LstSearchFeed.SelectedItem, DataRowView)
            RaiseEvent Click_Update(rv)
        Else
            If IsRowSelected = False Then
                MsgBox("Select first a Row", MsgBoxStyle.Information)
                Exit Sub
            End If
            Dim SelectedSearchFeedID As Integer = GetSelectedRows
            Dim SelectedGuid As Guid = SelectValue
            Dim scr As New ScrSearchFeedDetail
            scr.SearchFeed = Me.SearchFeed
            scr.StatusUpdate(SelectedGuid)
            scr.Owner = Window.GetWindow(Me)
            scr.ShowDialog()
            If scr.Tag = "OK" Then

                If ColActionFields.SQL <> "" Then
                    searchSQl()
                Else
                    Me.SearchFeed.ResetList()
                    Me.SearchFeed.DvwSearchFeed.RowFilter = Me.Filter
                    BindData()
                End If
            End If
            Me.SelectRow(SelectedSearchFeedID)
        End If
    End Sub
    ''' <summary>
    ''' The record is fetched first so its NameSearch can appear in the confirmation. If Delete
    ''' returns False, its ErrorMessage is shown and the list is not refreshed.
    ''' </summary>
    Public Sub DeleteRecord()
        If Redirect = True Then
            Dim rv As DataRowView = CType(Me.LstSearchFeed.SelectedItem, DataRowView)
            RaiseEvent Click_Delete(rv)
        Else


            Dim SelectedGuid As Guid = SelectValue
            SearchFeed.Fetch(SelectedGuid)

            If NorviTia.clsMessageBox.MessageBoxYesNo("Do you want to delete the current record " & SearchFeed.NameSearch & "?", "Albatross Rss", Window.GetWindow(Me)) = True Then
                Dim SelectedPos As Integer = LstSearchFeed.SelectedIndex
                If Not SearchFeed.Delete() Then
                    MsgBox(SearchFeed.ErrorMessage)
                    Exit Sub
                Else
                    SearchFeed.SaveAll()
                    ' A shared flag is raised after a successful delete and save.
                    Refresh.Refresh_SearchFeed = True
                End If
                If ColActionFields.SQL <> "" Then
                    searchSQl()
                Else
                    Me.SearchFeed.ResetList()
                    Me.SearchFeed.DvwSearchFeed.RowFilter = Me.Filter
                    BindData()
                End If
                ' Selects the row before the deleted one: a deleted position of 3 selects row 2,
                ' while positions 0 and 1 both select row 0.
                If Me.SearchFeed.DvwSearchFeed.Count > 0 Then
                    If SelectedPos - 1 > 0 Then
                        SelectRow(SelectedPos - 1)
                    Else
                        SelectRow(0)

                    End If
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Raises SelectionChanged even when the selection is cleared, in which case SelectValue
    ''' supplies the previously stored ID.
    ''' </summary>
    Private Sub LstSearchFeed_SelectionChanged(ByVal sender As Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles LstSearchFeed.SelectionChanged
        Dim SelectedSearchFeedID As Integer = GetSelectedRows
        Dim SelectedGuid As Guid = SelectValue
        RaiseEvent SelectionChanged(SelectedGuid)
    End Sub
    ''' <summary>
    ''' Leaves fixed margins around the list: setHeigtWidth(600, 800) gives a list 765 wide and 540
    ''' high.
    ''' </summary>
    Public Sub setHeigtWidth(ByVal height As Integer, ByVal width As Integer)
        LstSearchFeed.Width = width - 35
        LstSearchFeed.Height = height - 60
    End Sub
    Private _IdealWidth As Integer
    ''' <summary>
    ''' Sums the widths of the column headers, rounding each Double width into the Integer total;
    ''' the setter's value is never read back.
    ''' </summary>
    Public Property IdealWidth() As Integer
        Get
            Dim gr As GridView = CType(LstSearchFeed.View, GridView)
            Dim lg As Integer
            For Each C As GridViewColumn In gr.Columns
                Dim Head As GridViewColumnHeader = CType(C.Header, GridViewColumnHeader)
                lg += Head.Width
            Next
            Return lg
        End Get
        Set(ByVal value As Integer)
            _IdealWidth = value
        End Set
    End Property
    ''' <summary>
    ''' Adds about 13.9 per column plus one to the header total and raises small results to 350. For
    ''' example, 4 columns totalling 200 give 200 + 5 × 13.89 ≈ 269, which is below 300 and becomes
    ''' 350.
    ''' </summary>
    Public Function GetIdealWidth() As Integer
        Dim gr As GridView = CType(LstSearchFeed.View, GridView)
        Dim lg As Integer
        lg = IdealWidth + (gr.Columns.Count + 1) * (25 / 1.8)
        If lg < 300 Then
            lg = 350
        End If
        Return lg
    End Function
    Private Sub LstSearchFeed_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles LstSearchFeed.MouseDoubleClick
        UpdateRecord()
    End Sub
    Private Sub GridSearchFeed_SizeChanged(ByVal sender As System.Object, ByVal e As System.Windows.SizeChangedEventArgs) Handles Me.SizeChanged

    End Sub
    Public Sub DoitSql() Handles ColActionFields.SearchClick
        searchSQl()
    End Sub
    ''' <summary>
    ''' Binds the query result directly, so the stored Filter is not applied to query results.
    ''' </summary>
    Public Sub searchSQl()
        ' If the query fails, the error is reported and the current view stays bound.
        Try

            DvwSearchFeed = SearchFeed.GetListSearchFeed(ColActionFields.SQL)
        Catch ex As Exception
            NorviTia.clsMessageBox.MessageBoxOK(ex.Message, "Albatross Rss", Window.GetWindow(Me))
        End Try
    End Sub
    Private Sub BtnSearch_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnSearch.Click
        SearchInit()
        statusSearchButton()

    End Sub
    ''' <summary>
    ''' Set while CmbQueries is repopulated so its SelectionChanged handler ignores the intermediate
    ''' selections.
    ''' </summary>
    Dim IsLoadingQueries As Boolean
    ''' <summary>
    ''' Key under which this screen's saved queries are stored and looked up.
    ''' </summary>
    Dim NameSelection As Object = "SearchFeed Screen"
    Public Sub OpenQueries()
        IsLoadingQueries = True
        ClsQueryManiputation.OpenQueries(Me.CmbQueries, NameSelection)
        IsLoadingQueries = False
    End Sub
    ''' <summary>
    ''' Index 0 is treated as "no saved query": the criteria panel is cleared and the full filtered
    ''' list is restored. Any other index rebuilds the criteria screen, loads the saved criteria
    ''' into ColActionFields and runs their SQL.
    ''' </summary>
    Private Sub CmbQueries_SelectionChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles CmbQueries.SelectionChanged
        If Me.IsLoaded = False Or IsLoadingQueries = True Then Exit Sub
        statusSearchButton()
        If Me.CmbQueries.SelectedIndex = 0 Then
            Me.GrdSelection.Children.Clear()
            Me.SearchFeed.ResetList()
            Me.SearchFeed.DvwSearchFeed.RowFilter = Me.Filter
            BindData()
        Else
            SearchInit()
            Dim QueryItem As QueryItem = CType(Me.CmbQueries.SelectedItem, QueryItem)
            ClsQueryManiputation.Open(QueryItem.Name, NameSelection, ColActionFields)
            searchSQl()
        End If

    End Sub
    ''' <summary>
    ''' Clears all criteria and returns to the unfiltered list. Setting index 0 can itself raise
    ''' CmbQueries_SelectionChanged, which performs the same reset.
    ''' </summary>
    Private Sub SaveQuery() Handles ColActionFields.HideClick
        Me.ColActionFields.ClearAll()
        Me.CmbQueries.SelectedIndex = 0
        Me.GrdSelection.Children.Clear()
        Me.SearchFeed.ResetList()
        Me.SearchFeed.DvwSearchFeed.RowFilter = Me.Filter
        BindData()
    End Sub
    ''' <summary>
    ''' Defines the four string fields the user may search on, where Name is the field key and
    ''' Caption the label shown. AddCriteria and BuildScreen are called only after AllFields is
    ''' assigned, and the criteria controls are rendered into GrdSelection.
    ''' </summary>
    Public Sub SearchInit()
        ColActionFields.AllFields.ClearAll()
        Me.ColActionFields.ClearAll()
        Dim Cf As New CommonLib.ClsFieldsSearchCollection
        Dim oFieldValue As CommonLib.ClsFieldsSearch

        oFieldValue = New CommonLib.ClsFieldsSearch
        oFieldValue.Name = "NameSearch"
        oFieldValue.Caption = "Name"
        oFieldValue.TypeField = CommonLib.ETypeField.String_
        Cf.Add(oFieldValue)

        oFieldValue = New CommonLib.ClsFieldsSearch
        oFieldValue.Name = "UrlSearch"
        oFieldValue.Caption = "Url"
        oFieldValue.TypeField = CommonLib.ETypeField.String_
        Cf.Add(oFieldValue)

        oFieldValue = New CommonLib.ClsFieldsSearch
        oFieldValue.Name = "UrlSearchNext"
        oFieldValue.Caption = "Search Next"
        oFieldValue.TypeField = CommonLib.ETypeField.String_
        Cf.Add(oFieldValue)

        oFieldValue = New CommonLib.ClsFieldsSearch
        oFieldValue.Name = "Website"
        oFieldValue.Caption = "Website"
        oFieldValue.TypeField = CommonLib.ETypeField.String_

        Cf.Add(oFieldValue)

        ColActionFields.AllFields = Cf
        ColActionFields.AddCriteria()

        ColActionFields.BuildScreen(Me.GrdSelection)
    End Sub
    ''' <summary>
    ''' Declared WithEvents so its SearchClick, HideClick, ViewSaveClick, ViewSaveAsClick and
    ''' ViewDeleteClick events reach the handlers in this class.
    ''' </summary>
    Private WithEvents ColActionFields As New CommonLib.ClsFieldsSearchActionCollection

    ''' <summary>
    ''' Overwrites the query currently selected in CmbQueries with the present criteria.
    ''' </summary>
    Private Sub BtnQrySave_Click() Handles ColActionFields.ViewSaveClick
        Dim QueryItem As QueryItem = CType(Me.CmbQueries.SelectedItem, QueryItem)
        ClsQueryManiputation.save(QueryItem.Name, NameSelection, ColActionFields)
    End Sub
    Private Sub BtnQrySaveAs_Click() Handles ColActionFields.ViewSaveAsClick
        ' An empty name, as from Cancel, saves nothing; otherwise the combo is reloaded so the new
        ' query appears.
        Dim NewQueryName As String = InputBox("Name for Query", "Save")
        If NewQueryName <> "" Then
            ClsQueryManiputation.save(NewQueryName, NameSelection, ColActionFields)
            OpenQueries()
        End If
    End Sub
    ''' <summary>
    ''' Removes the selected saved query, clears the criteria panel and reloads the list of queries.
    ''' </summary>
    Private Sub BtnQryDelete_Click() Handles ColActionFields.ViewDeleteClick
        Dim QueryItem As QueryItem = CType(Me.CmbQueries.SelectedItem, QueryItem)
        ClsQueryManiputation.DeleteQuery(QueryItem, NameSelection)
        Me.GrdSelection.Children.Clear()
        OpenQueries()
    End Sub
    ''' <summary>
    ''' Exports only the single record given by SelectValue, even when several rows are selected;
    ''' the Finally block restores the cursor even if the export throws.
    ''' </summary>
    Private Sub BtnExport_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnExport.Click

        If IsRowSelected = False Then
            MsgBox("Select first a Row", MsgBoxStyle.Information)
            Exit Sub
        End If
        Dim SelectedGuid As Guid = SelectValue
        Dim exp As New Crm.ExportBuisiness
        Mouse.OverrideCursor = Cursors.Wait
        Try
            exp.ExportSearchFeed(SelectedGuid, True)
        Finally
            Mouse.OverrideCursor = Nothing
        End Try

    End Sub
    ''' <summary>
    ''' Asks for a target connection, where an empty result means the user cancelled. All selected
    ''' rows are then exported from the current database to that target.
    ''' </summary>
    Private Sub BtnExportDatabase_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnExportDatabase.Click

        If IsRowSelected = False Then
            MsgBox("Select first a Row", MsgBoxStyle.Information)
            Exit Sub
        End If

        Dim i As Integer
        Dim rv As DataRowView
        Dim st As String
        Dim lg As New List(Of Guid)
        st = Connection.SelectConnection()
        If st <> "" Then

            Mouse.OverrideCursor = Cursors.Wait
            For i = 0 To Me.LstSearchFeed.SelectedItems.Count - 1

                rv = CType(Me.LstSearchFeed.SelectedItems(i), DataRowView)

                If Not rv Is Nothing Then
                    lg.Add(CType(rv("SearchFeedID"), Guid))
                End If

            Next

            Dim exp As New Crm.ExportBuisinessDataBase
            Try
                exp.ExportSearchFeed(lg, Crm.ClsGlobal.ToConnectionstring(options.Database), st)
            Finally
                Mouse.OverrideCursor = Nothing
            End Try
        End If
    End Sub
    ''' <summary>
    ''' Collapsed removes the New button from layout entirely rather than leaving an empty gap.
    ''' </summary>
    Public Sub HideButton()
        Me.BtnNew.Visibility = Visibility.Collapsed

    End Sub
    ' Events
    Public Event Click_Delete(ByVal RvSelected As System.Data.DataRowView)
    ''' <summary>
    ''' Raised only when Redirect is True, carrying the selected row view, which is Nothing when no
    ''' row is selected.
    ''' </summary>
    Public Event Click_Update(ByVal RvSelected As System.Data.DataRowView)
End Class
