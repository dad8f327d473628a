' A WPF user control that lists window-program records from a DataView supplied by
' Crm.ClsWindowsProgram and offers add, update, delete, reorder, export and saved-query search
' over them. Callers set ConnectionString and then call initCtrl. That creates the business object
' and binds its view sorted by Sequence, and the DvwWindowsProgram setter pushes the view into the
' list's DataContext. After the add and update dialogs (and after a delete), the list is refreshed
' in one of two ways: the active search SQL is re-run, or the list is reloaded and the Filter
' expression reapplied before BindData. When Redirect is True, the New, Update and Delete actions
' raise events for the host instead of opening dialogs or deleting.
Imports Crm.ClsMain
Imports ProjectMail.ClsMessege
Imports Crm.ClsContactBase
Imports System.ComponentModel
Imports System.IO
Imports System.Windows
Imports System.Windows.Controls
Imports NorviTia
Imports CommonLib


Partial Public Class GridWindowsProgram


    Inherits System.Windows.Controls.UserControl
    ''' <summary>
    ''' Raised on every list selection change with SelectValue. When nothing is selected, that is
    ''' the last cached ID, or Guid.Empty before any row was ever selected.
    ''' </summary>
    Public Event SelectionChanged(ByVal WindowProgramID As Guid)
    Public Event NavigateClick(ByVal url As String, ByVal name As String, ByVal uniqueIdentifier As String, ByVal Parent As String, ByVal confirmation As Boolean)
    ''' <summary>
    ''' These three events replace the built-in dialogs when Redirect is True. The Delete and Update
    ''' events carry the selected row, which is Nothing if no row is selected.
    ''' </summary>
    Public Event Click_AddNew()
    Public Event Click_Delete(ByVal RvSelected As DataRowView)
    Public Event Click_Update(ByVal RvSelected As DataRowView)
    ''' <summary>
    ''' Raised only after the add dialog closes with Tag "OK", passing the ID the dialog reports.
    ''' </summary>
    Public Event AddNew(ByVal WindowProgramID As Guid)
    Public Redirect As Boolean

    ''' <summary>
    ''' Must run after ConnectionString is set, because the new business object copies it. The
    ''' control then binds the list in Sequence order and selects the first row if there is one.
    ''' </summary>
    Public Sub initCtrl()
        WindowsProgram = New Crm.ClsWindowsProgram
        WindowsProgram.ConnectionStringDatabase = ConnectionString
        BindData()
        SelectFirstRow()
    End Sub

    ''' <summary>
    ''' Remembers the last header sort, so a second click on the same column flips ASC to DESC.
    ''' BindData resets the field to "Sequence" but leaves the direction untouched.
    ''' </summary>
    Private CurrentSortField As String
    Private CurrentSortDirection As String

    ''' <summary>
    ''' Default field values handed to the add dialog. When it has no "GroupID" key, AddNewRecord
    ''' supplies the default group ID through the dialog's own table.
    ''' </summary>
    Public DefaulValues As System.Collections.Hashtable = New System.Collections.Hashtable
    ''' <summary>
    ''' Key under which ClsQueryManiputation stores and loads this screen's saved queries.
    ''' </summary>
    Private NameSelection As Object = "WindowsProgram Screen"
    ''' <summary>
    ''' True while the query combo is being refilled, so CmbQueries_SelectionChanged ignores the
    ''' selection changes that the refill causes.
    ''' </summary>
    Private IsLoadingQueries As Boolean

