' Shows RSS feed root records from a DataView in a list and handles sorting, reordering, adding,
' editing and deleting them, plus saved-query search, export to another database, XML feed
' generation, import of a downloaded feed and building a channel feed from a group. The
' ClsRssFeedRoot held in RssFeedRoot supplies the view. After each change the list is refreshed in
' one of two ways: if ColActionFields holds search SQL, the search is run again; otherwise it
' calls ResetList, reapplies Filter and calls BindData. ConnectionString must be set before
' initCtrl, because initCtrl copies it into the data object it creates. When Redirect is True,
' add, update and single deletes raise events for the host instead of opening dialogs.
Imports Crm
Imports NorviTia
Imports System.Windows.Input
Imports CommonLib
Imports System.Windows
Imports System.Windows.Controls
Imports System.Net

Partial Public Class GridRssFeedRoot

    ''' <summary>
    ''' Raised whenever the list selection changes, with SelectValue. When nothing is selected, that
    ''' is the last cached ID, not zero.
    ''' </summary>
    Public Event SelectionChanged(ByVal RssFeedRootID As Long)
    Public Event NavigateClick(ByVal url As String, ByVal name As String, ByVal uniqueIdentifier As String, ByVal Parent As String, ByVal confirmation As Boolean)
    ''' <summary>
    ''' Click_AddNew, Click_Delete and Click_Update are raised only when Redirect is True. The
    ''' delete and update events carry the selected row, which is Nothing if no row is selected.
    ''' </summary>
    Public Event Click_AddNew()
    Public Event Click_Delete(ByVal RvSelected As DataRowView)
    Public Event Click_Update(ByVal RvSelected As DataRowView)

    ''' <summary>
    ''' When True, the New button, UpdateRecord and DeleteRecord hand the action to the host through
    ''' events. The multi-row delete in DeleteRecordIcon does not check this flag.
    ''' </summary>
    Public Redirect As Boolean

    ''' <summary>
    ''' Raised after a dialog add is confirmed, with the ID reported by the detail screen.
    ''' </summary>
    Public Event AddNew(ByVal RssFeedRootID As Long)
    ''' <summary>
    ''' Holds the last header sort so that a second click on the same column flips the direction.
    ''' BindData sets the field back to Sequence but leaves the direction as it was.
    ''' </summary>
    Private CurrentSortField As String
    Private CurrentSortDirection As String

    ''' <summary>
    ''' Handed to the detail screen as default values for new records.
    ''' </summary>
    Public DefaulValues As New Hashtable
    ''' <summary>
    ''' Key under which ClsQueryManiputation stores and loads the saved queries of this screen.
    ''' </summary>
    Private NameSelection = "RssFeedRoot Screen"
    ''' <summary>
    ''' True while the query combo is being refilled, so that CmbQueries_SelectionChanged ignores
    ''' the selection changes this causes.
    ''' </summary>
    Private IsLoadingQueries As Boolean


    ''' <summary>
    ''' Creates a fresh data object, binds the list sorted by Sequence and selects the first row if
    ''' there is one. Any data object assigned earlier is replaced.
    ''' </summary>
    Public Sub initCtrl()
        Dim a As New ClsRssFeedRoot
        RssFeedRoot = a
        a.ConnectionStringDatabase = ConnectionString

        BindData()

        SelectFirstRow()
    End Sub

    Private _ConnectionString As String
    Public Property ConnectionString As String
        Get
            Return _ConnectionString
        End Get
        Set(value As String)
            _ConnectionString = value
        End Set
    End Property

    ''' <summary>
    ''' Stores the connection string only; initCtrl must still be called to load any data.
    ''' </summary>
    Public Sub New(ConnectionString As String)
        ' New() builds the control and loads the saved queries.
        Me.New()
        _ConnectionString = ConnectionString


    End Sub
    Private _UniqueIdentifier As String = ""
    Property UniqueIdentifier As String

        Get
            Return _UniqueIdentifier
        End Get
        Set(value As String)
            _UniqueIdentifier = value
        End Set
    End Property

    ''' <summary>
    ''' Each column header's Tag holds the DataView column name used for sorting. Up and down are
    ''' disabled because CommandUp and CommandDown swap Sequence values with the neighbour in view
    ''' order, and under another sort that neighbour is not the next one by Sequence.
    ''' </summary>
    Private Sub GridViewColumnHeader_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)
        Dim headerClicked As GridViewColumnHeader = e.OriginalSource
        Dim field As String
        Dim direction As String = ""
        field = headerClicked.Tag
        ' Example: after BindData the field is "Sequence". Clicking "title" gives ASC, clicking it
        ' again gives DESC, and a third click gives ASC again. Clicking a different column always
        ' starts at ASC.
        If field = CurrentSortField And CurrentSortDirection = "ASC" Then
            direction = "DESC"
        Else
            direction = "ASC"
        End If

        CurrentSortDirection = direction
        CurrentSortField = field
        DvwRssFeedRoot.Sort = field & " " & direction
        BtnUp.IsEnabled = False
        BtnDown.IsEnabled = False

        BtnDown.Opacity = 0.5
        BtnUp.Opacity = 0.5
    End Sub

    Private _IsRowSelected As Boolean
    ''' <summary>
    ''' The getter recomputes the value from SelectedIndex on every read, so a value stored through
    ''' the setter is overwritten at the next read.
    ''' </summary>
    Public Property IsRowSelected As Boolean
        Get
            If LstRssFeedRoot.SelectedIndex = -1 Then
                _IsRowSelected = False
            Else
                _IsRowSelected = True
            End If
            Return _IsRowSelected
        End Get
        Set(value As Boolean)
            _IsRowSelected = value
        End Set
    End Property


    Private _SelectValue As Long
    ''' <summary>
    ''' Reads RssFeedRootID from the selected row. With no selection it returns the previously
    ''' cached or assigned value.
    ''' </summary>
    Public Property SelectValue As Long

        Get
            Dim rv As DataRowView
            rv = LstRssFeedRoot.SelectedItem
            If Not rv Is Nothing Then
                _SelectValue = rv("RssFeedRootID")
            End If

            Return _SelectValue
        End Get
        Set(ByVal Value As Long)
            _SelectValue = Value

        End Set
    End Property

    ''' <summary>
    ''' Returns SelectedIndex boxed as Object, which is -1 with no selection. The setter discards
    ''' the value.
    ''' </summary>
    Public Property GetSelectedRows() As Object
        Get
            Return LstRssFeedRoot.SelectedIndex
        End Get
        Set(ByVal Value As Object)
        End Set
    End Property

    ''' <summary>
    ''' Returns False and leaves the selection alone when the bound view is empty.
    ''' </summary>
    Public Function SelectFirstRow() As Boolean
        If DvwRssFeedRoot.Count > 0 Then
            SelectRow(0)
            Return True
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Selects by position in the bound view and scrolls that row into sight.
    ''' </summary>
    Public Sub SelectRow(ByVal Row As Integer)
        LstRssFeedRoot.SelectedIndex = Row
        Dim _rv As DataRowView

        _rv = LstRssFeedRoot.SelectedItem
        LstRssFeedRoot.ScrollIntoView(_rv)


    End Sub

    ''' <summary>
    ''' OpenQueries must run before statusSearchButton, because statusSearchButton reads the combo's
    ''' selected query.
    ''' </summary>
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()
        OpenQueries()

        statusSearchButton()

        ' Add any initialization after the InitializeComponent() call.
        statusButton()
    End Sub

    ''' <summary>
    ''' Passes the Editable flag of the selected saved query to the search panel. It relies on the
    ''' combo having a selected item.
    ''' </summary>
    Sub statusSearchButton()
        Dim st As QueryItem
        st = CmbQueries.SelectedItem
        ColActionFields.statusSearchButton(st.Editable)
    End Sub

    Private _DvwRssFeedRoot As DataView
    ''' <summary>
    ''' Setting the view also sets it as the list's DataContext, so assigning a new view rebinds the
    ''' list.
    ''' </summary>
    Public Property DvwRssFeedRoot() As DataView
        Get
            Return _DvwRssFeedRoot
        End Get
        Set(ByVal Value As DataView)
            _DvwRssFeedRoot = Value
            LstRssFeedRoot.DataContext = _DvwRssFeedRoot
        End Set
    End Property

    Private _RssFeedRoot As ClsRssFeedRoot
    Public Property RssFeedRoot() As ClsRssFeedRoot
        Get
            Return _RssFeedRoot

        End Get
        Set(ByVal Value As ClsRssFeedRoot)
            _RssFeedRoot = Value

        End Set
    End Property

    ''' <summary>
    ''' Always sorts the data object's view by Sequence so the list shows the stored order. It also
    ''' re-enables the up/down buttons that a header sort disabled.
    ''' </summary>
    Public Function BindData() As Boolean
        CurrentSortField = "Sequence"
        RssFeedRoot.DvwRssFeedRoot.Sort = "Sequence"
        DvwRssFeedRoot = RssFeedRoot.DvwRssFeedRoot
        BtnUp.IsEnabled = True
        BtnDown.IsEnabled = True



    End Function

    Private _FilerValue As Integer
    ''' <summary>
    ''' Stores the filter in _Filter, so every later non-search refresh reapplies it. Unlike
    ''' BindData, it does not re-enable up/down or reset CurrentSortField.
    ''' </summary>
    Public Function BindDataFilter(ByVal Filter As String) As Boolean
        _Filter = Filter
        RssFeedRoot.DvwRssFeedRoot.RowFilter = Filter
        RssFeedRoot.DvwRssFeedRoot.Sort = "Sequence"
        DvwRssFeedRoot = RssFeedRoot.DvwRssFeedRoot

    End Function


    ''' <summary>
    ''' The detail screen sets its Tag to "OK" when the record was saved. Only then is the list
    ''' refreshed, the row at the last index of the data object's view selected and AddNew raised.
    ''' </summary>
    Public Sub AddNewRecord()
        Dim ScrUserDetail As New ScrRssFeedRootDetail()

        ScrUserDetail.RssFeedRoot = RssFeedRoot
        ScrUserDetail.DefaulValues = DefaulValues
        ScrUserDetail.StatusAddNew()
        ScrUserDetail.Owner = Window.GetWindow(Me)

        ScrUserDetail.ShowDialog()
        If ScrUserDetail.Tag = "OK" Then
            If ColActionFields.SQL <> "" Then
                searchSQl()
            Else

                RssFeedRoot.ResetList()
                RssFeedRoot.DvwRssFeedRoot.RowFilter = Filter
                BindData()
            End If
            ' In the non-search refresh the view is sorted by Sequence, so the last index is the
            ' row with the highest Sequence.
            SelectRow(RssFeedRoot.DvwRssFeedRoot.Count - 1)
            RaiseEvent AddNew(ScrUserDetail.RssFeedRootID)

        End If

    End Sub

    Private Sub NewClick(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles BtnNew.Click
        If Redirect Then
            RaiseEvent Click_AddNew()
        Else
            AddNewRecord()
        End If

    End Sub

    ''' <summary>
    ''' Linear scan of the bound view. If no row has the ID, the selection is left unchanged.
    ''' </summary>
    Public Sub SelectRowByID(ByVal RssFeedRootID As Long)
        Dim i As Integer
        For i = 0 To DvwRssFeedRoot.Count - 1
            If DvwRssFeedRoot(i)("RssFeedRootID") = RssFeedRootID Then
                LstRssFeedRoot.SelectedItem = DvwRssFeedRoot(i)
                Exit For
            End If
        Next
    End Sub
    ''' <summary>
    ''' The sender is a row icon whose Tag holds that row's RssFeedRootID. Selecting the row first
    ''' makes the following update or delete act on the row whose icon was clicked. Any exception,
    ''' such as a non-numeric Tag, is swallowed and the selection stays as it was.
    ''' </summary>
    Public Sub SelectRecordPicture(ByVal sender As Object)

        Try
            Dim i As Image = sender
            Dim Rv As DataRowView
            Rv = LstRssFeedRoot.SelectedItem
            If Rv Is Nothing Then
                SelectRowByID(CInt(i.Tag))
            Else
                If CInt(Rv("RssFeedRootID")) <> CInt(i.Tag) Then
                    SelectRowByID(CInt(i.Tag))
                End If
            End If


        Catch
        End Try

    End Sub
    Public Sub UpdateRecordIcon(ByVal sender As Object, ByVal e As MouseButtonEventArgs)

        SelectRecordPicture(sender)
        UpdateRecord()

    End Sub

    ''' <summary>
    ''' Gathers the IDs of every selected row. More than one row gets a single confirmation, after
    ''' which each row is fetched and deleted through its own ClsRssFeedRoot. Zero or one row goes
    ''' through DeleteRecord and its own confirmation.
    ''' </summary>
    Public Sub DeleteRecordIcon(ByVal sender As Object, ByVal e As MouseButtonEventArgs)
        Dim ListID As New List(Of Long)
        Dim Rv As DataRowView
        For i = 0 To LstRssFeedRoot.SelectedItems.Count - 1
            Rv = LstRssFeedRoot.SelectedItems.Item(i)
            If Not Rv Is Nothing Then
                ListID.Add(Rv("RssFeedRootID"))
            End If
        Next
        If ListID.Count > 1 Then

            ' Example: with three rows selected, the prompt ends with "records 3".
            If clsMessageBox.MessageBoxYesNo("Do you want to delete the selected records " & ListID.Count.ToString, "Delete Multiple Records", Window.GetWindow(Me)) Then

                For kk = 0 To ListID.Count - 1
                    Dim rs As New ClsRssFeedRoot
                    rs.Fetch(ListID.Item(kk))
                    rs.Delete()
                Next

            Else
                ' Answering No leaves the records and the list untouched.
                Exit Sub

            End If

            If ColActionFields.SQL <> "" Then
                searchSQl()
            Else
                RssFeedRoot.ResetList()
                RssFeedRoot.DvwRssFeedRoot.RowFilter = Filter
                BindData()

            End If
        Else

            SelectRecordPicture(sender)
            DeleteRecord()
        End If

    End Sub

    Public Property FilterValue() As Integer
        Get
            Return _FilerValue
        End Get
        Set(ByVal Value As Integer)
            _FilerValue = Value
        End Set
    End Property


    Private _Filter As String
    ''' <summary>
    ''' Row filter reapplied to the data object's view on every refresh that does not go through the
    ''' search.
    ''' </summary>
    Public Property Filter() As String
        Get
            Return _Filter
        End Get
        Set(ByVal Value As String)
            _Filter = Value
        End Set
    End Property


    ''' <summary>
    ''' With Redirect off, the index and key are read before the dialog opens. Afterwards the same
    ''' index is reselected whether or not the edit was confirmed, so the position is kept rather
    ''' than the record. After a header sort the refresh goes back to Sequence order, so that index
    ''' can point to another row.
    ''' </summary>
    Public Sub UpdateRecord()

        If Redirect Then
            Dim Rv As DataRowView
            Rv = LstRssFeedRoot.SelectedItem
            RaiseEvent Click_Update(Rv)
        Else
            Dim iRow As Integer
            Dim ScrUserDetail As ScrRssFeedRootDetail
            Dim Key As Long


            ' Stops with a message when no row is selected, before any dialog is created.
            If Not IsRowSelected() Then MsgBox("Select first a Row", MsgBoxStyle.Information) : Exit Sub
            iRow = GetSelectedRows
            Key = SelectValue
            ScrUserDetail = New ScrRssFeedRootDetail()


            ScrUserDetail.RssFeedRoot = RssFeedRoot
            ScrUserDetail.StatusUpdate(Key)
            ScrUserDetail.Owner = Window.GetWindow(Me)
            ScrUserDetail.ShowDialog()
            If ScrUserDetail.Tag = "OK" Then
                If ColActionFields.SQL <> "" Then
                    searchSQl()
                Else
                    RssFeedRoot.ResetList()
                    RssFeedRoot.DvwRssFeedRoot.RowFilter = Filter
                    BindData()
                End If
            End If

            SelectRow(iRow)
        End If


    End Sub

    ''' <summary>
    ''' Fetches the selected record so its title can appear in the confirmation. The index is saved
    ''' before deleting so that a nearby row can be selected afterwards.
    ''' </summary>
    Public Sub DeleteRecord()
        Dim Key As Long
        If Redirect Then
            Dim Rv As DataRowView
            Rv = LstRssFeedRoot.SelectedItem
            RaiseEvent Click_Delete(Rv)
        Else

            Key = SelectValue
            RssFeedRoot.Fetch(Key)

            If clsMessageBox.MessageBoxYesNo("Do you want to delete the current record " & RssFeedRoot.title & "?", "Albatross Rss", Window.GetWindow(Me)) Then
                Dim aa As Integer
                aa = LstRssFeedRoot.SelectedIndex
                ' A failed delete shows the data object's ErrorMessage and leaves the list as it
                ' was.
                If RssFeedRoot.Delete() = False Then

                    MsgBox(RssFeedRoot.ErrorMessage)
                    Exit Sub
                Else
                    RssFeedRoot.SaveAll()
                    ' Shared refresh flag, also set by CommandUp and CommandDown.
                    Refresh.Refresh_RssFeedRoot = True
                    If ColActionFields.SQL <> "" Then
                        searchSQl()
                    Else
                        RssFeedRoot.ResetList()
                        RssFeedRoot.DvwRssFeedRoot.RowFilter = Filter
                        BindData()
                    End If
                    ' Selects the row before the deleted one, or the first row. Examples: deleting
                    ' index 3 selects 2, and deleting index 1 or 0 selects 0. Nothing is selected
                    ' if the list is now empty.
                    If RssFeedRoot.DvwRssFeedRoot.Count > 0 Then
                        If aa - 1 > 0 Then
                            SelectRow(aa - 1)
                        Else
                            SelectRow(0)
                        End If
                    End If

                End If

            End If
        End If

    End Sub

    ''' <summary>
    ''' Updates the up/down arrow opacity before telling listeners which ID is now selected.
    ''' </summary>
    Private Sub LstRssFeedRoot_SelectionChanged(ByVal sender As Object, ByVal e As SelectionChangedEventArgs) Handles LstRssFeedRoot.SelectionChanged
        statusButton()
        Dim iRow2 As Integer
        Dim Key2 As Long

        iRow2 = GetSelectedRows
        Key2 = SelectValue

        RaiseEvent SelectionChanged(Key2)


    End Sub
    ''' <summary>
    ''' Subtracts fixed margins for the surrounding chrome. Example: height 600 and width 800 give a
    ''' list of 540 by 765. Note that the parameter order is height, then width.
    ''' </summary>
    Public Sub setHeigtWidth(ByVal height As Integer, ByVal width As Integer)
        LstRssFeedRoot.Width = width - 35
        LstRssFeedRoot.Height = height - 60

    End Sub


    Private _IdealWidth As Integer
    ''' <summary>
    ''' The getter sums the Width of every column header, which must be a GridViewColumnHeader for
    ''' DirectCast to succeed. The value stored by the setter is never read back.
    ''' </summary>
    Public Property IdealWidth As Integer
        Get
            Dim kk As Integer
            Dim GridView As Windows.Controls.GridView
            GridView = LstRssFeedRoot.View

            For Each columnGrid As GridViewColumn In GridView.Columns

                Dim columnHeader As GridViewColumnHeader = DirectCast(columnGrid.Header, GridViewColumnHeader)
                kk += columnHeader.Width

            Next
            Return kk
        End Get
        Set(value As Integer)
            _IdealWidth = value
        End Set
    End Property

    ''' <summary>
    ''' Adds about 13.89 per column plus one extra slot to the header widths. Example: 4 columns
    ''' totalling 200 give 200 + 5 × 13.89 ≈ 269, which is below 300 and becomes 350. Four columns
    ''' totalling 400 give 469.
    ''' </summary>
    Public Function GetIdealWidth() As Integer
        Dim kk As Integer
        Dim GridView As Windows.Controls.GridView

        GridView = LstRssFeedRoot.View
        kk = IdealWidth() + (GridView.Columns.Count + 1) * 13.88888889
        If kk < 300 Then
            kk = 350
        End If
        Return kk
    End Function
    ''' <summary>
    ''' A double-click behaves like the edit icon: it opens the dialog, or raises Click_Update under
    ''' Redirect.
    ''' </summary>
    Private Sub LstRssFeedRoot_MouseDoubleClick(ByVal sender As Object, ByVal e As MouseButtonEventArgs) Handles LstRssFeedRoot.MouseDoubleClick
        UpdateRecord()
    End Sub

    Private Sub GridRssFeedRoot_SizeChanged(ByVal sender As Object, ByVal e As System.Windows.SizeChangedEventArgs) Handles Me.SizeChanged

    End Sub

    Public Sub DoitSql() Handles ColActionFields.SearchClick
        searchSQl()
    End Sub
    ''' <summary>
    ''' The search result replaces the bound view as it is returned. Neither Filter nor the Sequence
    ''' sort is applied to it, and RssFeedRoot.DvwRssFeedRoot is left unchanged.
    ''' </summary>
    Sub searchSQl()

        Try
            ' A failing query is reported and the previous view stays bound.
            DvwRssFeedRoot = RssFeedRoot.GetListRssFeedRoot(ColActionFields.SQL)
        Catch ex As Exception
            clsMessageBox.MessageBoxOK(ex.Message, "Albatross Rss", Window.GetWindow(Me))
        End Try
    End Sub

    ''' <summary>
    ''' Builds an empty criteria panel and then updates the search button for the selected query.
    ''' </summary>
    Private Sub BtnSearch_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles BtnSearch.Click
        SearchInit()
        statusSearchButton()
    End Sub
    Public Sub OpenQueries()
        IsLoadingQueries = True
        ClsQueryManiputation.OpenQueries(CmbQueries, NameSelection)
        IsLoadingQueries = False
    End Sub

    ''' <summary>
    ''' Ignores selection changes before the control has loaded and while OpenQueries refills the
    ''' combo. Index 0 stands for no saved query and shows the filtered full list.
    ''' </summary>
    Private Sub CmbQueries_SelectionChanged(ByVal sender As Object, ByVal e As SelectionChangedEventArgs) Handles CmbQueries.SelectionChanged
        If Not IsLoaded Or IsLoadingQueries Then Exit Sub
        statusSearchButton()

        If CmbQueries.SelectedIndex = 0 Then
            GrdSelection.Children.Clear()
            RssFeedRoot.ResetList()
            RssFeedRoot.DvwRssFeedRoot.RowFilter = Filter
            BindData()
            Exit Sub
        End If
        ' SearchInit clears ColActionFields, so it must come before Open loads the saved criteria
        ' into it. The search then runs on those criteria.
        SearchInit()
        Dim rs As QueryItem = CmbQueries.SelectedItem
        ClsQueryManiputation.Open(rs.Name, Me.NameSelection, ColActionFields)

        searchSQl()

    End Sub

    ''' <summary>
    ''' Clears the criteria, so the SQL becomes empty, and returns to the full filtered list. If the
    ''' combo was on another query and the control is loaded, setting index 0 also fires
    ''' CmbQueries_SelectionChanged, which performs the same reset.
    ''' </summary>
    Private Sub SaveQuery() Handles ColActionFields.HideClick
        ColActionFields.ClearAll()
        CmbQueries.SelectedIndex = 0
        GrdSelection.Children.Clear()
        RssFeedRoot.ResetList()
        RssFeedRoot.DvwRssFeedRoot.RowFilter = Filter
        BindData()
    End Sub
    ''' <summary>
    ''' Clears both the old field definitions and the criteria, then registers the searchable
    ''' columns. Name is the column, Caption the label and TypeField the value type. Every field is
    ''' a string except MergeSequence, which is an integer.
    ''' </summary>
    Sub SearchInit()
        ColActionFields.AllFields.ClearAll()
        ColActionFields.ClearAll()
        Dim Fields As New ClsFieldsSearchCollection
        Dim Field As ClsFieldsSearch

        Field = New ClsFieldsSearch()
        Field.Name = "title"
        Field.Caption = "Title"
        Field.TypeField = ETypeField.String_
        Fields.Add(Field)

        Field = New ClsFieldsSearch()
        Field.Name = "link"
        Field.Caption = "Link"
        Field.TypeField = ETypeField.String_
        Fields.Add(Field)

        Field = New ClsFieldsSearch()
        Field.Name = "description"
        Field.Caption = "Description"
        Field.TypeField = ETypeField.String_
        Fields.Add(Field)

        Field = New ClsFieldsSearch()
        Field.Name = "language"
        Field.Caption = "Language"
        Field.TypeField = ETypeField.String_
        Fields.Add(Field)

        Field = New ClsFieldsSearch()
        Field.Name = "managingEditor"
        Field.Caption = "Editor"
        Field.TypeField = ETypeField.String_
        Fields.Add(Field)


        Field = New ClsFieldsSearch()
        Field.Name = "webMaster"
        Field.Caption = "Web Master"
        Field.TypeField = ETypeField.String_
        Fields.Add(Field)


        Field = New ClsFieldsSearch()
        Field.Name = "pubDate"
        Field.Caption = "Pub Date"
        Field.TypeField = ETypeField.String_
        Fields.Add(Field)


        Field = New ClsFieldsSearch()
        Field.Name = "lastBuildDate"
        Field.Caption = "Last Build"
        Field.TypeField = ETypeField.String_
        Fields.Add(Field)

        Field = New ClsFieldsSearch()
        Field.Name = "category"
        Field.Caption = "Category"
        Field.TypeField = ETypeField.String_
        Fields.Add(Field)


        Field = New ClsFieldsSearch()
        Field.Name = "generator"
        Field.Caption = "Generator"
        Field.TypeField = ETypeField.String_
        Fields.Add(Field)

        Field = New ClsFieldsSearch()
        Field.Name = "docs"
        Field.Caption = "Docs"
        Field.TypeField = ETypeField.String_
        Fields.Add(Field)

        Field = New ClsFieldsSearch()
        Field.Name = "cloud"
        Field.Caption = "Cloud"
        Field.TypeField = ETypeField.String_
        Fields.Add(Field)

        Field = New ClsFieldsSearch()
        Field.Name = "ttl"
        Field.Caption = "Ttl"
        Field.TypeField = ETypeField.String_
        Fields.Add(Field)


        Field = New ClsFieldsSearch()
        Field.Name = "image_url"
        Field.Caption = "Image url"
        Field.TypeField = ETypeField.String_
        Fields.Add(Field)

        Field = New ClsFieldsSearch()
        Field.Name = "image_link"
        Field.Caption = "Image Link"
        Field.TypeField = ETypeField.String_
        Fields.Add(Field)

        Field = New ClsFieldsSearch()
        Field.Name = "image_description"
        ' The image description and image title fields reuse the captions "Description" and
        ' "Title", so the panel shows two fields under each of those labels.
        Field.Caption = "Description"
        Field.TypeField = ETypeField.String_
        Fields.Add(Field)

        Field = New ClsFieldsSearch()
        Field.Name = "image_title"
        Field.Caption = "Title"
        Field.TypeField = ETypeField.String_
        Fields.Add(Field)

        Field = New ClsFieldsSearch()
        Field.Name = "rating"
        Field.Caption = "Rating"
        Field.TypeField = ETypeField.String_
        Fields.Add(Field)

        Field = New ClsFieldsSearch()
        Field.Name = "textInput"
        Field.Caption = "Text Input"
        Field.TypeField = ETypeField.String_
        Fields.Add(Field)

        Field = New ClsFieldsSearch()
        Field.Name = "skipHours"
        Field.Caption = "Skip Hours"
        Field.TypeField = ETypeField.String_
        Fields.Add(Field)

        Field = New ClsFieldsSearch()
        Field.Name = "skipDays"
        Field.Caption = "Skip Days"
        Field.TypeField = ETypeField.String_
        Fields.Add(Field)

        Field = New ClsFieldsSearch()
        Field.Name = "Encoding"
        Field.Caption = "Encoding"
        Field.TypeField = ETypeField.String_
        Fields.Add(Field)

        Field = New ClsFieldsSearch()
        Field.Name = "MergeFeed"
        Field.Caption = "Merge Feed"
        Field.TypeField = ETypeField.String_
        Fields.Add(Field)

        Field = New ClsFieldsSearch()
        Field.Name = "MergeSequence"
        Field.Caption = "Ratio Merge"
        Field.TypeField = ETypeField.Integer_
        Fields.Add(Field)

        ' AllFields must be assigned before AddCriteria and BuildScreen, which draws the criteria
        ' editors into GrdSelection.
        ColActionFields.AllFields = Fields
        ColActionFields.AddCriteria()

        ColActionFields.BuildScreen(GrdSelection)


    End Sub

    ''' <summary>
    ''' Holds the current search criteria and their SQL. A non-empty SQL is what makes every refresh
    ''' rerun the search instead of rebinding the full list. Its events are wired to the handlers
    ''' below.
    ''' </summary>
    Private WithEvents ColActionFields As New ClsFieldsSearchActionCollection

    ''' <summary>
    ''' Saves the current criteria under the name of the query selected in the combo, replacing that
    ''' query.
    ''' </summary>
    Private Sub BtnQrySave_Click() Handles ColActionFields.ViewSaveClick

        Dim rs As QueryItem = CmbQueries.SelectedItem
        ClsQueryManiputation.save(rs.Name, Me.NameSelection, ColActionFields)

    End Sub
    ''' <summary>
    ''' InputBox returns an empty string on cancel, and then nothing is saved. Reloading the combo
    ''' is guarded by IsLoadingQueries, so it does not trigger a search.
    ''' </summary>
    Private Sub BtnQrySaveAs_Click() Handles ColActionFields.ViewSaveAsClick
        Dim name As String
        name = InputBox("Name for Query", "Save")
        If name <> "" Then
            ClsQueryManiputation.save(name, Me.NameSelection, ColActionFields)
            OpenQueries()
        End If
    End Sub

    ''' <summary>
    ''' Deletes the selected saved query, removes its criteria editors and reloads the combo.
    ''' </summary>
    Private Sub BtnQryDelete_Click() Handles ColActionFields.ViewDeleteClick

        Dim rs As QueryItem = CmbQueries.SelectedItem

        ClsQueryManiputation.DeleteQuery(rs, Me.NameSelection)
        GrdSelection.Children.Clear()
        OpenQueries()


    End Sub

    Private Sub BtnDown_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles BtnDown.Click

        CommandDown()
    End Sub

    Private Sub BtnUp_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles BtnUp.Click
        CommandUp()
    End Sub
    ''' <summary>
    ''' Finds the selected row by ID in the bound view and swaps its Sequence with the row above,
    ''' saving both records through a separate ClsRssFeedRoot. The list is then rebuilt from the
    ''' full filtered list, even if search results were showing. Any error is swallowed, including
    ''' the one raised when no row is selected.
    ''' </summary>
    Public Sub CommandUp()
        Try
            Dim Rv As DataRowView
            Rv = LstRssFeedRoot.SelectedItem
            Dim index = LstRssFeedRoot.SelectedIndex
            Refresh.Refresh_RssFeedRoot = True

            For i As Integer = 0 To DvwRssFeedRoot.Count - 1
                If DvwRssFeedRoot(i)("RssFeedRootID") = Rv.Item("RssFeedRootID") Then

                    If i <> 0 Then

                        Dim seq As Long = DvwRssFeedRoot(i)("Sequence")
                        Dim newSeq As Long = DvwRssFeedRoot(i - 1)("Sequence")
                        ' Equal Sequences would not change the order, so the moved row takes one
                        ' less. Example: 5 and 5 become 4 for the moved row and 5 for the other.
                        ' With 3 above and 7 below, the rows simply trade values.
                        If seq = newSeq Then
                            newSeq = newSeq - 1
                        End If
                        Dim FeedrootIDDown As Long = DvwRssFeedRoot(i)("RssFeedRootID")

                        Dim FeedrootID As Long = DvwRssFeedRoot(i - 1)("RssFeedRootID")
                        Dim RssFeedRootFeed As New ClsRssFeedRoot
                        RssFeedRootFeed.Fetch(FeedrootIDDown)

                        RssFeedRootFeed.Sequence = newSeq
                        RssFeedRootFeed.Update()

                        RssFeedRootFeed.Fetch(FeedrootID)
                        RssFeedRootFeed.Sequence = seq
                        RssFeedRootFeed.Update()
                        RssFeedRoot.ResetList()

                        RssFeedRoot.DvwRssFeedRoot.RowFilter = Filter
                        BindData()

                        SelectRow(index - 1)

                        Exit For
                    End If
                End If
            Next

            statusButton()
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Mirror of CommandUp: swaps Sequence with the row below and selects index + 1. The last row
    ''' is left as it is.
    ''' </summary>
    Public Sub CommandDown()

        Try
            Dim Rv As DataRowView
            Rv = LstRssFeedRoot.SelectedItem
            Dim index = LstRssFeedRoot.SelectedIndex
            Refresh.Refresh_RssFeedRoot = True
            For i As Integer = 0 To DvwRssFeedRoot.Count - 1
                If DvwRssFeedRoot(i)("RssFeedRootID") = Rv.Item("RssFeedRootID") Then


                    If i <> DvwRssFeedRoot.Count - 1 Then
                        Dim seq As Long = DvwRssFeedRoot(i)("Sequence")
                        Dim newSeq As Long = DvwRssFeedRoot(i + 1)("Sequence")
                        ' Example: 5 and 5 become 6 for the moved row and 5 for the other, so the
                        ' moved row ends up below.
                        If seq = newSeq Then
                            newSeq = newSeq + 1
                        End If

                        Dim FeedrootIDDown As Long = DvwRssFeedRoot(i)("RssFeedRootID")

                        Dim FeedrootID As Long = DvwRssFeedRoot(i + 1)("RssFeedRootID")
                        Dim RssFeedRootFeed As New ClsRssFeedRoot

                        RssFeedRootFeed.Fetch(FeedrootIDDown)
                        RssFeedRootFeed.Sequence = newSeq
                        RssFeedRootFeed.Update()


                        RssFeedRootFeed.Fetch(FeedrootID)
                        RssFeedRootFeed.Sequence = seq
                        RssFeedRootFeed.Update()


                        RssFeedRoot.ResetList()

                        RssFeedRoot.DvwRssFeedRoot.RowFilter = Filter
                        BindData()
                        SelectRow(index + 1)

                        Exit For
                    End If
                End If
            Next

            statusButton()
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Only opacity is changed here; whether the buttons are enabled is set by BindData and the
    ''' header sort. Example with an empty list: SelectedIndex -1 equals Items.Count - 1, so Down is
    ''' dimmed, while Up stays at full opacity.
    ''' </summary>
    Public Sub statusButton()
        If LstRssFeedRoot.SelectedIndex = LstRssFeedRoot.Items.Count - 1 Then
            BtnDown.Opacity = 0.5
        Else

            BtnDown.Opacity = 1.0
        End If
        If LstRssFeedRoot.SelectedIndex = 0 Then
            BtnUp.Opacity = 0.5
        Else

            BtnUp.Opacity = 1.0

        End If


    End Sub
    ''' <summary>
    ''' Needs at least one selected row. An empty string from SelectConnection means no target was
    ''' chosen and nothing is exported. The IDs of all selected rows go from the options.Database
    ''' connection to the chosen target, and the wait cursor is cleared in Finally even if the
    ''' export throws.
    ''' </summary>
    Private Sub BtnExportDatabase_Click(sender As Object, e As RoutedEventArgs) Handles BtnExportDatabase.Click
        Dim tmptitle As String

        If Not IsRowSelected() Then MsgBox("Select first a Row", MsgBoxStyle.Information) : Exit Sub
        Dim ListID As New List(Of Long)
        Dim Rv As DataRowView
        tmptitle = Connection.SelectConnection()

        If tmptitle <> "" Then
            Mouse.OverrideCursor = Cursors.Wait

            For i = 0 To LstRssFeedRoot.SelectedItems.Count - 1
                Rv = LstRssFeedRoot.SelectedItems.Item(i)
                If Not Rv Is Nothing Then
                    ListID.Add(Rv("RssFeedRootID"))
                End If
            Next

            Dim ok As New Crm.ExportBuisinessDataBase

            Try
                ok.ExportRssFeedRoot(ListID, Crm.ClsGlobal.ToConnectionstring(options.Database), tmptitle)
            Finally
                Mouse.OverrideCursor = Nothing
            End Try
        End If
    End Sub
    ''' <summary>
    ''' Collapses only the New button. Editing and deleting stay available.
    ''' </summary>
    Public Sub HideButton()

        BtnNew.Visibility = Windows.Visibility.Collapsed
    End Sub

    ''' <summary>
    ''' Without an FTP address the user is warned, but the feed file is still written locally
    ''' without publishing.
    ''' </summary>
    Private Sub HpCreateXMLFeedAndPublisch_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles HpCreateXMLAndPublish.Click
        If options.FTPAddress = "" Then
            clsMessageBox.MessageBoxOK("Define in the Albatross setting an ftp server to upload the Rss Feed ", "Albatross Rss", Window.GetWindow(Me))
            Create(False)
            Exit Sub
        Else
            Create(True)
        End If

    End Sub
    Private Sub HpCreateXMLFeed_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles HpCreateXMLFeed.Click
        Create(False)
    End Sub

    ''' <summary>
    ''' Loads the items of the given root and gives any item with a blank guid a new GUID, and any
    ''' with a blank pubDate the time from CommonFunctions.getGTMDateTime. Items are updated only if
    ''' something changed, and items that fail to fetch are skipped. Create calls it before writing
    ''' the XML.
    ''' </summary>
    Public Function CorrectionFeed(ByVal RsfeedRootid As Long)

        Dim DvwRssFeedItem As DataView
        Dim RssFeedItem As New ClsRssFeedItem
        DvwRssFeedItem = RssFeedItem.GetListRssFeedItem(" RssFeedRootID = " + RsfeedRootid.ToString)
        For j As Integer = 0 To DvwRssFeedItem.Count - 1
            Dim toUpdate As Boolean = False
            If RssFeedItem.Fetch(DvwRssFeedItem(j)("RssFeedItemID")) Then

                If RssFeedItem.guid = "" Then
                    RssFeedItem.guid = System.Guid.NewGuid.ToString
                    toUpdate = True
                End If

                If RssFeedItem.pubDate = "" Then
                    RssFeedItem.pubDate = CommonFunctions.getGTMDateTime()
                    toUpdate = True
                End If

                If toUpdate Then RssFeedItem.Update()
            End If
        Next

    End Function

    ''' <summary>
    ''' Requires a selected row. The file name is options.MapDocuments joined by
    ''' CommonFunctions.plusbar to the root title with spaces removed plus ".xml". Example: the
    ''' title "My News" gives "MyNews.xml".
    ''' </summary>
    Public Function Create(ByVal publisch As Boolean)


        Dim rv As DataRowView = LstRssFeedRoot.SelectedItem
        If Not rv Is Nothing Then

            Dim DvwRssFeed As DataView
            Dim RssFeed As ClsRssFeed

            Dim feedCreator As New CreateRssFeed
            Dim RssFeedRootID As Long = rv("RssFeedRootID")

            CorrectionFeed(RssFeedRootID)
            Dim RssFeedRootFeed As New ClsRssFeedRoot
            RssFeedRootFeed.Fetch(RssFeedRootID)

            Dim tt = RssFeedRootFeed.title.Replace(" ", "")
            feedCreator.Create(RssFeedRootID, CommonFunctions.plusbar(options.MapDocuments) + tt + ".xml", publisch)

            RssFeed = New ClsRssFeed
            ' Doubling single quotes keeps the title valid inside the filter literal. Example:
            ' O'Brien becomes 'O''Brien local'.
            DvwRssFeed = RssFeed.GetListRssFeed("Name = '" + Replace(RssFeedRootFeed.title, "'", "''") + " local'")

            If publisch = False Then
                clsMessageBox.MessageBoxOK("Rss Feed " + CommonFunctions.plusbar(options.MapDocuments) + tt + ".xml created ", "Albatross Rss", Window.GetWindow(Me))

            End If
            ' The offer to add test feeds appears only for a local build when no feed named
            ' "<title> local" exists yet.
            If DvwRssFeed.Count = 0 And publisch = False Then

                ' On Yes, the same ClsRssFeed object is filled and added twice. The first entry
                ' points at the local file, the second at the root's link joined by plusbarWeb;
                ' both go into the default group with the root's encoding.
                If clsMessageBox.MessageBoxYesNo("Do you want create the item " + RssFeedRootFeed.title + " in Rss Feeds Selection menu to test the Rss Feed", "Albatross Rss", Window.GetWindow(Me)) Then
                    Dim GroupsFeed As New ClsGroups
                    RssFeed.Name = RssFeedRootFeed.title + " local"
                    RssFeed.Url = CommonFunctions.plusbar(options.MapDocuments) + tt + ".xml"
                    RssFeed.RefreshByOpen = True
                    RssFeed.Password = ""
                    RssFeed.GroupID = GroupsFeed.GetDefaultID()
                    RssFeed.Encoding = RssFeedRootFeed.Encoding
                    RssFeed.AddNew()

                    RssFeed.Name = RssFeedRootFeed.title + " website"
                    RssFeed.Url = CommonFunctions.plusbarWeb(RssFeedRootFeed.link) + tt + ".xml"
                    RssFeed.GroupID = GroupsFeed.GetDefaultID()
                    RssFeed.RefreshByOpen = True
                    RssFeed.Encoding = RssFeedRootFeed.Encoding
                    RssFeed.Password = ""
                    RssFeed.AddNew()

                    RssFeed.RefreshByOpen = True
                    Refresh.Refresh_RssFeed = True


                End If
            End If
        Else
            clsMessageBox.MessageBoxOK("Select first a rss feed ", "Albatross Rss", Window.GetWindow(Me))
        End If
    End Function

    ''' <summary>
    ''' Lets the user pick a stored feed. If it can be fetched, its Url is downloaded in the
    ''' background and imported as a new root by DownloadCompleteLocal.
    ''' </summary>
    Private Sub HpImportRssFeed_Click(sender As Object, e As RoutedEventArgs) Handles HpImportRssFeed.Click


        Dim ScrRssFeedSelection As New ScrRssFeedSelection
        ScrRssFeedSelection.RssFeed.GridEditInvisible()

        ScrRssFeedSelection.Owner = Window.GetWindow(Me)

        ScrRssFeedSelection.ShowDialog()
        If ScrRssFeedSelection.ReturnOk = True Then
            Dim RssFeed As New ClsRssFeed

            If RssFeed.Fetch(ScrRssFeedSelection.RssFeedID) = True Then
                DownloadLocal(RssFeed.Url)
            End If
        End If

    End Sub

    Public Function DownloadLocal(ByVal FileNameDownload As String)


        Try

            FileNameDownload = FileNameDownload


            Dim proxyObj As New WebClient()

            AddHandler proxyObj.DownloadStringCompleted, AddressOf DownloadCompleteLocal
            ' DownloadStringAsync returns at once. Started from the UI thread, its completion is
            ' raised back on that thread, so DownloadCompleteLocal can rebind the list directly.
            ' An invalid address throws in New Uri and is reported.
            proxyObj.DownloadStringAsync(New Uri(FileNameDownload))

        Catch ex As Exception
            clsMessageBox.MessageBoxOK(ex.Message, "Albatross Rss", Window.GetWindow(Me))
        End Try

    End Function

    ''' <summary>
    ''' Parses the downloaded XML, copies the channel fields into a new root and adds it. Each item
    ''' is then added under the new root's RssFeedRootID, which is read after rs.AddNew. A single
    ''' ClsRssFeedItem is reused, with its fields reassigned on every pass. Encoding and MergeFeed
    ''' are not set here.
    ''' </summary>
    Public Sub DownloadCompleteLocal(ByVal sender As Object, ByVal e As DownloadStringCompletedEventArgs)
        Try

            Dim rs As New ClsRssFeedRoot
            ' e.Result throws when the download failed or was cancelled. The exception is
            ' reported and nothing is imported.
            Dim rss As New RsFeedreaderLight.ClsRssFeed(e.Result, RsFeedreaderLight.SourceXML.filestream)
            rs.title = rss.title
            rs.link = rss.link
            ' Keeps at most the first 250 characters. Example: a 300-character description is cut
            ' to 250.
            rs.description = Left(rss.description, 250)
            rs.language = rss.language
            rs.managingEditor = rss.managingEditor
            rs.webMaster = rss.webMaster
            rs.pubDate = rss.pubDate
            rs.lastBuildDate = rss.lastBuildDate
            rs.category = rss.category
            rs.generator = rss.generator
            rs.docs = rss.docs
            rs.cloud = rss.cloud
            rs.ttl = rss.ttl
            rs.image_url = rss.image_url
            rs.image_link = rss.image_link
            rs.image_description = rss.image_description
            rs.image_title = rss.image_title
            rs.rating = rss.rating
            rs.textInput = rss.textInput
            rs.skipHours = rss.skipHours
            rs.skipDays = rss.skipDays
            rs.AddNew()

            Dim rsItem As New ClsRssFeedItem
            For i = 0 To rss.ColRssFeed.Count - 1
                rsItem.RssFeedRootID = rs.RssFeedRootID
                rsItem.title = rss.ColRssFeed(i).i_title
                rsItem.Read = rss.ColRssFeed(i).Read
                rsItem.title = rss.ColRssFeed(i).i_title

                rsItem.link = rss.ColRssFeed(i).i_link


                rsItem.description = rss.ColRssFeed(i).i_description
                rsItem.author = rss.ColRssFeed(i).author
                rsItem.category = rss.ColRssFeed(i).i_category

                rsItem.comments = rss.ColRssFeed(i).comments
                rsItem.enclosure = rss.ColRssFeed(i).enclosure
                rsItem.guid = rss.ColRssFeed(i).guid
                rsItem.pubDate = rss.ColRssFeed(i).i_pubDate
                rsItem.source = rss.ColRssFeed(i).source

                rsItem.exists = rss.ColRssFeed(i).exists
                rsItem.Keep = rss.ColRssFeed(i).Keep

                rsItem.ItemVisible = True


                rsItem.AddNew()

            Next
            ' Shows the imported root by rebinding the full filtered list.
            RssFeedRoot.ResetList()

            RssFeedRoot.DvwRssFeedRoot.RowFilter = Filter
            BindData()

        Catch ex As Exception
            clsMessageBox.MessageBoxOK(ex.Message, "Albatross Rss", Window.GetWindow(Me))
        End Try

    End Sub

    ''' <summary>
    ''' Builds or refreshes a root titled "Channel &lt;group name&gt;" whose items are the distinct
    ''' non-empty Channel values of the feeds in the chosen group, taken in feed sequence order.
    ''' Existing items of that root are deleted first, so rerunning the command rebuilds the item
    ''' list.
    ''' </summary>
    Private Sub HpCreateChannelFeed_Click(sender As Object, e As RoutedEventArgs) Handles HpCreateChannelFeed.Click
        Dim ScrGroupsSelection As New ScrGroupsSelection()

        Dim group As New ClsGroups()

        ScrGroupsSelection.Groups.GridEditInvisible()
        ScrGroupsSelection.Owner = Window.GetWindow(Me)

        ScrGroupsSelection.ShowDialog()
        If ScrGroupsSelection.ReturnOk = True Then
            Dim RssFeed As New ClsRssFeed
            Dim ChannelFeedRoot As New ClsRssFeedRoot
            Dim RssFeedItemChannel As New ClsRssFeedItem
            Dim group1 As New ClsGroups
            ' The group GUID is placed in the filter in the {guid {...}} literal form.
            Dim Dvw As DataView = RssFeed.GetListRssFeed(" Groups.GroupId = {guid {" + ScrGroupsSelection.GroupID.ToString + "}}")

            Dvw.Sort = "sequence"

            If Dvw.Count > 0 Then
                If group1.Fetch(ScrGroupsSelection.GroupID) Then
                    ' Quotes in the group name are doubled so the name stays valid inside the
                    ' title literal. The first matching root is reused, and a new one is added
                    ' only when none exists.
                    Dim DvwChannel As DataView = ChannelFeedRoot.GetListRssFeedRoot(" Title ='Channel " + Replace(group1.GroupName, "'", "''") + "'")

                    If DvwChannel.Count = 0 Then

                        ChannelFeedRoot.title = "Channel " + group1.GroupName

                        ChannelFeedRoot.AddNew()

                    Else
                        ChannelFeedRoot.Fetch(DvwChannel(0)("RssFeedRootID"))

                    End If
                End If
                Dim oldChannel As String = ""

                Dim Dvw4 As DataView = RssFeedItemChannel.GetListRssFeedItem(" RssFeedRootID = " + ChannelFeedRoot.RssFeedRootID.ToString)
                For k As Integer = 0 To Dvw4.Count - 1

                    If RssFeedItemChannel.Fetch(Dvw4(k)("RssFeedItemID")) = True Then

                        RssFeedItemChannel.Delete()
                    End If
                Next
                Dim oldRsfeed As String = ""
                For i As Integer = 0 To Dvw.Count - 1

                    RssFeed.Fetch(Dvw(i)("RssFeedID"))
                    ' Skips feeds with no Channel and feeds whose Channel equals the one most
                    ' recently added.
                    If (RssFeed.Channel <> "" And (RssFeed.Channel <> oldChannel Or oldChannel = "")) Then
                        ' oldRsfeed collects "-name-" markers of every channel already added.
                        ' InStr returns 0 when the marker is absent, which catches repeats that
                        ' are not adjacent. Example: channels A, A, B, A produce the items A and
                        ' B.
                        Dim szstr = InStr(1, oldRsfeed, "-" + RssFeed.Channel + "-")

                        If szstr = 0 Then
                            RssFeedItemChannel.RssFeedRootID = ChannelFeedRoot.RssFeedRootID

                            RssFeedItemChannel.ItemBorder = 1
                            RssFeedItemChannel.FontColor = "Black"

                            RssFeedItemChannel.ItemBorderColor = "Navy"
                            RssFeedItemChannel.ItemBorderBackground = "White"

                            RssFeedItemChannel.title = RssFeed.Channel
                            RssFeedItemChannel.link = RssFeed.Channel
                            RssFeedItemChannel.ItemVisible = True
                            RssFeedItemChannel.AddNew()

                            oldChannel = RssFeed.Channel
                            oldRsfeed = oldRsfeed + "-" + RssFeed.Channel + "-"
                        End If
                    End If
                Next
                RssFeedRoot.ResetList()

                RssFeedRoot.DvwRssFeedRoot.RowFilter = Filter
                BindData()

            End If

        End If

    End Sub
End Class
