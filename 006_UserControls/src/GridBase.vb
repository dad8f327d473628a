Imports System.Windows.Input
Imports System.Windows.Documents

''' <summary>
''' What the maintenance grids of one table share (GridBrowsers, GridConnections, GridFavorites,
''' GridMap, GridSearchRobots, GridPsWds, GridGroups): the list, the search panel with its saved
''' queries, New and Edit through the table's detail window, Delete, sorting by a column header and
''' the links that raise NavigateClick. A grid hands its controls over in InitGrid and its table
''' through the MustOverride members.
''' </summary>
Public MustInherit Class GridBase
    Inherits UserControl

    Public Event NavigateClick(ByVal url As String, ByVal name As String, ByVal uniqueIdentifier As String, ByVal Parent As String, ByVal confirmation As Boolean)

    ''' <summary>
    ''' Values a new record starts with; handed to the detail window, which may add to it.
    ''' </summary>
    Public DefaulValues As New Hashtable
    Public Property UniqueIdentifier As String = ""
    Public Property ConnectionString As String = ""

    Private _Filter As String = ""
    ''' <summary>
    ''' RowFilter kept by BindDataFilter and applied again on every reload and search.
    ''' </summary>
    Public Property Filter() As String
        Get
            Return _Filter
        End Get
        Set(ByVal value As String)
            _Filter = value
        End Set
    End Property

    Private LstItems As ListView
    Private CmbQueries As ComboBox
    Private GrdSelection As Grid
    Private WithEvents ColActionFields As New CommonLib.ClsFieldsSearchActionCollection
    Private CurrentSortField As String
    Private CurrentSortDirection As String
    Private IsLoadingQueries As Boolean

#Region "The table of the grid"
    ''' <summary>The key under which the saved queries of this grid are kept.</summary>
    Protected MustOverride ReadOnly Property NameSelection As String
    ''' <summary>The key column of the list.</summary>
    Protected MustOverride ReadOnly Property KeyField As String
    ''' <summary>The column named in the delete question; the list is sorted on it.</summary>
    Protected MustOverride ReadOnly Property NameField As String
    ''' <summary>Makes the grid's Crm object on ConnectionString.</summary>
    Protected MustOverride Sub CreateTable()
    ''' <summary>The rows of the table that meet Criteria (raw SQL after WHERE, "" for all).</summary>
    Protected MustOverride Function GetList(ByVal Criteria As String) As DataView
    ''' <summary>Opens the detail window for a new record; its key, or Guid.Empty when nothing was saved.</summary>
    Protected MustOverride Function ShowAddNew() As Guid
    ''' <summary>Opens the detail window on the record ID; True when it was saved.</summary>
    Protected MustOverride Function ShowUpdate(ByVal ID As Guid) As Boolean
    ''' <summary>Deletes the record ID; False (after telling the user) when that failed.</summary>
    Protected MustOverride Function DeleteItem(ByVal ID As Guid) As Boolean
    ''' <summary>The fields the search panel offers.</summary>
    Protected MustOverride Function SearchFields() As CommonLib.ClsFieldsSearchCollection

    ''' <summary>Tells the other screens that the table changed (a Refresh flag).</summary>
    Protected Overridable Sub Changed()
    End Sub
#End Region

    ''' <summary>
    ''' Called by each grid after InitializeComponent with its own controls.
    ''' </summary>
    Protected Sub InitGrid(ByVal Lst As ListView, ByVal Cmb As ComboBox, ByVal GrdSel As Grid, ByVal BtnNew As Button, ByVal BtnSearch As Button)
        LstItems = Lst
        CmbQueries = Cmb
        GrdSelection = GrdSel
        AddHandler LstItems.MouseDoubleClick, AddressOf LstItems_MouseDoubleClick
        AddHandler CmbQueries.SelectionChanged, AddressOf CmbQueries_SelectionChanged
        AddHandler BtnNew.Click, AddressOf NewClick
        AddHandler BtnSearch.Click, AddressOf BtnSearch_Click
        OpenQueries()
        statusSearchButton()
    End Sub

    Public Sub initCtrl()
        CreateTable()
        BindData()
        SelectFirstRow()
    End Sub

    Private _DvwItems As DataView
    Public Property DvwItems() As DataView
        Get
            Return _DvwItems
        End Get
        Set(ByVal value As DataView)
            _DvwItems = value
            LstItems.DataContext = _DvwItems
        End Set
    End Property

    Public Function BindData() As Boolean
        Dim Dvw As DataView = GetList("")
        CurrentSortField = NameField
        Dvw.RowFilter = Filter
        Dvw.Sort = NameField
        DvwItems = Dvw
        Return True
    End Function

    Public Function BindDataFilter(ByVal Filter As String) As Boolean
        _Filter = Filter
        Return BindData()
    End Function

    ''' <summary>
    ''' After a change: the search again while one is active, else the whole list.
    ''' </summary>
    Private Sub Reload()
        If ColActionFields.SQL <> "" Then
            searchSQl()
        Else
            BindData()
        End If
    End Sub

#Region "Selection"
    Public ReadOnly Property IsRowSelected() As Boolean
        Get
            Return LstItems.SelectedIndex <> -1
        End Get
    End Property

    ''' <summary>The key of the selected row, Guid.Empty when none is selected.</summary>
    Public ReadOnly Property SelectValue() As Guid
        Get
            Dim rv As DataRowView = CType(LstItems.SelectedItem, DataRowView)
            If rv Is Nothing Then Return Guid.Empty
            Return CType(rv(KeyField), Guid)
        End Get
    End Property

    Public Function SelectFirstRow() As Boolean
        If DvwItems.Count > 0 Then
            SelectRow(0)
            Return True
        End If
        Return False
    End Function

    Public Sub SelectRow(ByVal Row As Integer)
        If Row < 0 Or Row >= DvwItems.Count Then Exit Sub
        LstItems.SelectedIndex = Row
        LstItems.ScrollIntoView(LstItems.SelectedItem)
    End Sub

    Public Sub SelectRowByID(ByVal ID As Guid)
        For i As Integer = 0 To DvwItems.Count - 1
            If CType(DvwItems(i)(KeyField), Guid) = ID Then
                LstItems.SelectedItem = DvwItems(i)
                Exit For
            End If
        Next
    End Sub

    ''' <summary>
    ''' Clicking an icon does not select its row by itself: selects the row of the icon's Tag (the
    ''' row's key) so that Edit and Delete act on the clicked record.
    ''' </summary>
    Private Sub SelectRecordPicture(ByVal sender As Object)
        Dim Icon As FrameworkElement = CType(sender, FrameworkElement)
        If SelectValue <> CType(Icon.Tag, Guid) Then SelectRowByID(CType(Icon.Tag, Guid))
    End Sub

    Protected Sub GridViewColumnHeader_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)
        Dim Header As GridViewColumnHeader = CType(e.OriginalSource, GridViewColumnHeader)
        Dim Field As String = CType(Header.Tag, String)
        ' A repeat click on the same header flips ASC to DESC; any other click sorts ASC.
        If Field = CurrentSortField And CurrentSortDirection = "ASC" Then
            CurrentSortDirection = "DESC"
        Else
            CurrentSortDirection = "ASC"
        End If
        CurrentSortField = Field
        DvwItems.Sort = Field & " " & CurrentSortDirection
    End Sub

    ''' <summary>A link in the list (its Tag holds the address) opens in a tab of this grid's own.</summary>
    Protected Sub Link_Url(ByVal sender As Object, ByVal e As RoutedEventArgs)
        Dim Link As Hyperlink = CType(sender, Hyperlink)
        RaiseEvent NavigateClick(CType(Link.Tag, String), "", "", UniqueIdentifier, False)
    End Sub
#End Region

#Region "New, Edit, Delete"
    ''' <summary>
    ''' For the tables with groups: a new record goes to the default group unless the caller gave one.
    ''' </summary>
    Protected Sub DefaultGroup()
        If Not DefaulValues.ContainsKey("GroupID") Then
            Dim Groups As New Crm.ClsGroups
            DefaulValues.Add("GroupID", Groups.GetDefaultID)
        End If
    End Sub

    Public Sub AddNewRecord()
        Dim ID As Guid = ShowAddNew()
        If ID <> Guid.Empty Then
            Changed()
            Reload()
            SelectRowByID(ID)
        End If
    End Sub

    Private Sub NewClick(ByVal sender As Object, ByVal e As RoutedEventArgs)
        AddNewRecord()
    End Sub

    Public Sub UpdateRecord()
        If Not IsRowSelected Then
            MsgBox("Select first a Row", MsgBoxStyle.Information)
            Exit Sub
        End If
        Dim ID As Guid = SelectValue
        If ShowUpdate(ID) Then
            Changed()
            Reload()
            SelectRowByID(ID)
        End If
    End Sub

    Public Sub DeleteRecord()
        If Not IsRowSelected Then Exit Sub
        Dim rv As DataRowView = CType(LstItems.SelectedItem, DataRowView)
        Dim PrevRow As Integer = LstItems.SelectedIndex
        If NorviTia.clsMessageBox.MessageBoxYesNo("Do you want to delete the current record " & rv(NameField).ToString & "?", "Delete", Window.GetWindow(Me)) Then
            If DeleteItem(SelectValue) Then
                Changed()
                Reload()
                ' Selects the row above the deleted one, or the first row.
                If PrevRow - 1 > 0 Then
                    SelectRow(PrevRow - 1)
                Else
                    SelectRow(0)
                End If
            End If
        End If
    End Sub

    Protected Sub UpdateRecordIcon(ByVal sender As Object, ByVal e As MouseButtonEventArgs)
        SelectRecordPicture(sender)
        UpdateRecord()
    End Sub

    ''' <summary>
    ''' With more than one row selected, asks once and deletes them all; otherwise deletes the row
    ''' of the clicked icon.
    ''' </summary>
    Protected Sub DeleteRecordIcon(ByVal sender As Object, ByVal e As MouseButtonEventArgs)
        Dim lstID As New List(Of Guid)
        For Each rv As DataRowView In LstItems.SelectedItems
            lstID.Add(CType(rv(KeyField), Guid))
        Next
        If lstID.Count > 1 Then
            If NorviTia.clsMessageBox.MessageBoxYesNo("Do you want to delete the selected records " & lstID.Count.ToString, "Delete Multiple Records", Window.GetWindow(Me)) Then
                For Each ID As Guid In lstID
                    DeleteItem(ID)
                Next
                Changed()
                Reload()
            End If
        Else
            SelectRecordPicture(sender)
            DeleteRecord()
        End If
    End Sub

    Private Sub LstItems_MouseDoubleClick(ByVal sender As Object, ByVal e As MouseButtonEventArgs)
        UpdateRecord()
    End Sub
