' A WPF list control that shows click registration rows from a DataView held by a
' ClsClickRegistration object, sorts them by column header, and lets the user add, edit, delete
' and search rows. The parameterless constructor loads the saved queries into CmbQueries and sets
' the search button state; initCtrl must then run (after ConnectionString is set) to create the
' data object and bind its view, since ClickRegistration stays Nothing until initCtrl or the host
' assigns it. Add, update and delete either open ScrClickRegistrationDetail modally or, when
' Redirect is True, raise Click_AddNew, Click_Update or Click_Delete for the host to handle. After
' each change the list is reloaded by rerunning the current search SQL from ColActionFields, or,
' when there is none, by resetting the list and reapplying Filter. The first entry of CmbQueries
' stands for no saved query.
Imports System.Data.SqlClient
Imports System.Windows
Imports System.Windows.Controls
Imports Crm
Imports CommonLib
Imports NorviTia
Imports System.ComponentModel

Partial Public Class GridClickRegistration
    Public Event NavigateClick(ByVal url As String, ByVal name As String, _
                               ByVal uniqueIdentifier As String, ByVal Parent As String, ByVal confirmation As Boolean)


    Public Event SelectionChanged(ByVal ClickRegestrationID As Long)

    Public Event Click_AddNew()

    Public Event Click_Delete(ByVal RvSelected As DataRowView)

    Public Event Click_Update(ByVal RvSelected As DataRowView)

    ''' <summary>
    ''' When True, New, Update and Delete actions are handed to the host through the Click_ events
    ''' instead of opening the detail screen here.
    ''' </summary>
    Public Redirect As Boolean
    Public Event AddNew(ByVal ClickRegestrationID As Long)

    ''' <summary>
    ''' Remember the last sorted column and direction so that a second click on the same header
    ''' flips the sort order.
    ''' </summary>
    Private CurrentSortField As String
    Private CurrentSortDirection As String
    ''' <summary>
    ''' Passed to the detail screen as starting values when a record is added.
    ''' </summary>
    Public DefaulValues As Hashtable = New Hashtable
    ''' <summary>
    ''' Key under which ClsQueryManiputation stores and loads the saved queries of this screen.
    ''' </summary>
    Private NameSelection As Object = "ClickRegistration Screen"

    ''' <summary>
    ''' True while the query combo is being refilled, so CmbQueries_SelectionChanged ignores the
    ''' selection changes the reload causes.
    ''' </summary>
    Private IsLoadingQueries As Boolean

    ''' <summary>
    ''' The connection string is copied onto the data object here, so it must be set before this
    ''' call; afterwards the view is bound and the first row selected if there is one.
    ''' </summary>
    Public Sub initCtrl()
        Dim ClsC As New ClsClickRegistration
        ClickRegistration = ClsC
        ClsC.ConnectionStringDatabase = ConnectionString

        BindData()
        SelectFirstRow()

    End Sub
    Public Property ConnectionString() As String
    Public Sub New(ByVal ConnectionString As String)
        ' New() builds the control and loads the saved queries.
        Me.New()
        Me.ConnectionString = ConnectionString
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
    ''' Sort the GridView
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub GridViewColumnHeader_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)

        ' The header Tag holds the DataView column name: clicking ItemName sorts "ItemName ASC",
        ' clicking it again gives "ItemName DESC", a third click returns to ASC, and clicking any
        ' other column starts at ASC.
        Dim column As System.Windows.Controls.GridViewColumnHeader = CType(e.OriginalSource, System.Windows.Controls.GridViewColumnHeader)
        Dim sortBy As String
        Dim newSortDirection As String = ""

        sortBy = CStr(column.Tag)

        If (sortBy = CurrentSortField) And (CurrentSortDirection = "ASC") Then
            newSortDirection = "DESC"
        Else
            newSortDirection = "ASC"
        End If
        CurrentSortDirection = newSortDirection
        CurrentSortField = sortBy

        DvwClickRegistration.Sort = sortBy & " " & newSortDirection

    End Sub

    Private _IsRowSelected As Boolean
    ''' <summary>
    ''' The getter recomputes the flag from SelectedIndex on every read, so a value passed to the
    ''' setter lasts only until the next read.
    ''' </summary>
    Public Property IsRowSelected() As Boolean
        Get
            If LstClickRegistration.SelectedIndex = -1 Then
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

    Private _SelectValue As Long
    ''' <summary>
    ''' Returns the ID of the selected row; when nothing is selected it returns whatever was last
    ''' read or set rather than zero.
    ''' </summary>
    Public Property SelectValue() As Long
        Get
            Dim RvSelected As DataRowView = CType(Me.LstClickRegistration.SelectedItem, DataRowView)
            If Not RvSelected Is Nothing Then
                _SelectValue = CLng(RvSelected("ClickRegestrationID"))
            End If

            Return _SelectValue
        End Get
        Set(ByVal value As Long)
            _SelectValue = value
        End Set
    End Property
    ''' <summary>
    ''' Returns SelectedIndex as an Object, -1 when no row is selected; the setter does nothing.
    ''' </summary>
    Public Property GetSelectedRows()
        Get
            Return Me.LstClickRegistration.SelectedIndex
        End Get
        Set(ByVal value)

        End Set
    End Property

    Public Function SelectFirstRow() As Boolean

        If DvwClickRegistration.Count > 0 Then
            SelectRow(0)
            Return True
        End If
        Return False

    End Function
    ''' <summary>
    ''' Selects by position in the current (sorted, filtered) view and scrolls that row into sight.
    ''' </summary>
    Public Sub SelectRow(ByVal Row As Integer)

        LstClickRegistration.SelectedIndex = Row
        Dim RvSelected As DataRowView = CType(Me.LstClickRegistration.SelectedItem, DataRowView)


        LstClickRegistration.ScrollIntoView(RvSelected)

    End Sub

    ''' <summary>
    ''' statusSearchButton reads the selected query, so it expects OpenQueries to leave a QueryItem
    ''' selected in the combo.
    ''' </summary>
    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        OpenQueries()
        statusSearchButton()
    End Sub
    ''' <summary>
    ''' Lets ColActionFields enable or disable its search controls according to whether the current
    ''' query is editable.
    ''' </summary>
    Public Sub statusSearchButton()
        Dim Qi As QueryItem
        Qi = CType(CmbQueries.SelectedItem, QueryItem)
        ColActionFields.statusSearchButton(Qi.Editable)
    End Sub

    ''' <summary>
    ''' Bind the Gridview
    ''' </summary>
    ''' <remarks></remarks>
    Private _DvwClickRegistration As DataView
    ''' <summary>
    ''' Assigning a view also sets it as the list's DataContext, so every assignment rebinds the
    ''' grid.
    ''' </summary>
    Public Property DvwClickRegistration() As DataView
        Get
            Return _DvwClickRegistration
        End Get
        Set(ByVal value As DataView)
            _DvwClickRegistration = value
            LstClickRegistration.DataContext = _DvwClickRegistration
        End Set
    End Property

    Private _ClickRegistration As ClsClickRegistration
    Public Property ClickRegistration() As ClsClickRegistration
        Get
            Return _ClickRegistration
        End Get
        Set(ByVal value As ClsClickRegistration)
            _ClickRegistration = value
        End Set
    End Property

    ''' <summary>
    ''' Pulls the current view from the data object; the property setter then rebinds the list.
    ''' </summary>
    Public Function BindData() As Boolean

        DvwClickRegistration = ClickRegistration.DvwClickRegistration

    End Function
    ''' <summary>
    ''' Bind the Gridview with the filter
    ''' </summary>
    ''' <remarks></remarks>
    Public Function BindDataFilter(ByVal Filter As String) As Boolean
        ' The filter is stored so that later reloads after add, update or delete reapply it.
        _Filter = Filter
        ClickRegistration.DvwClickRegistration.RowFilter = Filter
        DvwClickRegistration = ClickRegistration.DvwClickRegistration
    End Function


    Private _FilerValue As Integer
    Public Property FilterValue() As Integer
        Get
            Return _FilerValue
        End Get
        Set(ByVal value As Integer)
            _FilerValue = value
        End Set
    End Property

    Private _Filter As String
    Public Property Filter() As String
        Get
            Return _Filter
        End Get
        Set(ByVal value As String)
            _Filter = value
        End Set
    End Property

