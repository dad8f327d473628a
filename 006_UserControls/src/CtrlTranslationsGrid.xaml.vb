' A WPF user control that lists translation records in a ListView bound to a DataView taken from a
' Crm.ClsTranslations object. Records are added and edited in a modal ScrTranslationsDetail
' dialog, and removed through the shared business object. After each change the list is refreshed
' in one of two ways: if the search criteria hold SQL, the search runs again; otherwise the list
' is reset and the Filter string is applied again. A criteria panel built in SearchInit, together
' with saved queries stored under NameSelection, drives the SQL search. Set ConnectionString
' before calling initCtrl, because Translations stays Nothing until initCtrl runs.
Imports CommonLib
Imports NorviTia
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Input
Imports Microsoft.Win32

''' <summary>
''' Holds one business object, Translations, for list loading, fetching and deleting, and the view
''' currently bound to the list, DvwTranslations.
''' </summary>
Public Class GridTranslations

    ''' <summary>
    ''' New() builds the control and loads the saved queries.
    ''' </summary>
    Public Sub New(ConnectionString As String)

        ' Runs the parameterless constructor first, so the designer setup and the query loading
        ' happen before the connection string is stored; initCtrl must still be called.
        Me.New()

        ' Add any initialization after the InitializeComponent() call.
        _ConnectionString = ConnectionString

    End Sub
    Public Event SelectionChanged(ByVal TranslationsID As System.Guid)
    Public Event [NavigateClick](ByVal url As String, ByVal name As String, ByVal uniqueIdentifier As String, Parent As String, confirmation As Boolean)
    Public Event Click_AddNew()
    Public Event Click_Delete(ByVal RvSelected As DataRowView)
    Public Event Click_Update(ByVal RvSelected As DataRowView)
    ''' <summary>
    ''' When True, New, Update and Delete only raise Click_AddNew, Click_Update or Click_Delete and
    ''' return, leaving the dialog work and the deletion to the host.
    ''' </summary>
    Public Redirect As Boolean
    Public Event AddNew(ByVal TranslationsID As Guid)
    ''' <summary>
    ''' These two fields keep the last header sort, so a second click on the same column can reverse
    ''' it.
    ''' </summary>
    Dim CurrentSortField As String
    Dim CurrentSortDirection As String
    ''' <summary>
    ''' Handed to the detail dialog when a new record is created.
    ''' </summary>
    Public DefaulValues As New Collections.Hashtable
    ''' <summary>
    ''' Key under which the saved queries for this screen are opened, saved and deleted.
    ''' </summary>
    Dim NameSelection As Object = "Translations Screen"
    ''' <summary>
    ''' True while OpenQueries fills the combo, so CmbQueries_SelectionChanged ignores the selection
    ''' changes that filling causes.
    ''' </summary>
    Private IsLoadingQueries As Boolean
    ''' <summary>
    ''' Builds the business object, binds its view and selects the first row; it needs
    ''' ConnectionString to be set beforehand.
    ''' </summary>
    Public Sub initCtrl()

        Dim objTranslations As New Crm.ClsTranslations
        Translations = objTranslations

        objTranslations.ConnectionStringDatabase = ConnectionString

        BindData()

        SelectFirstRow()

    End Sub
    Public Property ConnectionString As String
        Get
            Return _ConnectionString
        End Get
        Set(value As String)
            _ConnectionString = value
        End Set
    End Property
    Private _ConnectionString As String

    ''' <summary>
    ''' The header's Tag holds the column name to sort on. A click on the column already sorted
    ''' ascending switches it to DESC; any other click sorts ASC. Example: clicking Name gives "Name
    ''' ASC", clicking it again gives "Name DESC", a third click gives "Name ASC", and clicking
    ''' another column then starts at ASC.
    ''' </summary>
    Private Sub GridViewColumnHeader_Click(sender As Object, e As RoutedEventArgs)

        Dim myHeader As GridViewColumnHeader = CType(e.OriginalSource, GridViewColumnHeader)
        Dim strField As String
        Dim direction As String = ""

        strField = myHeader.Tag
        If strField = CurrentSortField And CurrentSortDirection = "ASC" Then
            direction = "DESC"
        Else
            direction = "ASC"
        End If
        CurrentSortDirection = direction
        CurrentSortField = strField

        Me.DvwTranslations.Sort = strField & " " & direction

    End Sub
    ''' <summary>
    ''' The getter recomputes the value from SelectedIndex every time, so a value passed to the
    ''' setter is overwritten on the next read.
    ''' </summary>
    Public Property IsRowSelected() As Boolean
        Get
            If LstTranslations.SelectedIndex = -1 Then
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
    Private _IsRowSelected As Boolean

    ''' <summary>
    ''' Reads TranslationsID from the selected row and caches it. With no row selected, the getter
    ''' returns whatever was cached or set last.
    ''' </summary>
    Public Property SelectValue() As Guid
        Get
            Dim rv As DataRowView = LstTranslations.SelectedItem
            If Not rv Is Nothing Then
                _SelectValue = rv.Item("TranslationsID")
            End If
            Return Me._SelectValue
        End Get
        Set(ByVal Value As Guid)
            Me._SelectValue = Value
        End Set
    End Property
    Private _SelectValue As Guid

    ''' <summary>
    ''' Returns SelectedIndex, which is -1 when nothing is selected; the setter does nothing.
    ''' </summary>
    Public Property GetSelectedRows() As Object
        Get
            Return LstTranslations.SelectedIndex
        End Get
        Set(value As Object)

        End Set
    End Property
    ''' <summary>
    ''' Returns True when at least one row existed to select.
    ''' </summary>
    Public Function SelectFirstRow() As Boolean

        If DvwTranslations.Count > 0 Then
            SelectRow(0)
            Return True
        End If
        Return False

    End Function
    ''' <summary>
    ''' Sets the selection by index, then scrolls the selected row into view.
    ''' </summary>
    Public Sub SelectRow(Row As Integer)

        LstTranslations.SelectedIndex = Row
        Dim rv As DataRowView = LstTranslations.SelectedItem
        LstTranslations.ScrollIntoView(rv)

    End Sub
    ''' <summary>
    ''' InitializeComponent must run first so that CmbQueries exists for OpenQueries. Selection
    ''' events fired during construction are ignored because IsLoaded is still False.
    ''' </summary>
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        OpenQueries()
        statusSearchButton()

        ' Add any initialization after the InitializeComponent() call.

    End Sub
    ''' <summary>
    ''' Passes the selected query's Editable flag to the criteria collection; if no query is
    ''' selected, nothing changes.
    ''' </summary>
    Public Sub statusSearchButton()
        Dim objQuery As QueryItem = CType(CmbQueries.SelectedItem, QueryItem)
        If objQuery Is Nothing Then Exit Sub
        ColActionFields.statusSearchButton(objQuery.Editable)
    End Sub
    ''' <summary>
    ''' Assigning through this property also resets the list's DataContext, so only an assignment
    ''' here actually rebinds the list.
    ''' </summary>
    Public Property DvwTranslations() As DataView
        Get
            Return Me._DvwTranslations
        End Get
        Set(ByVal Value As DataView)
            Me._DvwTranslations = Value
            LstTranslations.DataContext = _DvwTranslations
        End Set
    End Property
    Public Property Translations() As Crm.ClsTranslations
        Get
            Return Me._Translations
        End Get
        Set(ByVal Value As Crm.ClsTranslations)
            Me._Translations = Value
        End Set
    End Property

    ''' <summary>
    ''' Points the list at the business object's current view, including whatever RowFilter that
    ''' view carries.
    ''' </summary>
    Public Function BindData() As Boolean

        DvwTranslations = Translations.DvwTranslations

    End Function
    ''' <summary>
    ''' Stores the filter so that each later non-SQL refresh (after add, update or delete, or a
    ''' combo reset) applies it again.
    ''' </summary>
    Public Function BindDataFilter(ByVal Filter As String) As Boolean

        _Filter = Filter

        Translations.DvwTranslations.RowFilter = Filter
        DvwTranslations = Translations.DvwTranslations

    End Function
    ''' <summary>
    ''' The dialog reports a confirmed save by setting Tag to "OK"; a cancel leaves the list and
    ''' selection untouched. After a save, the last row of the business object's view is selected,
    ''' and AddNew carries the ID the dialog reports.
    ''' </summary>
    Public Sub AddNewRecord()
        Dim ScrTranslations As New ScrTranslationsDetail
        ScrTranslations.Translations = Translations
        ScrTranslations.DefaulValues = DefaulValues
        ScrTranslations.StatusAddNew()
        ScrTranslations.Owner = Window.GetWindow(Me)
        ScrTranslations.ShowDialog()
        If ScrTranslations.Tag = "OK" Then
            If ColActionFields.SQL <> "" Then
                searchSQl()
            Else
                Translations.ResetList()
                Translations.DvwTranslations.RowFilter = Filter
                BindData()
            End If
            SelectRow(Me.Translations.DvwTranslations.Count - 1)
            RaiseEvent AddNew(ScrTranslations.TranslationsID)
        End If
    End Sub

    ''' <summary>
    ''' With Redirect set, only Click_AddNew is raised.
    ''' </summary>
    Private Sub NewClick(sender As Object, e As RoutedEventArgs) Handles BtnNew.Click
        If Redirect Then
            RaiseEvent Click_AddNew()
            Exit Sub
        End If
        AddNewRecord()
    End Sub

    ''' <summary>
    ''' Scans the bound view row by row and selects the first row whose TranslationsID matches. If
    ''' no row matches, the selection is kept; unlike SelectRow, this method does not scroll.
    ''' </summary>
    Public Sub SelectRowByID(ByVal TranslationsID As Guid)

        For i As Integer = 0 To DvwTranslations.Count - 1

            If CType(DvwTranslations(i)("TranslationsID"), Guid) = TranslationsID Then
                LstTranslations.SelectedItem = DvwTranslations(i)
                Exit For
            End If

        Next

    End Sub
    ''' <summary>
    ''' The sender is a row icon whose Tag holds that row's TranslationsID. The row is reselected
    ''' only when it differs from the current selection, so a click inside an existing
    ''' multi-selection keeps the selection. Any exception, such as a Tag that is not a Guid, is
    ''' swallowed and leaves the selection as it was.
    ''' </summary>
    Public Sub SelectRecordPicture(sender As Object)

        Try
            Dim oPicture As Image = sender
            Dim rvSelectedNow As DataRowView

            rvSelectedNow = CType(LstTranslations.SelectedItem, DataRowView)

            If rvSelectedNow Is Nothing Then
                SelectRowByID(oPicture.Tag)
                Exit Sub
            Else
                If Crm.ClsGuid.ToGuid(CType(rvSelectedNow("TranslationsID"), Guid)) <> Crm.ClsGuid.ToGuid(CType(oPicture.Tag, Guid)) Then
                    SelectRowByID(oPicture.Tag)
                End If
            End If
        Catch
        End Try

    End Sub
    ''' <summary>
    ''' Selects the icon's row before editing, so UpdateRecord acts on the row that was clicked.
    ''' </summary>
    Public Sub UpdateRecordIcon(sender As Object, e As MouseButtonEventArgs)

        SelectRecordPicture(sender)

        UpdateRecord()

    End Sub
    ''' <summary>
    ''' If more than one row is selected, each record is confirmed once as a group, then fetched
    ''' into a new ClsTranslations and deleted one by one, and the list is refreshed; this path
    ''' raises no Click_Delete. With one or no row selected, the icon's row is selected and
    ''' DeleteRecord takes over, with its own confirmation.
    ''' </summary>
    Public Sub DeleteRecordIcon(sender As Object, e As MouseButtonEventArgs)
        Dim listID As New List(Of Guid)
        For i As Integer = 0 To LstTranslations.SelectedItems.Count - 1
            Dim rvNow As DataRowView = LstTranslations.SelectedItems(i)
            If Not rvNow Is Nothing Then
                listID.Add(CType(rvNow("TranslationsID"), Guid))
            End If
        Next
        If listID.Count > 1 Then
            If clsMessageBox.MessageBoxYesNo("Do you want to delete the selected records " & listID.Count.ToString, "Delete Multiple Records", Window.GetWindow(Me)) Then
                For i As Integer = 0 To listID.Count - 1

                    Dim objTranslations As New Crm.ClsTranslations
                    objTranslations.Fetch(listID(i))
                    objTranslations.Delete()
                Next
                If ColActionFields.SQL <> "" Then
                    searchSQl()
                Else
                    Translations.ResetList()
                    Translations.DvwTranslations.RowFilter = Filter
                    BindData()
                End If
            End If
        Else
            SelectRecordPicture(sender)
            DeleteRecord()
        End If
    End Sub
    Public Property FilterValue() As Integer
        Get
            Return Me._FilerValue
        End Get
        Set(ByVal Value As Integer)
            Me._FilerValue = Value
        End Set
    End Property
    Private _FilerValue As Integer
    ''' <summary>
    ''' This filter text is reapplied as RowFilter on every refresh that does not go through SQL.
    ''' </summary>
    Public Property Filter() As String
        Get
            Return Me._Filter
        End Get
        Set(ByVal Value As String)
            Me._Filter = Value
        End Set
    End Property
    Private _Filter As String
    ''' <summary>
    ''' The selected index is remembered before the dialog opens and selected again afterwards, even
    ''' when the dialog is cancelled, so the cursor stays at the same position. With Redirect set,
    ''' the selected row is passed on as it is, possibly Nothing.
    ''' </summary>
    Public Sub UpdateRecord()

        If Redirect Then
            Dim rvSelected As DataRowView = CType(LstTranslations.SelectedItem, DataRowView)
            RaiseEvent Click_Update(rvSelected)
            Exit Sub
        Else

            If IsRowSelected = False Then
                MsgBox("Select first a Row", MsgBoxStyle.Information)
                Exit Sub
            End If

            Dim intRow As Integer = CType(GetSelectedRows, Integer)
            ' The record edited is the selected row, read through SelectValue.
            Dim valSelectedValue As Guid = SelectValue

            Dim ScrTranslations As New ScrTranslationsDetail
            ScrTranslations.Translations = Translations
            ScrTranslations.StatusUpdate(valSelectedValue)
            ScrTranslations.Owner = Window.GetWindow(Me)
            ScrTranslations.ShowDialog()
            If ScrTranslations.Tag = "OK" Then
                If ColActionFields.SQL <> "" Then
                    searchSQl()
                Else
                    Translations.ResetList()
                    Translations.DvwTranslations.RowFilter = Filter
                    BindData()
                End If
            End If
            SelectRow(intRow)
        End If

    End Sub
    ''' <summary>
    ''' Fetches the selected record into the shared Translations object so that its Name can appear
    ''' in the confirmation. If Delete fails, its ErrorMessage is shown and the list is not
    ''' refreshed. After a success, SaveAll runs and Refresh.Refresh_Translations is set to True
    ''' before the list reloads.
    ''' </summary>
    Public Sub DeleteRecord()

        If Redirect Then
            Dim rvSelected As DataRowView = CType(LstTranslations.SelectedItem, DataRowView)
            RaiseEvent Click_Delete(rvSelected)
            Exit Sub
        Else

            Dim valSelectedValue As Guid = SelectValue
            Translations.Fetch(valSelectedValue)

            If clsMessageBox.MessageBoxYesNo("Do you want to delete the current record " & Translations.Name & "?", "Albatross Rss", Window.GetWindow(Me)) Then
                Dim intSelectedPos As Integer = LstTranslations.SelectedIndex
                If Translations.Delete() = False Then
                    MsgBox(Translations.ErrorMessage)
                    Exit Sub
                End If
                Translations.SaveAll()
                Refresh.Refresh_Translations = True
                If ColActionFields.SQL <> "" Then
                    searchSQl()
                Else
                    Translations.ResetList()
                    Translations.DvwTranslations.RowFilter = Filter
                    BindData()
                End If

                ' Selects the row above the deleted one when there is one: deleting row 5 selects
                ' row 4, while deleting row 0 or row 1 selects row 0. An empty list gets no
                ' selection.
                If Translations.DvwTranslations.Count > 0 Then
                    If intSelectedPos - 1 > 0 Then
                        SelectRow(intSelectedPos - 1)
                    Else
                        SelectRow(0)
                    End If
                End If

            End If
        End If
    End Sub
    Private _Translations As Crm.ClsTranslations
    Private _DvwTranslations As DataView
    ''' <summary>
    ''' Stored and returned only; nothing shown in this class reads it.
    ''' </summary>
    Private _UniqueIdentifier As String = ""
    Public Property UniqueIdentifier() As String
        Get
            Return Me._UniqueIdentifier
        End Get
        Set(ByVal Value As String)
            Me._UniqueIdentifier = Value
        End Set
    End Property
    '' Gridview controller
    Private Sub LstTranslations_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles LstTranslations.SelectionChanged

        Dim intValue As Integer = CType(GetSelectedRows, Integer)
        Dim valSelectedValue As Guid = SelectValue

        RaiseEvent SelectionChanged(valSelectedValue)

    End Sub
    ''' <summary>
    ''' Leaves fixed margins around the list: 800 by 600 gives a list 765 wide and 540 high.
    ''' </summary>
    Public Sub setHeigtWidth(ByVal height As Integer, ByVal width As Integer)
        LstTranslations.Width = width - 35
        LstTranslations.Height = height - 60
    End Sub
    ''' <summary>
    ''' Sums the Width of each column header, so each column's header must be a
    ''' GridViewColumnHeader; the stored value from the setter is never returned.
    ''' </summary>
    Public Property IdealWidth As Integer
        Get
            Dim intWidth As Integer

            Dim myGridView As GridView = CType(LstTranslations.View, GridView)
            For Each column As GridViewColumn In myGridView.Columns
                Dim headerNow As GridViewColumnHeader = CType(column.Header, GridViewColumnHeader)

                intWidth += headerNow.Width

            Next
            Return intWidth
        End Get
        Set(value As Integer)
            _IdealWidth = value
        End Set
    End Property
    Private _IdealWidth As Integer

    ''' <summary>
    ''' Adds about 13.89 for each column plus one. Example: five columns with a total header width
    ''' of 400 give 400 + 6 × 13.89 = 483.3, which becomes 483 as an Integer. Any result below 300
    ''' is raised to 350, while results from 300 to 349 are kept as they are.
    ''' </summary>
    Public Function GetIdealWidth() As Integer
        Dim myGridViewGridView As GridView = CType(LstTranslations.View, GridView)
        GetIdealWidth = IdealWidth + (myGridViewGridView.Columns.Count + 1) * 13.88888889
        If GetIdealWidth < 300 Then
            GetIdealWidth = 350
        End If
    End Function
    ''' <summary>
    ''' Goes through UpdateRecord, so Redirect applies to double-clicks as well.
    ''' </summary>
    Private Sub LstTranslations_MouseDoubleClick(sender As Object, e As MouseButtonEventArgs) Handles LstTranslations.MouseDoubleClick
        UpdateRecord()
    End Sub
    Private Sub GridTranslations_SizeChanged(sender As Object, e As SizeChangedEventArgs) Handles Me.SizeChanged
    End Sub
    '' End gridview controller

    Public Sub DoitSql() Handles ColActionFields.SearchClick
        searchSQl()
    End Sub
    ''' <summary>
    ''' Replaces the bound view with the view returned for the current criteria SQL.
    ''' </summary>
    Public Sub searchSQl()
        Try

            ' If the query fails, the error is reported and the list keeps its previous view.
            DvwTranslations = Translations.GetListTranslations(ColActionFields.SQL)

        Catch ex As Exception
            clsMessageBox.MessageBoxOK(ex.Message, "Albatross Rss", Window.GetWindow(Me))
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds the criteria panel from scratch, then updates the search button for the selected
    ''' query.
    ''' </summary>
    Private Sub BtnSearch_Click(sender As Object, e As RoutedEventArgs) Handles BtnSearch.Click

        SearchInit()
        statusSearchButton()

    End Sub
    ''' <summary>
    ''' Sets the guard flag around the fill, so programmatic selection changes do not trigger a
    ''' search.
    ''' </summary>
    Public Sub OpenQueries()

        IsLoadingQueries = True
        ClsQueryManiputation.OpenQueries(CmbQueries, NameSelection)
        IsLoadingQueries = False

    End Sub
    ''' <summary>
    ''' Ignored before the control has loaded and while the combo is being filled. Index 0 stands
    ''' for "no saved query": the criteria panel is cleared and the full list is shown with Filter
    ''' applied. Any other entry rebuilds the fields, opens the saved query by name into
    ''' ColActionFields and runs its SQL.
    ''' </summary>
    Private Sub CmbQueries_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles CmbQueries.SelectionChanged

        If Not Me.IsLoaded Or IsLoadingQueries Then Exit Sub
        statusSearchButton()
        If CmbQueries.SelectedIndex = 0 Then
            GrdSelection.Children.Clear()
            Translations.ResetList()
            Translations.DvwTranslations.RowFilter = Filter
            BindData()
            Exit Sub
        End If
        SearchInit()
        Dim objQuery As QueryItem = CType(CmbQueries.SelectedItem, QueryItem)

        ClsQueryManiputation.Open(objQuery.Name, NameSelection, ColActionFields)
        searchSQl()

    End Sub

#Region " Handles on query manipulation "

    ''' <summary>
    ''' Clears the criteria and resets the combo to index 0, then reloads the unfiltered-by-SQL
    ''' list. Setting the combo to index 0 can also raise its SelectionChanged handler, which
    ''' performs the same reset.
    ''' </summary>
    Private Sub SaveQuery() Handles ColActionFields.HideClick

        ColActionFields.ClearAll()
        CmbQueries.SelectedIndex = 0
        GrdSelection.Children.Clear()
        Translations.ResetList()
        Translations.DvwTranslations.RowFilter = Filter
        BindData()

    End Sub
#End Region
    ''' <summary>
    ''' Defines which columns can be searched, with their captions and types; a new searchable
    ''' column needs another block here. AllFields must be assigned before AddCriteria and
    ''' BuildScreen, which render the criteria into GrdSelection.
    ''' </summary>
    Public Sub SearchInit()

        ColActionFields.AllFields.ClearAll()
        ColActionFields.ClearAll()

        '' Set visable field and speed of search
        Dim objCollection As New ClsFieldsSearchCollection
        Dim Field As ClsFieldsSearch
        Field = New ClsFieldsSearch
        Field.Name = "Name"
        Field.Caption = "Language"
        Field.TypeField = ETypeField.String_
        objCollection.Add(Field)

        Field = New ClsFieldsSearch
        Field.Name = "TransNext"
        Field.Caption = "Next"
        Field.TypeField = ETypeField.String_
        objCollection.Add(Field)

        Field = New ClsFieldsSearch
        Field.Name = "TransRefresh"
        Field.Caption = "Refresh"
        Field.TypeField = ETypeField.String_
        objCollection.Add(Field)

        Field = New ClsFieldsSearch
        Field.Name = "TransAllRead"
        Field.Caption = "All Read"
        Field.TypeField = ETypeField.String_
        objCollection.Add(Field)

        Field = New ClsFieldsSearch
        Field.Name = "TransOpen"
        Field.Caption = "Open"
        Field.TypeField = ETypeField.String_
        objCollection.Add(Field)

        Field = New ClsFieldsSearch
        Field.Name = "TransClose"
        Field.Caption = "Close"
        Field.TypeField = ETypeField.String_
        objCollection.Add(Field)

        Field = New ClsFieldsSearch
        Field.Name = "TransOrigninal"
        Field.Caption = "Original"
        Field.TypeField = ETypeField.String_
        objCollection.Add(Field)

        Field = New ClsFieldsSearch
        Field.Name = "TransRead"
        Field.Caption = "Read"
        Field.TypeField = ETypeField.String_
        objCollection.Add(Field)

        Field = New ClsFieldsSearch
        Field.Name = "TransSearch"
        Field.Caption = "Search"
        Field.TypeField = ETypeField.String_
        objCollection.Add(Field)

        Field = New ClsFieldsSearch
        Field.Name = "TransBack"
        Field.Caption = "Back"
        Field.TypeField = ETypeField.String_
        objCollection.Add(Field)

        Field = New ClsFieldsSearch
        Field.Name = "TransBigger"
        Field.Caption = "Bigger"
        Field.TypeField = ETypeField.String_
        objCollection.Add(Field)

        Field = New ClsFieldsSearch
        Field.Name = "TransSmaller"
        Field.Caption = "Smaller"
        Field.TypeField = ETypeField.String_
        objCollection.Add(Field)

        Field = New ClsFieldsSearch
        Field.Name = "TransHome"
        Field.Caption = "Home"
        Field.TypeField = ETypeField.String_
        objCollection.Add(Field)

        Field = New ClsFieldsSearch
        Field.Name = "TransFind"
        Field.Caption = "Find"
        Field.TypeField = ETypeField.String_
        objCollection.Add(Field)

        Field = New ClsFieldsSearch
        Field.Name = "TransAllReadMessage"
        Field.Caption = "Alll Read Msgbox"
        Field.TypeField = ETypeField.String_
        objCollection.Add(Field)

        Field = New ClsFieldsSearch
        Field.Name = "TransAddToReader"
        Field.Caption = "Add to Reader"
        Field.TypeField = ETypeField.String_
        objCollection.Add(Field)

        Field = New ClsFieldsSearch
        Field.Name = "TransNextRss"
        Field.Caption = "Next Rss"
        Field.TypeField = ETypeField.String_
        objCollection.Add(Field)

        Field = New ClsFieldsSearch
        Field.Name = "TransPreviousRss"
        Field.Caption = "Previous Rss"
        Field.TypeField = ETypeField.String_
        objCollection.Add(Field)


        Field = New ClsFieldsSearch
        Field.Name = "TransNextTen"
        Field.Caption = "Next 10"
        Field.TypeField = ETypeField.String_
        objCollection.Add(Field)

        ColActionFields.AllFields = objCollection

        ColActionFields.AddCriteria()
        ColActionFields.BuildScreen(GrdSelection)

    End Sub


    ''' <summary>
    ''' WithEvents lets the Handles clauses above receive the collection's button events. Its SQL
    ''' property decides, on each refresh, whether the search runs again or the list is reset.
    ''' </summary>
    Private WithEvents ColActionFields As ClsFieldsSearchActionCollection = New ClsFieldsSearchActionCollection

    ''' <summary>
    ''' Overwrites the query that is currently selected in the combo, under that query's name.
    ''' </summary>
    Private Sub BtnQrySave_Click() Handles ColActionFields.ViewSaveClick
        Dim objQuery As QueryItem = CType(CmbQueries.SelectedItem, QueryItem)
        ClsQueryManiputation.save(objQuery.Name, NameSelection, ColActionFields)
    End Sub
    ''' <summary>
    ''' Cancelling InputBox yields an empty name, so nothing is saved. After a save the combo is
    ''' reloaded so the new name appears.
    ''' </summary>
    Private Sub BtnQrySaveAs_Click() Handles ColActionFields.ViewSaveAsClick
        Dim name As String = InputBox("Name for Query", "Save")
        If name <> "" Then
            ClsQueryManiputation.save(name, NameSelection, ColActionFields)
            OpenQueries()
        End If
    End Sub
    ''' <summary>
    ''' Removes the selected saved query, clears its criteria from the panel and reloads the combo.
    ''' </summary>
    Private Sub BtnQryDelete_Click() Handles ColActionFields.ViewDeleteClick
        Dim objQuery As QueryItem = CType(CmbQueries.SelectedItem, QueryItem)

        ClsQueryManiputation.DeleteQuery(objQuery, NameSelection)

        GrdSelection.Children.Clear()
        OpenQueries()
    End Sub
    ''' <summary>
    ''' Exports only the single record that SelectValue returns. The wait cursor is cleared in
    ''' Finally, so an exception during export does not leave it set.
    ''' </summary>
    Private Sub BtnExport_Click(sender As Object, e As RoutedEventArgs) Handles BtnExport.Click
        If IsRowSelected = False Then
            MsgBox("Select first a Row", MsgBoxStyle.Information)
            Exit Sub
        End If

        Dim valSelectedValue As Guid = SelectValue

        Dim objExport As New Crm.ExportBuisiness

        Mouse.OverrideCursor = Cursors.Wait

        Try
            objExport.ExportTranslations(valSelectedValue, True)
        Finally
            Mouse.OverrideCursor = Nothing
        End Try

    End Sub
    ''' <summary>
    ''' Connection.SelectConnection supplies the target connection string; an empty string ends the
    ''' method with no export. Every selected row's ID is collected and exported from the options
    ''' database to that target.
    ''' </summary>
    Private Sub BtnExportDatabase_Click(sender As Object, e As RoutedEventArgs) Handles BtnExportDatabase.Click
        If IsRowSelected = False Then
            MsgBox("Select first a Row", MsgBoxStyle.Information)
            Exit Sub
        End If
        Dim listID As New List(Of Guid)

        Dim strConnectionstring As String = Connection.SelectConnection
        If strConnectionstring <> "" Then
            Mouse.OverrideCursor = Cursors.Wait
            For i As Integer = 0 To LstTranslations.SelectedItems.Count - 1
                Dim rvNow As DataRowView = LstTranslations.SelectedItems(i)
                If Not rvNow Is Nothing Then
                    listID.Add(CType(rvNow("TranslationsID"), Guid))
                End If
            Next
            Dim objExport As New Crm.ExportBuisinessDataBase
            Try
                objExport.ExportTranslations(listID, Crm.ClsGlobal.ToConnectionstring(options.Database), strConnectionstring)
            Finally
                Mouse.OverrideCursor = Nothing
            End Try
        End If

    End Sub
    ''' <summary>
    ''' Hides only the New button; records can still be added through AddNewRecord.
    ''' </summary>
    Public Sub HideButton()
        BtnNew.Visibility = Visibility.Collapsed
    End Sub

End Class