#End Region

#Region "Query Manage"
    Public Sub statusSearchButton()
        Dim rv As QueryItem = CType(CmbQueries.SelectedItem, QueryItem)
        ColActionFields.statusSearchButton(rv.Editable)
    End Sub

    Private Sub DoitSql() Handles ColActionFields.SearchClick
        searchSQl()
    End Sub

    Public Sub searchSQl()
        Try
            ' Any error is reported and keeps the previous rows.
            Dim Dvw As DataView = GetList(ColActionFields.SQL)
            Dvw.RowFilter = Filter
            Dvw.Sort = NameField
            DvwItems = Dvw
        Catch ex As Exception
            NorviTia.clsMessageBox.MessageBoxOK(ex.Message, "Albatross Rss", Window.GetWindow(Me))
        End Try
    End Sub

    Private Sub BtnSearch_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)
        SearchInit()
        statusSearchButton()
    End Sub

    Public Sub OpenQueries()
        IsLoadingQueries = True
        ClsQueryManiputation.OpenQueries(CmbQueries, NameSelection)
        IsLoadingQueries = False
    End Sub

    Private Sub CmbQueries_SelectionChanged(ByVal sender As Object, ByVal e As SelectionChangedEventArgs)
        If Not Me.IsLoaded Or IsLoadingQueries Then Exit Sub
        statusSearchButton()
        ' Entry 0 is no query: the criteria go and the whole list comes back.
        If CmbQueries.SelectedIndex = 0 Then
            GrdSelection.Children.Clear()
            ColActionFields.ClearAll()
            BindData()
            Exit Sub
        End If
        SearchInit()
        Dim q As QueryItem = CType(CmbQueries.SelectedItem, QueryItem)
        ClsQueryManiputation.Open(q.Name, NameSelection, ColActionFields)
        searchSQl()
    End Sub

    Private Sub HideQuery() Handles ColActionFields.HideClick
        ColActionFields.ClearAll()
        CmbQueries.SelectedIndex = 0
        GrdSelection.Children.Clear()
        BindData()
    End Sub

    Public Sub SearchInit()
        ColActionFields.AllFields.ClearAll()
        ColActionFields.ClearAll()
        ColActionFields.AllFields = SearchFields()
        ColActionFields.AddCriteria()
        ColActionFields.BuildScreen(GrdSelection)
    End Sub

    ''' <summary>The choices of a group field of the search panel.</summary>
    Protected Function GroupValues() As ArrayList
        Dim LstValues As New ArrayList
        Dim Groups As New Crm.ClsGroups
        For i As Integer = 0 To Groups.DvwGroups.Count - 1
            If Not IsDBNull(Groups.DvwGroups(i)("GroupName")) Then
                LstValues.Add(New CommonLib.ClsTextID With {.text = CType(Groups.DvwGroups(i)("GroupName"), String), .ID = Groups.DvwGroups(i)("GroupID").ToString})
            End If
        Next
        Return LstValues
    End Function

    ''' <summary>Adds a field to the search panel's list.</summary>
    Protected Sub AddField(ByVal Fields As CommonLib.ClsFieldsSearchCollection, ByVal Name As String, ByVal Caption As String, ByVal TypeField As CommonLib.ETypeField, Optional ByVal CmbValueList As ArrayList = Nothing)
        Fields.Add(New CommonLib.ClsFieldsSearch With {.Name = Name, .Caption = Caption, .TypeField = TypeField, .CmbValueList = CmbValueList})
    End Sub

    Private Sub BtnQrySave_Click() Handles ColActionFields.ViewSaveClick
        Dim q As QueryItem = CType(CmbQueries.SelectedItem, QueryItem)
        ClsQueryManiputation.save(q.Name, NameSelection, ColActionFields)
    End Sub

    Private Sub BtnQrySaveAs_Click() Handles ColActionFields.ViewSaveAsClick
        Dim s As String = InputBox("Name for Query", "Save", "")
        If s <> "" Then
            ClsQueryManiputation.save(s, NameSelection, ColActionFields)
            OpenQueries()
        End If
    End Sub

    Private Sub BtnQryDelete_Click() Handles ColActionFields.ViewDeleteClick
        Dim q As QueryItem = CType(CmbQueries.SelectedItem, QueryItem)
        ClsQueryManiputation.DeleteQuery(q, NameSelection)
        GrdSelection.Children.Clear()
        OpenQueries()
    End Sub
#End Region

End Class