#Region "Add"
    ''' <summary>
    ''' Create a new Record. Open the DetailScreen (Edit Mode), when you add a new record
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub AddNewRecord()
        ' The detail screen works on the same data object as this list; a Tag of "OK" after the
        ' modal dialog closes means the record was saved.
        Dim Scr As New ScrClickRegistrationDetail
        Scr.ClickRegistration = ClickRegistration
        Scr.DefaulValues = DefaulValues
        Scr.StatusAddNew()
        Scr.Owner = Window.GetWindow(Me)
        Scr.ShowDialog()

        If Scr.Tag = "OK" Then
            If ColActionFields.SQL <> "" Then
                searchSQl()
            Else
                ClickRegistration.ResetList()
                ClickRegistration.DvwClickRegistration.RowFilter = Filter
                BindData()
            End If

            ' Selects the last row of the reloaded view; on an empty view the index is -1, which
            ' clears the selection.
            SelectRow(ClickRegistration.DvwClickRegistration.Count - 1)
            RaiseEvent AddNew(Scr.ClickRegestrationID)
        End If

    End Sub

#End Region

    ''' <summary>
    ''' Linear scan of the view; the first row with a matching ID is selected, and when none matches
    ''' the selection stays as it was.
    ''' </summary>
    Public Sub SelectRowByID(ByVal ClickRegestrationID As Long)
        For X As Integer = 0 To DvwClickRegistration.Count - 1
            If DvwClickRegistration.Item(X)("ClickRegestrationID") = ClickRegestrationID Then
                LstClickRegistration.SelectedItem = DvwClickRegistration.Item(X)
                Exit For
            End If
        Next
    End Sub

    ''' <summary>
    ''' Delete Record when you click in a picture
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <remarks></remarks>
    Public Sub DeleteRecordIcon(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)
        ' With more than one row selected, the user confirms once and each record is fetched into
        ' its own ClsClickRegistration and deleted; with zero or one, the row behind the clicked
        ' image is selected and DeleteRecord handles it with its own confirmation.
        Dim ItemsSelected As New List(Of Long)
        Dim CItem As DataRowView
        For a As Integer = 0 To Me.LstClickRegistration.SelectedItems.Count - 1
            CItem = CType(Me.LstClickRegistration.SelectedItems.Item(a), DataRowView)
            If Not CItem Is Nothing Then
                ItemsSelected.Add(CLng(CItem("ClickRegestrationID")))
            End If
        Next
        If ItemsSelected.Count > 1 Then
            If clsMessageBox.MessageBoxYesNo("Do you want to delete the selected records " + ItemsSelected.Count.ToString, _
                                            "Delete Multiple Records", _
                                            Window.GetWindow(Me)) Then

                Dim Doc As ClsClickRegistration
                For X As Integer = 0 To ItemsSelected.Count - 1
                    ' A separate object per record leaves the record loaded in the shared
                    ' ClickRegistration untouched.
                    Doc = New ClsClickRegistration
                    Doc.Fetch(ItemsSelected(X))
                    Doc.Delete()
                Next

                If ColActionFields.SQL <> "" Then
                    searchSQl()
                Else
                    ClickRegistration.ResetList()
                    ClickRegistration.DvwClickRegistration.RowFilter = Filter
                    BindData()
                End If

            End If
        Else
            SelectRecordPicture(sender)
            DeleteRecord()

        End If
    End Sub


    Private Sub NewClick(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnNew.Click
        If Redirect Then
            RaiseEvent Click_AddNew()
        Else
            AddNewRecord()
        End If
    End Sub
    Private _IdealWidth As Integer


    ''' <summary>
    ''' Update Record
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub UpdateRecord()
        If Redirect Then
            Dim RvSelected As DataRowView = CType(LstClickRegistration.SelectedItem, DataRowView)
            ' The row passed to the host is Nothing when no row is selected.
            RaiseEvent Click_Update(RvSelected)
        Else
            If Not IsRowSelected Then
                MsgBox("Select first a Row", MsgBoxStyle.Information)
                Exit Sub
            End If

            ' The index is taken before the dialog so that the same position is selected again
            ' after the reload, also when the dialog is cancelled.
            Dim CurrentIndex As Integer = CInt(GetSelectedRows)
            Dim ValSelected As Long = SelectValue
            Dim Scr As New ScrClickRegistrationDetail
            Scr.ClickRegistration = ClickRegistration
            Scr.StatusUpdate(ValSelected)
            Scr.Owner = Window.GetWindow(Me)
            Scr.ShowDialog()
            If Scr.Tag = "OK" Then
                If ColActionFields.SQL <> "" Then
                    searchSQl()
                Else
                    ClickRegistration.ResetList()
                    ClickRegistration.DvwClickRegistration.RowFilter = Filter
                    BindData()
                End If
            End If
            SelectRow(CurrentIndex)

        End If

    End Sub

    ''' <summary>
    ''' Delete an Existing Record
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub DeleteRecord()
        If Redirect Then
            Dim RvSelected As DataRowView = CType(LstClickRegistration.SelectedItem, DataRowView)
            RaiseEvent Click_Delete(RvSelected)
        Else

            ' The selected record is loaded into the shared data object so that its RegisterKey
            ' can be shown in the prompt and Delete acts on it.
            Dim ValSelected As Long = SelectValue
            ClickRegistration.Fetch(ValSelected)


            If clsMessageBox.MessageBoxYesNo("Do you want to delete the current record " + ClickRegistration.RegisterKey + "?", "Albatross Rss", Window.GetWindow(Me)) Then
                Dim CurrentIndex As Integer = LstClickRegistration.SelectedIndex

                ' Delete reports failure by returning False with the reason in ErrorMessage; only
                ' after a successful delete are changes saved and Refresh_ClickRegistration set.
                If Not ClickRegistration.Delete Then
                    MsgBox(ClickRegistration.ErrorMessage)
                Else
                    ClickRegistration.SaveAll()
                    Refresh.Refresh_ClickRegistration = True

                    If ColActionFields.SQL <> "" Then
                        searchSQl()
                    Else
                        ClickRegistration.ResetList()
                        ClickRegistration.DvwClickRegistration.RowFilter = Filter
                        BindData()
                    End If

                    If ClickRegistration.DvwClickRegistration.Count > 0 Then
                        ' Selects the row above the deleted one: deleting index 3 selects index 2,
                        ' while deleting index 1 or 0 selects index 0.
                        If CurrentIndex - 1 > 0 Then
                            SelectRow(CurrentIndex - 1)
                        Else
                            SelectRow(0)
                        End If
                    End If


                End If
            End If
        End If
    End Sub


    ''' <summary>
    ''' Select a Particular Picture
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <remarks></remarks>
    Public Sub SelectRecordPicture(ByVal sender As Object)
        Try
            ' The image's Tag holds the record ID; the selection changes only when it differs from
            ' the selected row, and any conversion error is swallowed, leaving the selection as it
            ' was.
            Dim Img As Controls.Image = CType(sender, Controls.Image)
            Dim RvSelected As DataRowView = CType(LstClickRegistration.SelectedItem, DataRowView)
            If RvSelected Is Nothing Then
                SelectRowByID(CInt(Img.Tag))
            Else
                If CInt(RvSelected("ClickRegestrationID")) <> CInt(Img.Tag) Then
                    SelectRowByID(CInt(Img.Tag))
                End If
            End If


        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Selects the row whose edit image was clicked, then opens it for update.
    ''' </summary>
    Public Sub UpdateRecordIcon(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)
        SelectRecordPicture(sender)
        UpdateRecord()
    End Sub

#Region "Selection Changed"
    Private Sub LstClickRegistration_SelectionChanged(ByVal sender As Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles LstClickRegistration.SelectionChanged
        Dim CurrentIndex As Integer = CInt(GetSelectedRows)
        Dim ValSelected As Long = SelectValue
        ' Passes the ID of the newly selected row to the host.
        RaiseEvent SelectionChanged(ValSelected)

    End Sub
#End Region

    ''' <summary>
    '''   Ajust the List of Data to fit the Full size of his container
    ''' </summary>
    ''' <param name="height"></param>
    ''' <param name="width"></param>
    ''' <remarks></remarks>
    Public Sub setHeigtWidth(ByVal height As Integer, ByVal width As Integer)
        ' Fixed margins are taken off the container size: an 800 by 600 area gives a list 765 wide
        ' and 540 high.
        LstClickRegistration.Width = width - 35
        LstClickRegistration.Height = height - 60
    End Sub

    Public Property IdealWidth() As Integer
        Get
            ' The getter sums the header widths of all columns on each read, using a local total
            ' that shadows the field of the same name.
            Dim Gv As GridView = CType(LstClickRegistration.View, GridView)
            Dim Column As GridViewColumn
            Dim _IdealWidth As Integer
            For Each Column In Gv.Columns
                Dim field As GridViewColumnHeader
                field = CType(Column.Header, GridViewColumnHeader)
                _IdealWidth += field.Width
            Next
            Return _IdealWidth
        End Get
        Set(ByVal value As Integer)
            _IdealWidth = value
        End Set
    End Property
    Public Function GetIdealWidth() As Integer
        Dim Gv As GridView = CType(LstClickRegistration.View, GridView)
        ' Adds about 13.9 per column plus one more: four columns whose headers total 400 give 400
        ' + 5 × 13.89 = 469.4, stored as 469; any total under 300 is raised to 350, while 300 to
        ' 349 is kept.
        Dim Wits As Integer = IdealWidth + ((Gv.Columns.Count + 1) * 13.88888889)

        If Wits < 300 Then Wits = 350
        Return Wits
    End Function

    Private Sub LstClickRegistration_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles LstClickRegistration.MouseDoubleClick
        UpdateRecord()
    End Sub


    Private Sub GridClickRegistration_SizeChanged(ByVal sender As Object, ByVal e As System.Windows.SizeChangedEventArgs) Handles Me.SizeChanged

    End Sub

#Region "Search"


    ''' <summary>
    ''' Runs when the user starts a search from the criteria panel.
    ''' </summary>
    Public Sub DoitSql() Handles ColActionFields.SearchClick

        searchSQl()


    End Sub

    Public Sub searchSQl()

        Try
            ' If the query fails, the error is reported and the current view stays as it is.
            DvwClickRegistration = ClickRegistration.GetListClickRegistration(ColActionFields.SQL)

        Catch ex As Exception
            clsMessageBox.MessageBoxOK(ex.Message, "Albatross Rss", Window.GetWindow(Me))
        End Try
    End Sub

    Private Sub BtnSearch_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnSearch.Click
        ' Builds a fresh criteria panel, then updates the search button for the selected query.
        SearchInit()
        statusSearchButton()

    End Sub

#End Region

    
#Region "Search Query"

    ''' <summary>
    ''' The flag suppresses the combo's SelectionChanged handler while the saved queries are
    ''' reloaded.
    ''' </summary>
    Public Sub OpenQueries()
        IsLoadingQueries = True
        ClsQueryManiputation.OpenQueries(Me.CmbQueries, NameSelection)
        IsLoadingQueries = False
    End Sub

    Private Sub CmbQueries_SelectionChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles CmbQueries.SelectionChanged
        ' Ignores changes before the control has loaded and those caused by OpenQueries.
        If Not Me.IsLoaded Or IsLoadingQueries Then Exit Sub

        statusSearchButton()

        ' Index 0 means no query: the criteria panel is cleared and the list reloaded with only
        ' Filter applied.
        If CmbQueries.SelectedIndex = 0 Then
            GrdSelection.Children.Clear()
            ClickRegistration.ResetList()
            ClickRegistration.DvwClickRegistration.RowFilter = Filter
            BindData()
            Exit Sub
        End If
        SearchInit()
        Dim QI As QueryItem = CType(CmbQueries.SelectedItem, QueryItem)

        ' Loads the saved criteria of the chosen query into ColActionFields, then runs its SQL.
        ClsQueryManiputation.Open(QI.Name, NameSelection, Me.ColActionFields)
        searchSQl()
    End Sub

    ''' <summary>
    ''' Clears all criteria and returns to the no-query entry; when the index actually changes,
    ''' CmbQueries_SelectionChanged performs the same reset as well.
    ''' </summary>
    Private Sub SaveQuery() Handles ColActionFields.HideClick
        ColActionFields.ClearAll()
        CmbQueries.SelectedIndex = 0
        GrdSelection.Children.Clear()
        ClickRegistration.ResetList()
        ClickRegistration.DvwClickRegistration.RowFilter = Filter
        BindData()
    End Sub

    ''' <summary>
    ''' Defines the five searchable text columns by their view column names with display captions,
    ''' then builds the criteria controls inside GrdSelection; each Name must match a column of the
    ''' list's view.
    ''' </summary>
    Public Sub SearchInit()

        ColActionFields.AllFields.ClearAll()
        ColActionFields.ClearAll()

        Dim _Fields As ClsFieldsSearchCollection = New ClsFieldsSearchCollection
        Dim _Field As ClsFieldsSearch

        _Field = New ClsFieldsSearch
        _Field.Name = "RegisterKey"
        _Field.Caption = "Guid"
        _Field.TypeField = ETypeField.String_
        _Fields.Add(_Field)

        _Field = New ClsFieldsSearch
        _Field.Name = "ItemName"
        _Field.Caption = "Name"
        _Field.TypeField = ETypeField.String_
        _Fields.Add(_Field)

        _Field = New ClsFieldsSearch
        _Field.Name = "Url"
        _Field.Caption = "Url"
        _Field.TypeField = ETypeField.String_
        _Fields.Add(_Field)

        _Field = New ClsFieldsSearch
        _Field.Name = "ItemType"
        _Field.Caption = "Type"
        _Field.TypeField = ETypeField.String_
        _Fields.Add(_Field)

        _Field = New ClsFieldsSearch
        _Field.Name = "UserGuid"
        _Field.Caption = "User Guid"
        _Field.TypeField = ETypeField.String_
        _Fields.Add(_Field)

        ColActionFields.AllFields = _Fields

        ColActionFields.AddCriteria()
        ColActionFields.BuildScreen(Me.GrdSelection)
    End Sub

    ''' <summary>
    ''' Declared WithEvents so its search, hide and query save or delete events reach the handlers
    ''' in this control.
    ''' </summary>
    Private WithEvents ColActionFields As CommonLib.ClsFieldsSearchActionCollection = New ClsFieldsSearchActionCollection()

    Private Sub BtnQrySave_Click() Handles ColActionFields.ViewSaveClick
        Dim Qi As QueryItem
        Qi = CType(CmbQueries.SelectedItem, QueryItem)
        ' Overwrites the selected query under its existing name with the current criteria.
        ClsQueryManiputation.save(Qi.Name, NameSelection, ColActionFields)
    End Sub

    Private Sub BtnQrySaveAs_Click() Handles ColActionFields.ViewSaveAsClick

        ' An empty name, also what InputBox returns on Cancel, saves nothing; after a save the
        ' combo is reloaded so the new query appears.
        Dim Name As String = InputBox("Name for Query", "Save")
        If Name <> "" Then
            ClsQueryManiputation.save(Name, NameSelection, ColActionFields)
            OpenQueries()
        End If

    End Sub

    Private Sub BtnQryDelete_Click() Handles ColActionFields.ViewDeleteClick

        Dim Qi As QueryItem = CType(CmbQueries.SelectedItem, QueryItem)
        ' Deletes the selected query, clears the criteria panel and reloads the list of saved
        ' queries.
        ClsQueryManiputation.DeleteQuery(Qi, NameSelection)
        GrdSelection.Children.Clear()
        OpenQueries()

    End Sub
#End Region

    Public Sub HideButton()
        ' Collapsed rather than hidden, so the button also gives up its layout space.
        BtnNew.Visibility = System.Windows.Visibility.Collapsed
    End Sub

  
End Class