#Region "Properties"
    Private _ConnectionString As String
    Public Property ConnectionString() As String
        Get
            Return _ConnectionString
        End Get
        Set(ByVal value As String)
            _ConnectionString = value
        End Set
    End Property
    Private _UniqueIdentifier As String = ""
    ''' <summary>
    ''' Runs the parameterless constructor first and only then stores the connection string.
    ''' initCtrl is still needed to load data.
    ''' </summary>
    Public Sub New(ByVal ConnectionString As String)

        ' New() builds the control and loads the saved queries.
        Me.New()

        Me._ConnectionString = ConnectionString

    End Sub
    Public Property UniqueIdentifier() As String
        Get
            Return _UniqueIdentifier
        End Get
        Set(ByVal value As String)
            _UniqueIdentifier = value
        End Set
    End Property
    ''' <summary>
    ''' The clicked header's Tag holds the column name. Example: clicking "Name" sorts "Name ASC",
    ''' clicking it again sorts "Name DESC", and a third click gives ASC. Clicking any other header
    ''' always starts at ASC.
    ''' </summary>
    Private Sub GridViewColumnHeader_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        Dim ClickedHeader As GridViewColumnHeader = e.OriginalSource
        Dim SortBy As String
        Dim sortdirection As String = ""
        SortBy = ClickedHeader.Tag

        If SortBy = CurrentSortField And CurrentSortDirection = "ASC" Then
            sortdirection = "DESC"
        Else
            sortdirection = "ASC"
        End If

        Me.CurrentSortDirection = sortdirection
        Me.CurrentSortField = SortBy

        ' The sort stays on the bound view until BindData or BindDataFilter sets it back to
        ' "Sequence".
        Me.DvwWindowsProgram.Sort = SortBy & " " & sortdirection

        ' Moving swaps Sequence values of neighbours in the view, so it is switched off while the
        ' list is sorted by any other field. BindData resets CurrentSortField and sets IsEnabled
        ' back.
        Me.BtnUp.IsEnabled = False
        Me.BtnDown.IsEnabled = False
        Me.BtnDown.Opacity = 0.5
        Me.BtnUp.Opacity = 0.5

    End Sub

    Private _IsRowSelected As Boolean
    ''' <summary>
    ''' Computed from SelectedIndex on every read, where -1 means no selection. A value assigned
    ''' through the setter is overwritten by the next read.
    ''' </summary>
    Public Property IsRowSelected() As Boolean
        Get
            If Me.LstWindowsProgram.SelectedIndex = -1 Then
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
    ''' Caches the selected row's WindowProgramID. With no selection, the previously cached ID is
    ''' returned rather than an empty one.
    ''' </summary>
    Public ReadOnly Property SelectValue() As Guid
        Get
            Dim rv As DataRowView = LstWindowsProgram.SelectedItem
            If Not rv Is Nothing Then
                _SelectValue = rv.Item("WindowProgramID")
            End If
            Return _SelectValue
        End Get
    End Property
    ''' <summary>
    ''' Returns SelectedIndex as an Object, -1 when nothing is selected. Assignments are ignored.
    ''' </summary>
    Public Property GetSelectedRows() As Object
        Get
            Return Me.LstWindowsProgram.SelectedIndex
        End Get
        Set(ByVal value As Object)

        End Set
    End Property
    Function SelectFirstRow() As Boolean
        If DvwWindowsProgram.Count > 0 Then
            SelectRow(0)
            Return True
        End If
        Return False

    End Function
    ''' <summary>
    ''' Selects by position in the current sorted and filtered view, then scrolls that row into
    ''' view.
    ''' </summary>
    Public Sub SelectRow(ByVal Row As Integer)
        Me.LstWindowsProgram.SelectedIndex = Row
        Dim row1 As DataRowView = CType(LstWindowsProgram.SelectedItem, DataRowView)
        Me.LstWindowsProgram.ScrollIntoView(row1)
    End Sub
#End Region
#Region "ToolBar"
    ''' <summary>
    ''' OpenQueries runs before statusSearchButton, because statusSearchButton reads the combo's
    ''' selected QueryItem.
    ''' </summary>
    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        OpenQueries()
        statusSearchButton()
        statusButton()
    End Sub

    ''' <summary>
    ''' Passes the selected saved query's Editable flag to the search panel. This expects the combo
    ''' to hold a selected QueryItem.
    ''' </summary>
    Public Sub statusSearchButton()
        Dim t As QueryItem = CmbQueries.SelectedItem
        ColActionFields.statusSearchButton(t.Editable)
    End Sub
    Private _DvwWindowsProgram As DataView
    ''' <summary>
    ''' Assigning a view here is what rebinds the list, because the setter also sets the list's
    ''' DataContext.
    ''' </summary>
    Public Property DvwWindowsProgram() As DataView
        Get
            Return _DvwWindowsProgram
        End Get
        Set(ByVal Value As DataView)
            _DvwWindowsProgram = Value
            LstWindowsProgram.DataContext = Me._DvwWindowsProgram
        End Set
    End Property
    Private _WindowsProgram As Crm.ClsWindowsProgram
    Public Property WindowsProgram() As Crm.ClsWindowsProgram
        Get
            Return _WindowsProgram
        End Get
        Set(ByVal Value As Crm.ClsWindowsProgram)
            _WindowsProgram = Value
        End Set
    End Property
    ''' <summary>
    ''' Restores the Sequence ordering that the move buttons depend on and re-enables them; their
    ''' opacity is left to statusButton. It does not touch RowFilter, so callers set the filter
    ''' first.
    ''' </summary>
    Function BindData() As Boolean
        CurrentSortField = "Sequence"
        Me.BtnUp.IsEnabled = True
        Me.BtnDown.IsEnabled = True
        WindowsProgram.DvwWindowsProgram.Sort = "Sequence"
        DvwWindowsProgram = WindowsProgram.DvwWindowsProgram
    End Function
    ''' <summary>
    ''' Stores the filter in _Filter, so later refreshes that reapply Filter keep it.
    ''' </summary>
    Function BindDataFilter(ByVal Filter As String) As Boolean
        _Filter = Filter
        WindowsProgram.DvwWindowsProgram.RowFilter = Filter
        WindowsProgram.DvwWindowsProgram.Sort = "Sequence"
        DvwWindowsProgram = WindowsProgram.DvwWindowsProgram
    End Function
    ''' <summary>
    ''' Opens the detail dialog modally in add mode, owned by this control's window. On "OK" it
    ''' refreshes the list, selects the last row and raises AddNew.
    ''' </summary>
    Public Sub AddNewRecord()
        Dim AddScreen As ScrWindowsProgramDetail = New ScrWindowsProgramDetail

        AddScreen.WindowsProgram = Me.WindowsProgram
        AddScreen.DefaulValues = DefaulValues

        ' Hashtable.Add throws on an existing key, so the entry is removed before the default
        ' group ID from ClsGroups is added.
        If DefaulValues.ContainsKey("GroupID") = False Then
            Dim Groups As Crm.ClsGroups = New Crm.ClsGroups
            AddScreen.DefaulValues.Remove("GroupID")
            AddScreen.DefaulValues.Add("GroupID", Groups.GetDefaultID)
        End If

        AddScreen.StatusAddNew()

        AddScreen.Owner = Window.GetWindow(Me)

        AddScreen.ShowDialog()
        ' The dialog reports success through Tag = "OK". Any other tag, such as a cancel, skips
        ' the refresh.
        If AddScreen.Tag = "OK" Then
            ' A non-empty search SQL means a query is active, so the search is re-run instead of
            ' reloading the full, Filter-restricted list.
            If Not ColActionFields.SQL = "" Then
                searchSQl()
            Else
                WindowsProgram.ResetList()
                WindowsProgram.DvwWindowsProgram.RowFilter = Filter
                BindData()
            End If
            ' On an empty view Count - 1 is -1, which asks for no selection.
            SelectRow(WindowsProgram.DvwWindowsProgram.Count - 1)
            RaiseEvent AddNew(AddScreen.WindowProgramID)

        End If

    End Sub
    Private Sub NewClick(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnNew.Click
        If Me.Redirect Then
            RaiseEvent Click_AddNew()
        Else
            AddNewRecord()
        End If
    End Sub
    ''' <summary>
    ''' Linear scan of the current view that selects the first row with a matching ID. If no row
    ''' matches, the selection is unchanged. Unlike SelectRow, it does not scroll.
    ''' </summary>
    Public Sub SelectRowByID(ByVal WindowProgramID As Guid)
        Dim i As Integer
        For i = 0 To DvwWindowsProgram.Count - 1
            Dim oWindowProgramID = DvwWindowsProgram(i)("WindowProgramID")
            Dim RowWindowProgramID As Guid = CType(oWindowProgramID, Guid)

            If RowWindowProgramID = WindowProgramID Then
                LstWindowsProgram.SelectedItem = DvwWindowsProgram(i)
                Exit For

            End If
        Next
    End Sub

    ''' <summary>
    ''' The sender is an Image inside a row whose Tag holds that row's ID. If that row is not the
    ''' selected one, the selection moves to it so the following update or delete acts on the
    ''' clicked row. Any exception, such as a sender that is not an Image or a Tag that is not a
    ''' Guid, is swallowed and the selection stays as it was.
    ''' </summary>
    Public Sub SelectRecordPicture(ByVal sender As Object)
        Dim obj As Image
        Dim row As DataRowView

        Try
            obj = CType(sender, Image)
            row = CType(LstWindowsProgram.SelectedItem, DataRowView)
            If row Is Nothing Then
                SelectRowByID(CType(obj.Tag, Guid))
                Exit Sub
            End If
            Dim oWindowProgramID = row("WindowProgramID")
            If Not Crm.ClsGuid.ToGuid(CType(oWindowProgramID, Guid)) = Crm.ClsGuid.ToGuid(CType(obj.Tag, Guid)) Then
                SelectRowByID(CType(obj.Tag, Guid))
            End If
        Catch
        End Try
    End Sub
    Public Sub UpdateRecordIcon(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)
        SelectRecordPicture(sender)
        UpdateRecord()
    End Sub

    ''' <summary>
    ''' With more than one row selected, the user is asked once, with the count appended (for
    ''' example "... records 3"), and each record is deleted. With zero or one row, the clicked row
    ''' is selected and DeleteRecord handles it with its own prompt.
    ''' </summary>
    Public Sub DeleteRecordIcon(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)
        Dim ListID As Generic.List(Of Guid) = New Generic.List(Of Guid)

        For i = 0 To Me.LstWindowsProgram.SelectedItems.Count - 1
            Dim Row As DataRowView = LstWindowsProgram.SelectedItems(i)
            If Not Row Is Nothing Then
                Dim oWindowProgramID = Row("WindowProgramID")
                ListID.Add(CType(oWindowProgramID, Guid))
            End If
        Next
        If ListID.Count > 1 Then
            If clsMessageBox.MessageBoxYesNo("Do you want to delete the selected records " & ListID.Count.ToString, "Delete Multiple Records", Window.GetWindow(Me)) Then
                For i = 0 To ListID.Count - 1
                    Dim Group1 As Crm.ClsWindowsProgram = New Crm.ClsWindowsProgram
                    ' Each record is fetched into its own new object, so the shared WindowsProgram
                    ' object is not used for these deletes.
                    Group1.Fetch(ListID(i))
                    Group1.Delete()
                Next
                If Not ColActionFields.SQL = "" Then
                    searchSQl()
                Else
                    WindowsProgram.ResetList()
                    WindowsProgram.DvwWindowsProgram.RowFilter = Filter
                    BindData()
                End If
            End If
        Else
            SelectRecordPicture(sender)
            DeleteRecord()
        End If
    End Sub
    Private _FilerValue As Integer
    Public Property FilterValue() As Integer
        Get
            Return _FilerValue
        End Get
        Set(ByVal value As Integer)
            _FilerValue = value
        End Set
    End Property

    ''' <summary>
    ''' RowFilter expression reapplied on every non-search refresh.
    ''' </summary>
    Private _Filter As String
    Public Property Filter() As String
        Get
            Return _Filter
        End Get
        Set(ByVal value As String)
            _Filter = value
        End Set
    End Property

    ''' <summary>
    ''' In Redirect mode the selected row, possibly Nothing, is raised to the host. Otherwise a
    ''' selection is required, the update dialog opens modally, and the list is refreshed on "OK".
    ''' </summary>
    Public Sub UpdateRecord()
        Dim Row As Integer
        Dim WindowProgramID As Guid
        If Redirect Then
            Dim row1 As DataRowView = CType(LstWindowsProgram.SelectedItem, DataRowView)
            RaiseEvent Click_Update(row1)
        Else
            If Me.IsRowSelected = False Then
                MsgBox("Select first a Row", MsgBoxStyle.Information)
                Exit Sub
            End If
            Row = GetSelectedRows
            WindowProgramID = SelectValue
            Dim Screen As ScrWindowsProgramDetail = New ScrWindowsProgramDetail
            Screen.WindowsProgram = WindowsProgram
            Screen.StatusUpdate(WindowProgramID)

            Screen.Owner = Window.GetWindow(Me)

            Screen.ShowDialog()
            If Screen.Tag = "OK" Then
                If Not ColActionFields.SQL = "" Then
                    searchSQl()
                Else
                    WindowsProgram.ResetList()
                    WindowsProgram.DvwWindowsProgram.RowFilter = Filter
                    BindData()
                End If
            End If
            ' Reselects the same index whether or not the dialog was confirmed. After a refresh
            ' that index may hold a different record.
            SelectRow(Row)
        End If
    End Sub

    ''' <summary>
    ''' Loads the selected record into the shared WindowsProgram so its Name can appear in the
    ''' prompt. It then deletes, calls SaveAll, raises the refresh flag, reloads, and selects a
    ''' nearby row. A failed Delete shows ErrorMessage and leaves the list as it was.
    ''' </summary>
    Public Sub DeleteRecord()
        Dim WindowProgramID As Guid
        If Redirect Then
            Dim row1 As DataRowView = CType(LstWindowsProgram.SelectedItem, DataRowView)
            RaiseEvent Click_Delete(row1)

        Else


            WindowProgramID = SelectValue
            WindowsProgram.Fetch(WindowProgramID)

            If (clsMessageBox.MessageBoxYesNo("Do you want to delete the current record " & WindowsProgram.Name & "?", "Albatross Rss", Window.GetWindow(Me))) Then
                Dim Row As Integer
                Row = LstWindowsProgram.SelectedIndex
                If WindowsProgram.Delete() = False Then
                    MsgBox(WindowsProgram.ErrorMessage)
                Else
                    WindowsProgram.SaveAll()
                    Refresh.Refresh_WindowsProgram = True
                    If Not ColActionFields.SQL = "" Then
                        searchSQl()
                    Else

                        WindowsProgram.ResetList()
                        WindowsProgram.DvwWindowsProgram.RowFilter = Filter
                        BindData()
                    End If
                    If WindowsProgram.DvwWindowsProgram.Count > 0 Then
                        ' Example: deleting index 3 selects index 2. Deleting index 1 or 0 selects
                        ' index 0, because Row - 1 must be above 0 to be used.
                        If Row - 1 > 0 Then
                            SelectRow(Row - 1)
                        Else
                            SelectRow(0)
                        End If
                    End If
                End If
            End If
        End If
    End Sub

#End Region


    ''' <summary>
    ''' Updates the move-button opacity first, then reports the selected ID to the host.
    ''' </summary>
    Private Sub LstWindowsProgram_SelectionChanged(ByVal sender As Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles LstWindowsProgram.SelectionChanged
        statusButton()

        Dim row As Integer
        row = GetSelectedRows
        Dim WindowProgramID As Guid
        WindowProgramID = SelectValue
        RaiseEvent SelectionChanged(WindowProgramID)
    End Sub
    ''' <summary>
    ''' Leaves room around the list. Example: 300 high and 400 wide gives a list 240 high and 365
    ''' wide.
    ''' </summary>
    Public Sub setHeigtWidth(ByVal height As Integer, ByVal width As Integer)
        LstWindowsProgram.Width = width - 35
        LstWindowsProgram.Height = height - 60
    End Sub

    Private _IdealWidth As Integer
    ''' <summary>
    ''' Sums the Width of every column header. This expects each column's Header to be a
    ''' GridViewColumnHeader. The stored _IdealWidth is never returned.
    ''' </summary>
    Public Property IdealWidth() As Integer
        Get
            Dim i As Integer
            Dim MyListview As GridView = LstWindowsProgram.View
            Dim col As Windows.Controls.GridViewColumn
            For Each col In MyListview.Columns

                Dim mycolHeader As GridViewColumnHeader = col.Header
                i = i + mycolHeader.Width


            Next
            Return i
        End Get
        Set(ByVal value As Integer)
            _IdealWidth = value
        End Set
    End Property
    ''' <summary>
    ''' Adds about 13.89 pixels per column plus one column. Example: four headers of 100 give 400 +
    ''' 5 × 13.89 ≈ 469. Two headers of 100 give about 242, which is under 300, so the result is
    ''' 350. Results from 300 to 349 are returned unchanged.
    ''' </summary>
    Function GetIdealWidth() As Integer
        Dim twidth As Integer
        Dim MyListview As GridView = Me.LstWindowsProgram.View
        twidth = Me.IdealWidth + (MyListview.Columns.Count + 1) * 13.88888889
        If twidth < 300 Then
            twidth = 350
        End If
        Return twidth
    End Function


    ''' <summary>
    ''' A double-click edits the selected row, or raises Click_Update when Redirect is True.
    ''' </summary>
    Private Sub LstWindowsProgram_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles LstWindowsProgram.MouseDoubleClick
        UpdateRecord()
    End Sub

    Private Sub GridWindowsProgram_SizeChanged(ByVal sender As Object, ByVal e As System.Windows.SizeChangedEventArgs) Handles Me.SizeChanged

    End Sub
#Region "SearchPanel"
    Sub DoitSql() Handles ColActionFields.SearchClick
        searchSQl()
    End Sub
    ''' <summary>
    ''' Rebinds the list to the view returned for the panel's SQL. BindData is not called, so the
    ''' sort state and move-button enabling stay as they were. On error the message is shown and the
    ''' previous view is kept.
    ''' </summary>
    Sub searchSQl()
        Try
            Me.DvwWindowsProgram = WindowsProgram.GetListWindowsProgram(ColActionFields.SQL)
        Catch ex As Exception
            clsMessageBox.MessageBoxOK(ex.Message, "Albatross Rss", Window.GetWindow(Me))
        End Try
    End Sub
    ''' <summary>
    ''' Rebuilds an empty criteria panel with the searchable fields.
    ''' </summary>
    Private Sub BtnSearch_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnSearch.Click
        SearchInit()
        statusSearchButton()
    End Sub
    Sub OpenQueries()
        IsLoadingQueries = True
        ClsQueryManiputation.OpenQueries(Me.CmbQueries, NameSelection)
        IsLoadingQueries = False
    End Sub
    ''' <summary>
    ''' Ignored before the control has loaded and while OpenQueries refills the combo. Index 0 means
    ''' no query, so the panel is cleared and the Filter-restricted full list is reloaded. Any other
    ''' entry rebuilds the fields, loads that query's saved criteria into ColActionFields and runs
    ''' it.
    ''' </summary>
    Private Sub CmbQueries_SelectionChanged(ByVal sender As Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles CmbQueries.SelectionChanged
        If Not Me.IsLoaded Or IsLoadingQueries Then
            Exit Sub
        End If
        statusSearchButton()
        If CmbQueries.SelectedIndex = 0 Then
            GrdSelection.Children.Clear()
            WindowsProgram.ResetList()
            WindowsProgram.DvwWindowsProgram.RowFilter = Filter
            BindData()
        Else
            SearchInit()
            Dim t As QueryItem = CmbQueries.SelectedItem
            ClsQueryManiputation.Open(t.Name, NameSelection, ColActionFields)
            searchSQl()
        End If
    End Sub
    ''' <summary>
    ''' Handles the panel's HideClick. It clears the criteria, returns the combo to its first entry
    ''' and reloads the full list. Setting SelectedIndex to 0 can itself fire
    ''' CmbQueries_SelectionChanged, which performs the same reload.
    ''' </summary>
    Private Sub SaveQuery() Handles ColActionFields.HideClick
        ColActionFields.ClearAll()
        CmbQueries.SelectedIndex = 0
        GrdSelection.Children.Clear()
        WindowsProgram.ResetList()
        WindowsProgram.DvwWindowsProgram.RowFilter = Filter
        BindData()
    End Sub
    ''' <summary>
    ''' Clears both criteria collections and defines ten searchable fields: seven text fields, a
    ''' group combo, Image Block as text, and Hidden as a boolean. Then AddCriteria runs and the
    ''' panel is built into GrdSelection.
    ''' </summary>
    Sub SearchInit()
        ColActionFields.AllFields.ClearAll()
        ColActionFields.ClearAll()

        Dim fields As ClsFieldsSearchCollection = New ClsFieldsSearchCollection
        Dim Field As ClsFieldsSearch

        Field = New ClsFieldsSearch
        Field.Name = "Name"
        Field.Caption = "Name"
        Field.TypeField = Commonlib.ETypeField.String_
        fields.Add(Field)

        Field = New ClsFieldsSearch
        Field.Name = "FileName"
        Field.Caption = "FileName"
        Field.TypeField = Commonlib.ETypeField.String_
        fields.Add(Field)

        Field = New ClsFieldsSearch
        Field.Name = "StartUpMap"
        Field.Caption = "Map Startup"
        Field.TypeField = Commonlib.ETypeField.String_
        fields.Add(Field)

        Field = New ClsFieldsSearch
        Field.Name = "Arguments"
        Field.Caption = "Arguments"
        Field.TypeField = Commonlib.ETypeField.String_
        fields.Add(Field)

        Field = New ClsFieldsSearch
        Field.Name = "Action"
        Field.Caption = "Action"
        Field.TypeField = Commonlib.ETypeField.String_
        fields.Add(Field)



        Field = New ClsFieldsSearch
        Field.Name = "InstallationFile"
        Field.Caption = "Instal file or Site"
        Field.TypeField = Commonlib.ETypeField.String_
        fields.Add(Field)

        Field = New ClsFieldsSearch
        Field.Name = "InstallationKey"
        Field.Caption = "Installation Key"
        Field.TypeField = Commonlib.ETypeField.String_
        fields.Add(Field)

        ' Group choices come from ClsGroups. Rows with a null GroupName are skipped, and each ID
        ' is kept as the GroupID's string form.
        Dim stl = New ArrayList()
        Dim gr = New Crm.ClsGroups
        Dim L As ClsTextID
        Dim i As Integer
        For i = 0 To gr.DvwGroups.Count - 1
            If IsDBNull(gr.DvwGroups(i)("GroupName")) = False Then
                L = New ClsTextID
                L.text = gr.DvwGroups(i)("GroupName")
                L.ID = gr.DvwGroups(i)("GroupID").ToString
                stl.Add(L)
            End If
        Next

        Field = New ClsFieldsSearch
        ' The group field name is qualified with "WindowsProgram.", unlike the other field names.
        Field.Name = "WindowsProgram.GroupID"
        Field.Caption = "Group"
        Field.TypeField = Commonlib.ETypeField.Combobox_
        Field.CmbValueList = stl
        fields.Add(Field)

        Field = New ClsFieldsSearch
        Field.Name = "ImageBlock"
        Field.Caption = "Image Block"
        Field.TypeField = Commonlib.ETypeField.String_
        fields.Add(Field)

        Field = New ClsFieldsSearch
        Field.Name = "Hidden"
        Field.Caption = "Hidden"
        Field.TypeField = Commonlib.ETypeField.Boolean_
        fields.Add(Field)


        ColActionFields.AllFields = fields
        ColActionFields.AddCriteria()

        ColActionFields.BuildScreen(Me.GrdSelection)
    End Sub
    ''' <summary>
    ''' Search panel model created with the control. WithEvents routes its Search, Hide, Save, Save
    ''' As and Delete clicks to the handlers here.
    ''' </summary>
    Private WithEvents ColActionFields As New CommonLib.ClsFieldsSearchActionCollection
    ''' <summary>
    ''' Overwrites the currently selected saved query with the panel's criteria.
    ''' </summary>
    Private Sub BtnQrySave_Click() Handles ColActionFields.ViewSaveClick
        Dim t As QueryItem = CmbQueries.SelectedItem
        ClsQueryManiputation.save(t.Name, NameSelection, ColActionFields)
    End Sub

    ''' <summary>
    ''' An empty answer, which is also what InputBox returns on cancel, skips saving. After a save
    ''' the combo is reloaded so the new name appears.
    ''' </summary>
    Private Sub BtnQrySaveAs_Click() Handles ColActionFields.ViewSaveAsClick
        Dim title As String = "Save"
        Dim result As String = InputBox("Name for Query", title)
        If Not result = "" Then
            ClsQueryManiputation.save(result, NameSelection, ColActionFields)
            OpenQueries()
        End If
    End Sub
    ''' <summary>
    ''' Deletes the selected saved query, clears the panel and refills the combo.
    ''' </summary>
    Private Sub BtnQryDelete_Click() Handles ColActionFields.ViewDeleteClick
        Dim t As QueryItem = CmbQueries.SelectedItem
        ClsQueryManiputation.DeleteQuery(t, NameSelection)
        GrdSelection.Children.Clear()
        OpenQueries()
    End Sub
#End Region

    Private Sub BtnDown_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnDown.Click
        CommandDown()
    End Sub
    Private Sub BtnUp_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnUp.Click
        CommandUp()
    End Sub

    ''' <summary>
    ''' Finds the selected row in the view by ID and swaps its Sequence with the row above. Each
    ''' change is written through a freshly fetched object, then the list is reloaded in Sequence
    ''' order with the selection one row up. Example: 5 above 3 becomes 3 and 5. With equal values 4
    ''' and 4, the moved row gets 3 and the other 4, so it now sorts first. The top row does not
    ''' move, and any exception, such as having no selection, is swallowed.
    ''' </summary>
    Public Sub CommandUp()
        Try
            Dim Row As DataRowView = CType(LstWindowsProgram.SelectedItem, DataRowView)
            Dim SelectedIndex As Integer = LstWindowsProgram.SelectedIndex

            Refresh.Refresh_WindowsProgram = True
            Dim i As Integer
            For i = 0 To DvwWindowsProgram.Count - 1
                If DvwWindowsProgram(i)("WindowProgramID") = Row.Item("WindowProgramID") Then
                    If Not i = 0 Then
                        Dim seq As Long = DvwWindowsProgram(i)("Sequence")
                        Dim seq2 As Long = DvwWindowsProgram(i - 1)("Sequence")
                        If seq = seq2 Then
                            seq2 = seq2 - 1
                        End If
                        Dim oMasterID = DvwWindowsProgram(i)("WindowProgramID")
                        Dim MasterID As Guid = CType(oMasterID, Guid)

                        Dim oMasterID2 = DvwWindowsProgram(i - 1)("WindowProgramID")
                        Dim MasterID2 As Guid = CType(oMasterID2, Guid)
                        Dim ProjectMain As Crm.ClsWindowsProgram = New Crm.ClsWindowsProgram
                        ProjectMain.Fetch(MasterID)
                        ProjectMain.Sequence = seq2
                        ProjectMain.Update()

                        ProjectMain.Fetch(MasterID2)
                        ProjectMain.Sequence = seq
                        ProjectMain.Update()
                        WindowsProgram.ResetList()
                        WindowsProgram.DvwWindowsProgram.RowFilter = Filter
                        BindData()
                        SelectRow(SelectedIndex - 1)
                        Exit For
                    End If
                End If
            Next
            statusButton()
        Catch ex As Exception
        End Try

    End Sub
    ''' <summary>
    ''' Mirror of CommandUp, swapping with the row below. Example: 2 and 7 become 7 and 2. With
    ''' equal values 5 and 5, the moved row gets 6 and the other 5. The last row does not move.
    ''' </summary>
    Public Sub CommandDown()
        Try
            Dim Row As DataRowView = CType(LstWindowsProgram.SelectedItem, DataRowView)
            Dim SelectedIndex As Integer = LstWindowsProgram.SelectedIndex
            Refresh.Refresh_WindowsProgram = True
            Dim i As Integer
            For i = 0 To DvwWindowsProgram.Count - 1
                If DvwWindowsProgram(i)("WindowProgramID") = Row.Item("WindowProgramID") Then
                    If Not i = DvwWindowsProgram.Count - 1 Then
                        Dim seq As Long = DvwWindowsProgram(i)("Sequence")
                        Dim seq2 As Long = DvwWindowsProgram(i + 1)("Sequence")
                        If seq = seq2 Then
                            seq2 = seq2 + 1
                        End If
                        Dim oMasterID = DvwWindowsProgram(i)("WindowProgramID")
                        Dim MasterID As Guid = CType(oMasterID, Guid)

                        Dim oMasterID2 = DvwWindowsProgram(i + 1)("WindowProgramID")
                        Dim MasterID2 As Guid = CType(oMasterID2, Guid)
                        Dim ProjectMain As Crm.ClsWindowsProgram = New Crm.ClsWindowsProgram
                        ProjectMain.Fetch(MasterID)
                        ProjectMain.Sequence = seq2
                        ProjectMain.Update()

                        ProjectMain.Fetch(MasterID2)
                        ProjectMain.Sequence = seq
                        ProjectMain.Update()
                        WindowsProgram.ResetList()
                        WindowsProgram.DvwWindowsProgram.RowFilter = Filter
                        BindData()
                        SelectRow(SelectedIndex + 1)
                        Exit For
                    End If
                End If
            Next
            statusButton()
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Changes only opacity; IsEnabled is set by BindData and the header sort. The last row dims
    ''' Down and the first row dims Up. With an empty list, SelectedIndex -1 equals Count - 1, so
    ''' Down is dimmed.
    ''' </summary>
    Sub statusButton()
        If Me.LstWindowsProgram.SelectedIndex = Me.LstWindowsProgram.Items.Count - 1 Then
            BtnDown.Opacity = 0.5
        Else
            BtnDown.Opacity = 1
        End If


        If Me.LstWindowsProgram.SelectedIndex = 0 Then
            BtnUp.Opacity = 0.5
        Else
            BtnUp.Opacity = 1
        End If

    End Sub

    ''' <summary>
    ''' Shows the wait cursor during the export of the selected record. Finally restores the cursor
    ''' even if the export throws.
    ''' </summary>
    Private Sub BtnExport_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnExport.Click
        If Me.IsRowSelected = False Then
            MsgBox("Select first a Row", MsgBoxStyle.Information)
            Exit Sub
        End If
        Dim WindowProgramID As Guid = SelectValue
        Dim export As Crm.ExportBuisiness = New Crm.ExportBuisiness
        System.Windows.Input.Mouse.OverrideCursor = System.Windows.Input.Cursors.Wait
        Try
            export.ExportWindowsProgram(WindowProgramID, True)
        Finally
            System.Windows.Input.Mouse.OverrideCursor = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' Connection.SelectConnection supplies the target connection string, and an empty result
    ''' cancels. Every selected row's ID is exported from the options.Database connection to the
    ''' target.
    ''' </summary>
    Private Sub BtnExportDatabase_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnExportDatabase.Click
        If Me.IsRowSelected = False Then
            MsgBox("Select first a Row", MsgBoxStyle.Information)
            Exit Sub
        End If
        Dim ListID As Generic.List(Of Guid) = New Generic.List(Of Guid)

        Dim ConnectionString As String = Connection.SelectConnection
        If Not ConnectionString = "" Then
            System.Windows.Input.Mouse.OverrideCursor = System.Windows.Input.Cursors.Wait

            For i = 0 To Me.LstWindowsProgram.SelectedItems.Count - 1
                Dim Row As DataRowView = LstWindowsProgram.SelectedItems(i)
                If Not Row Is Nothing Then
                    Dim oWindowProgramID = Row("WindowProgramID")
                    ListID.Add(CType(oWindowProgramID, Guid))
                End If
            Next
            Dim export As Crm.ExportBuisinessDataBase = New Crm.ExportBuisinessDataBase
            Try
                export.ExportWindowsProgram(ListID, Crm.ClsGlobal.ToConnectionstring(options.Database), ConnectionString)
            Finally
                System.Windows.Input.Mouse.OverrideCursor = Nothing
            End Try
        End If
    End Sub


    ''' <summary>
    ''' Collapsed rather than hidden, so the New button also gives up its layout space.
    ''' </summary>
    Public Sub HideButton()
        BtnNew.Visibility = Windows.Visibility.Collapsed
    End Sub

End Class
