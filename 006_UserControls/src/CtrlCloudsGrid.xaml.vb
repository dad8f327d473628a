' A WPF list control for cloud records that shows a DataView owned by a Crm.ClsClouds object and
' supports add, edit, delete, reordering by the Sequence column, saved-query search and export.
' The parameterless constructor builds the UI and fills the query combo. initCtrl then creates the
' ClsClouds with ConnectionString and binds it, so ConnectionString must be set before initCtrl
' runs. Every rebind goes through the DvwClouds property, which sets LstClouds.DataContext. After
' a change, the list reloads in one of two ways: if ColActionFields.SQL is non-empty, searchSQl
' reruns the search; otherwise ResetList runs, Filter is applied again and BindData sorts by
' Sequence. When Redirect is True, the New, Update and Delete actions raise events for the host
' and do not open ScrCloudsDetail.
Imports System.Data
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input

Partial Public Class GridClouds


    ''' <summary>
    ''' Replaces any earlier Clouds object with a fresh one. It binds it and selects row 0 when the
    ''' view has rows; with an empty view, SelectFirstRow returns False and nothing is selected.
    ''' </summary>
    Public Sub initCtrl()
        Dim c As New Crm.ClsClouds
        Clouds = c
        Clouds.ConnectionStringDatabase = ConnectionString

        BindData()
        SelectFirstRow()

    End Sub

    Private _ConnectionString As String
    Public Property ConnectionString() As String
        Get
            Return _ConnectionString
        End Get
        Set(ByVal value As String)
            _ConnectionString = value
        End Set
    End Property
    ''' <summary>
    ''' Me.New() runs InitializeComponent and the query setup first, then stores the connection
    ''' string. It does not call initCtrl, so the list stays unbound until the host calls initCtrl.
    ''' </summary>
    Public Sub New(ByVal ConnectionString As String)

        Me.New()

        _ConnectionString = ConnectionString
    End Sub

    ''' <summary>
    ''' The header's Tag holds the column name used as the sort expression. Clicking the current
    ''' field while it is ASC switches to DESC; any other click sorts ASC. For example, three clicks
    ''' on "Name" give "Name ASC", "Name DESC", "Name ASC". Up and Down are disabled because they
    ''' swap a row with its neighbour in the view order; BindData enables them again.
    ''' </summary>
    Private Sub GridViewColumnHeader_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)
        Dim ColumnHeader As GridViewColumnHeader = CType(e.OriginalSource, GridViewColumnHeader)
        Dim Field As String
        Dim Direction As String = ""

        Field = CType(ColumnHeader.Tag, String)

        If Field = CurrentSortField And CurrentSortDirection = "ASC" Then
            Direction = "DESC"
        Else
            Direction = "ASC"
        End If
        CurrentSortDirection = Direction
        CurrentSortField = Field

        DvwClouds.Sort = Field & " " & Direction
        BtnUp.IsEnabled = False
        BtnDown.IsEnabled = False
        BtnDown.Opacity = 0.5
        BtnUp.Opacity = 0.5
    End Sub

    Public Event SelectionChanged(ByVal CloudID As Guid)
    Public Event NavigateClick(ByVal url As String, ByVal name As String, ByVal uniqueIdentifier As String, ByVal Parent As String, ByVal confirmation As Boolean)

    ''' <summary>
    ''' The hyperlink's Tag is passed as the url, with empty name and identifier, this control's
    ''' UniqueIdentifier as Parent, and no confirmation.
    ''' </summary>
    Private Sub Link_Url(ByVal sender As Object, ByVal e As RoutedEventArgs)
        Dim f As Documents.Hyperlink = CType(sender, Documents.Hyperlink)
        RaiseEvent NavigateClick(CType(f.Tag, String), "", "", UniqueIdentifier, False)
    End Sub

    Public Event Click_AddNew()
    Public Event Click_Delete(ByVal RvSelected As DataRowView)
    Public Event Click_Update(ByVal RvSelected As DataRowView)
    ''' <summary>
    ''' When True, NewClick, UpdateRecord and DeleteRecord only raise Click_AddNew, Click_Update or
    ''' Click_Delete. The host then does the work.
    ''' </summary>
    Public Redirect As Boolean
    Public Event AddNew(ByVal CloudID As Guid)


    Private CurrentSortField As String
    Private CurrentSortDirection As String
    ''' <summary>
    ''' Handed to ScrCloudsDetail in AddNewRecord as the default values for a new record.
    ''' </summary>
    Public DefaulValues As New Hashtable
    ''' <summary>
    ''' Key under which ClsQueryManiputation opens, saves and deletes the saved queries of this
    ''' screen.
    ''' </summary>
    Dim NameSelection As Object = "Clouds Screen"
    Private _UniqueIdentifier As String = ""
    Public Property UniqueIdentifier() As String
        Get
            Return _UniqueIdentifier
        End Get
        Set(ByVal value As String)
            _UniqueIdentifier = value
        End Set
    End Property

    Private _IsRowSelected As Boolean
    ''' <summary>
    ''' The getter recomputes the value from SelectedIndex on every read, so a value given to the
    ''' setter is replaced by the next read.
    ''' </summary>
    Public Property IsRowSelected() As Boolean
        Get
            If LstClouds.SelectedIndex = -1 Then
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
    ''' Returns the CloudID of the selected row. With no selection, it returns the last value read
    ''' or set.
    ''' </summary>
    Public Property SelectValue() As Guid
        Get
            Dim rv As DataRowView = LstClouds.SelectedItem
            If Not rv Is Nothing Then
                _SelectValue = rv.Item("CloudID")
            End If
            Return _SelectValue
        End Get
        Set(ByVal value As Guid)
            _SelectValue = value
        End Set
    End Property

    ''' <summary>
    ''' Returns the selected index, which is -1 when nothing is selected. The setter discards its
    ''' value.
    ''' </summary>
    Public Property GetSelectedRows() As Object
        Get
            Return LstClouds.SelectedIndex
        End Get
        Set(ByVal value As Object)

        End Set
    End Property

    Public Function SelectFirstRow() As Boolean
        If DvwClouds.Count > 0 Then
            SelectRow(0)
            Return True
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Selects by position in the bound view and scrolls that row into view. UpdateRecord,
    ''' DeleteRecord and the move commands use it to restore a position after a reload.
    ''' </summary>
    Public Sub SelectRow(ByVal Row As Integer)
        LstClouds.SelectedIndex = Row
        Dim rv As DataRowView
        rv = CType(LstClouds.SelectedItem, DataRowView)
        LstClouds.ScrollIntoView(rv)

    End Sub




    ''' <summary>
    ''' InitializeComponent must come first because the later calls use named controls.
    ''' statusSearchButton reads CmbQueries.SelectedItem as a QueryItem, so it relies on OpenQueries
    ''' leaving an item selected.
    ''' </summary>
    Public Sub New()

        InitializeComponent()
        OpenQueries()
        statusSearchButton()
        statusButton()
    End Sub

    Public Sub statusSearchButton()
        ' Passes the Editable flag of the chosen query to ColActionFields.
        Dim rv As QueryItem = CType(CmbQueries.SelectedItem, QueryItem)
        ColActionFields.statusSearchButton(rv.Editable)
    End Sub

#Region "Attributes"

    Private _DvwClouds As DataView
    Public Property DvwClouds() As DataView
        Get
            Return _DvwClouds
        End Get
        Set(ByVal value As DataView)
            _DvwClouds = value
            ' Every rebind in this class passes through here, because the list takes its rows from
            ' DataContext.
            LstClouds.DataContext = _DvwClouds
        End Set
    End Property


    Private _Clouds As Crm.ClsClouds
    Public Property Clouds() As Crm.ClsClouds
        Get
            Return _Clouds
        End Get
        Set(ByVal value As Crm.ClsClouds)
            _Clouds = value
        End Set
    End Property

    ''' <summary>
    ''' Bind Data to list and apply sort
    ''' </summary>
    Public Function BindData() As Boolean
        ' Resets the sort field to Sequence and enables Up and Down again. CurrentSortDirection is
        ' kept, so a later header click on Sequence toggles from the last direction used.
        CurrentSortField = "Sequence"
        BtnUp.IsEnabled = True
        BtnDown.IsEnabled = True
        Clouds.DvwClouds.Sort = "Sequence"
        DvwClouds = Clouds.DvwClouds
    End Function
    Public Function BindDataFilter(ByVal Filter As String) As Boolean
        ' Storing the filter in _Filter lets every later reload apply it again through the Filter
        ' property.
        _Filter = Filter
        Clouds.DvwClouds.RowFilter = Filter
        Clouds.DvwClouds.Sort = "Sequence"
        DvwClouds = Clouds.DvwClouds
    End Function
    ''' <summary>
    ''' Opens the detail screen modally in add mode. The screen sets Tag to "OK" when the record is
    ''' saved; only then does the list reload, select position Clouds.DvwClouds.Count - 1 and raise
    ''' AddNew with the new CloudID.
    ''' </summary>
    Public Sub AddNewRecord()
        Dim d As New ScrCloudsDetail
        d.Clouds = Clouds
        d.DefaulValues = DefaulValues

        If Not DefaulValues.ContainsKey("GroupID") Then
            Dim b As New Crm.ClsGroups
            ' Hashtable.Add throws on a duplicate key, so any GroupID already in the detail
            ' screen's table is removed first. Remove does nothing when the key is absent.
            d.DefaulValues.Remove("GroupID")
            d.DefaulValues.Add("GroupID", b.GetDefaultID)
        End If
        d.StatusAddNew()
        d.Owner = Window.GetWindow(Me)
        d.ShowDialog()

        If d.Tag = "OK" Then

            ' An active search reruns its SQL; otherwise the full list is reloaded with the stored
            ' Filter and sorted by Sequence.
            If ColActionFields.SQL <> "" Then
                searchSQl()
            Else
                Clouds.ResetList()
                Clouds.DvwClouds.RowFilter = Filter
                BindData()
            End If
            SelectRow(Clouds.DvwClouds.Count - 1)
            RaiseEvent AddNew(d.CloudID)
        End If


    End Sub

    Private Sub NewClick(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnNew.Click
        If Redirect Then
            RaiseEvent Click_AddNew()
        Else
            AddNewRecord()
        End If

    End Sub

    ''' <summary>
    ''' Does a linear scan of the bound view. If no row matches, the selection is left unchanged; a
    ''' match is selected but not scrolled into view.
    ''' </summary>
    Public Sub SelectRowByID(ByVal CloudID As Guid)
        Dim i As Integer
        For i = 0 To DvwClouds.Count - 1
            If CType(DvwClouds(i)("CloudID"), Guid) = CloudID Then
                LstClouds.SelectedItem = DvwClouds(i)
                Exit For
            End If
        Next
    End Sub

    ''' <summary>
    ''' The row icons carry their CloudID in Tag. Clicking an icon on a row that is not selected
    ''' first moves the selection to that row, so the following update or delete acts on it. Any
    ''' exception, for example a sender that is not an Image, is ignored.
    ''' </summary>
    Public Sub SelectRecordPicture(ByVal sender As Object)
        Dim img As Image
        Dim rv As DataRowView

        Try
            img = CType(sender, Image)
            rv = CType(LstClouds.SelectedItem, DataRowView)
            If rv Is Nothing Then
                SelectRowByID(img.Tag)

                Exit Sub
            End If
            If Crm.ClsGuid.ToGuid(rv("CloudID")) <> Crm.ClsGuid.ToGuid(img.Tag) Then
                SelectRowByID(img.Tag)
            End If
        Catch
        End Try
    End Sub

    Public Sub UpdateRecordIcon(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)
        SelectRecordPicture(sender)
        UpdateRecord()
    End Sub
    ''' <summary>
    ''' With more than one selected row, one confirmation covers all of them. Each record is fetched
    ''' into a new ClsClouds and deleted without checking the result, and this path does not look at
    ''' Redirect. With one row or none, the icon's row is selected and DeleteRecord runs, with its
    ''' own prompt and Redirect check.
    ''' </summary>
    Public Sub DeleteRecordIcon(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)
        Dim lstID As New List(Of Guid)
        Dim i As Integer
        Dim C As Crm.ClsClouds
        Dim rv As DataRowView

        For i = 0 To LstClouds.SelectedItems.Count - 1
            rv = CType(LstClouds.SelectedItems(i), DataRowView)
            If Not rv Is Nothing Then
                lstID.Add(rv("CloudID"))
            End If
        Next

        If lstID.Count > 1 Then
            If NorviTia.clsMessageBox.MessageBoxYesNo("Do you want to delete the selected records " & lstID.Count.ToString, "Delete Multiple Records", Window.GetWindow(Me)) Then
                For i = 0 To lstID.Count - 1
                    C = New Crm.ClsClouds
                    C.Fetch(lstID(i))
                    C.Delete()
                Next

                If ColActionFields.SQL <> "" Then
                    searchSQl()
                Else
                    Clouds.ResetList()
                    Clouds.DvwClouds.RowFilter = Filter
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
    Private _Filter As String
    ''' <summary>
    ''' RowFilter expression applied again to Clouds.DvwClouds on each reload that does not go
    ''' through a search.
    ''' </summary>
    Public Property Filter() As String
        Get
            Return _Filter
        End Get
        Set(ByVal value As String)
            _Filter = value
        End Set
    End Property

    Public Sub UpdateRecord()
        Dim g As Guid
        Dim d As ScrCloudsDetail
        Dim PrevRow As Integer

        ' In redirect mode, the selected row, which may be Nothing, is handed to the host.
        If Redirect Then
            Dim rv As DataRowView
            rv = CType(LstClouds.SelectedItem, DataRowView)
            RaiseEvent Click_Update(rv)
        Else
            If Not IsRowSelected Then
                MsgBox("Select first a Row", MsgBoxStyle.Information)
                Exit Sub
            End If

            ' The index is saved before the dialog opens. After the dialog, that position is
            ' selected again whether or not the user confirmed.
            PrevRow = GetSelectedRows
            g = SelectValue
            d = New ScrCloudsDetail
            d.Clouds = Clouds
            d.StatusUpdate(g)
            d.Owner = Window.GetWindow(Me)
            d.ShowDialog()
            If d.Tag = "OK" Then
                If ColActionFields.SQL <> "" Then
                    searchSQl()
                Else
                    Clouds.ResetList()
                    Clouds.DvwClouds.RowFilter = Filter
                    BindData()
                End If
            End If
            SelectRow(PrevRow)
        End If
    End Sub

    ''' <summary>
    ''' Fetch loads the record into the shared Clouds object, so its Name can appear in the prompt.
    ''' A failed Delete shows Clouds.ErrorMessage and leaves the list as it was.
    ''' </summary>
    Public Sub DeleteRecord()
        Dim g As Guid
        Dim rv As DataRowView
        Dim PrevRow As Integer

        If Redirect Then
            rv = CType(LstClouds.SelectedItem, DataRowView)
            RaiseEvent Click_Delete(rv)
        Else
            g = SelectValue
            Clouds.Fetch(g)

            If NorviTia.clsMessageBox.MessageBoxYesNo("Do you want to delete the current record " & Clouds.Name & "?", "Albatross Rss", Window.GetWindow(Me)) Then
                PrevRow = LstClouds.SelectedIndex
                If Not Clouds.Delete() Then
                    MsgBox(Clouds.ErrorMessage)
                Else
                    Clouds.SaveAll()
                    ' Sets the shared Refresh_Clouds flag after the delete.
                    Refresh.Refresh_Clouds = True
                    If ColActionFields.SQL <> "" Then
                        searchSQl()
                    Else
                        Clouds.ResetList()
                        Clouds.DvwClouds.RowFilter = Filter
                        BindData()
                    End If
                    If Clouds.DvwClouds.Count > 0 Then
                        ' Selection moves one row up after the delete, with a floor of 0. Deleting
                        ' index 3 selects 2; deleting index 1 or 0 selects 0, because PrevRow - 1
                        ' must be greater than 0.
                        If PrevRow - 1 > 0 Then
                            SelectRow(PrevRow - 1)
                        Else
                            SelectRow(0)
                        End If
                    End If

                End If
            End If
        End If
    End Sub
#End Region
#Region "Grid Selection changed"
    ''' <summary>
    ''' Updates the button opacity and raises SelectionChanged with the selected CloudID. When the
    ''' selection is cleared, SelectValue returns its cached value.
    ''' </summary>
    Private Sub LstClouds_SelectionChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles LstClouds.SelectionChanged
        Dim CloudID As Guid
        Dim rv As Integer
        statusButton()
        rv = GetSelectedRows
        CloudID = SelectValue
        RaiseEvent SelectionChanged(CloudID)
    End Sub
#End Region

    Private _IdealWidth As Integer
    ''' <summary>
    ''' Sizes the list to the given size minus 35 in width and 60 in height. For example, height 300
    ''' and width 400 give a list 365 wide and 240 high.
    ''' </summary>
    Public Sub setHeigtWidth(ByVal height As Integer, ByVal width As Integer)
        LstClouds.Width = width - 35
        LstClouds.Height = height - 60
    End Sub

    ''' <summary>
    ''' Adds up the header widths each time it is read. Every column header must be a
    ''' GridViewColumnHeader object for the cast to work. The setter's value is not used by the
    ''' getter.
    ''' </summary>
    Public Property IdealWidth() As Integer
        Get
            Dim gv As GridView
            Dim gc As GridViewColumn
            Dim gch As GridViewColumnHeader
            Dim Ideal As Integer

            gv = CType(LstClouds.View, Windows.Controls.GridView)
            For Each gc In gv.Columns
                gch = CType(gc.Header, Windows.Controls.GridViewColumnHeader)
                Ideal += gch.Width
            Next

            Return Ideal
        End Get
        Set(ByVal value As Integer)
            _IdealWidth = value
        End Set
    End Property

    Public Function GetIdealWidth() As Integer
        Dim gv As GridView
        Dim t As Integer

        gv = CType(LstClouds.View, Windows.Controls.GridView)
        ' Adds about 13.9 per column plus one more, then converts to Integer. Example: four
        ' columns whose headers total 500 give 500 + 5 × 13.89 ≈ 569. Three columns totalling 200
        ' give about 256, which is below 300 and becomes 350. Results from 300 to 349 are kept as
        ' they are.
        t = IdealWidth + (gv.Columns.Count + 1) * 13.88888889
        If t < 300 Then
            t = 350
        End If
        Return t

    End Function


#Region "form Events"
    ''' <summary>
    ''' A double-click on a row opens it for editing, or raises Click_Update when Redirect is set.
    ''' </summary>
    Private Sub LstClouds_MouseDoubleClick(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles LstClouds.MouseDoubleClick
        UpdateRecord()
    End Sub

    Private Sub GridClouds_SizeChanged(ByVal sender As System.Object, ByVal e As System.Windows.SizeChangedEventArgs) Handles Me.SizeChanged
    End Sub
#End Region

#Region "Query Manage"

    Public Sub DoitSql() Handles ColActionFields.SearchClick
        searchSQl()
    End Sub


    ''' <summary>
    ''' Binds the view returned for the current search SQL. The result is not re-sorted by Sequence
    ''' and BindData is not called, so CurrentSortField and the Up/Down enabled state stay as they
    ''' were.
    ''' </summary>
    Public Sub searchSQl()
        Try
            ' Any error is reported and keeps the previous view bound.
            DvwClouds = Clouds.GetListClouds(ColActionFields.SQL)
        Catch ex As Exception
            NorviTia.clsMessageBox.MessageBoxOK(ex.Message, "Albatross Rss", Window.GetWindow(Me))
        End Try
    End Sub

    Private Sub BtnSearch_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnSearch.Click
        ' Rebuilds the search field panel, then updates the search button state for the selected
        ' query.
        SearchInit()
        statusSearchButton()
    End Sub

    ''' <summary>
    ''' True while the combo is being refilled. CmbQueries_SelectionChanged exits during that time,
    ''' so repopulating the list does not trigger a reload or a search.
    ''' </summary>
    Dim IsLoadingQueries As Boolean
    Public Sub OpenQueries()
        IsLoadingQueries = True
        ClsQueryManiputation.OpenQueries(CmbQueries, NameSelection)
        IsLoadingQueries = False
    End Sub

    Private Sub CmbQueries_SelectionChanged(ByVal sender As Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles CmbQueries.SelectionChanged
        Dim rv As QueryItem

        ' Changes made before the control is loaded, or while the queries are being loaded, are
        ' ignored.
        If Not Me.IsLoaded Or IsLoadingQueries Then Exit Sub
        statusSearchButton()

        ' Index 0 means no saved query: the criteria panel is cleared and the full filtered list
        ' is shown.
        If CmbQueries.SelectedIndex = 0 Then
            GrdSelection.Children.Clear()
            Clouds.ResetList()
            Clouds.DvwClouds.RowFilter = Filter
            BindData()

            Exit Sub
        End If

        ' SearchInit must run before Open. It clears ColActionFields, so running it afterwards
        ' would wipe the criteria just loaded.
        SearchInit()
        rv = CType(CmbQueries.SelectedItem, QueryItem)
        ClsQueryManiputation.Open(rv.Name, NameSelection, ColActionFields)
        searchSQl()
    End Sub


    ''' <summary>
    ''' Runs on ColActionFields.HideClick. Setting index 0 can itself raise
    ''' CmbQueries_SelectionChanged, which then takes its own index-0 branch and reloads the list
    ''' too.
    ''' </summary>
    Private Sub SaveQuery() Handles ColActionFields.HideClick
        ColActionFields.ClearAll()
        CmbQueries.SelectedIndex = 0
        GrdSelection.Children.Clear()
        Clouds.ResetList()
        Clouds.DvwClouds.RowFilter = Filter
        BindData()
    End Sub

    Public Sub SearchInit()
        Dim Cls As CommonLib.ClsFieldsSearchCollection
        Dim Cln As CommonLib.ClsFieldsSearch
        Dim C As CommonLib.ClsTextID

        ' Both the field definitions and the action criteria are cleared, so each call starts from
        ' an empty search.
        ColActionFields.AllFields.ClearAll()

        ColActionFields.ClearAll()
        ' Each entry pairs a Name, the identifier handed to ColActionFields, with a screen Caption
        ' and a TypeField that sets the kind of editor. The names are used exactly as written
        ' here.
        Cls = New CommonLib.ClsFieldsSearchCollection


        Cln = New CommonLib.ClsFieldsSearch
        Cln.Name = "Name"
        Cln.Caption = "Name"
        Cln.TypeField = CommonLib.ETypeField.String_
        Cls.Add(Cln)

        Cln = New CommonLib.ClsFieldsSearch
        Cln.Name = "Url"
        Cln.Caption = "Url"
        Cln.TypeField = CommonLib.ETypeField.String_
        Cls.Add(Cln)

        Dim LstValues As New ArrayList
        Dim Groups As New Crm.ClsGroups
        ' Group choices come from ClsGroups. Rows with a null GroupName are skipped, and GroupID
        ' is stored as a string for each item.
        For i As Integer = 0 To Groups.DvwGroups.Count - 1
            If Not IsDBNull(Groups.DvwGroups(i)("GroupName")) Then
                C = New CommonLib.ClsTextID
                C.text = CType(Groups.DvwGroups(i)("GroupName"), String)
                C.ID = Groups.DvwGroups(i)("GroupID").ToString
                LstValues.Add(C)
            End If
        Next


        Cln = New CommonLib.ClsFieldsSearch
        Cln.Name = "Clouds.GroupID"
        Cln.Caption = "Group"
        Cln.TypeField = CommonLib.ETypeField.Combobox_
        Cln.CmbValueList = LstValues
        Cls.Add(Cln)

        Cln = New CommonLib.ClsFieldsSearch
        Cln.Name = "Logon"
        Cln.Caption = "Logon"
        Cln.TypeField = CommonLib.ETypeField.String_
        Cls.Add(Cln)

        Cln = New CommonLib.ClsFieldsSearch
        Cln.Name = "PassWord"
        Cln.Caption = "PassWord"
        Cln.TypeField = CommonLib.ETypeField.String_
        Cls.Add(Cln)

        Cln = New CommonLib.ClsFieldsSearch
        Cln.Name = "Hint"
        Cln.Caption = "Hint"
        Cln.TypeField = CommonLib.ETypeField.String_
        Cls.Add(Cln)

        Cln = New CommonLib.ClsFieldsSearch
        Cln.Name = "LogonHTMLFiekd"
        Cln.Caption = "Logon Name"
        Cln.TypeField = CommonLib.ETypeField.String_
        Cls.Add(Cln)

        Cln = New CommonLib.ClsFieldsSearch
        Cln.Name = "PasswordHTMLFiekd"
        Cln.Caption = "Password Name"
        Cln.TypeField = CommonLib.ETypeField.String_
        Cls.Add(Cln)

        Cln = New CommonLib.ClsFieldsSearch
        Cln.Name = "PopupBlocker"
        Cln.Caption = "Pop-up Block"
        Cln.TypeField = CommonLib.ETypeField.Boolean_
        Cls.Add(Cln)

        Cln = New CommonLib.ClsFieldsSearch
        Cln.Name = "PopupInNewTab"
        Cln.Caption = "Popup in new Tab"
        Cln.TypeField = CommonLib.ETypeField.Boolean_
        Cls.Add(Cln)

        Cln = New CommonLib.ClsFieldsSearch
        Cln.Name = "ConfirmationBeforeClose"
        Cln.Caption = "Confirmation before closing this tab"
        Cln.TypeField = CommonLib.ETypeField.Boolean_
        Cls.Add(Cln)

        Cln = New CommonLib.ClsFieldsSearch
        Cln.Name = "NavigationHide"
        Cln.Caption = "Hide navigation bar"
        Cln.TypeField = CommonLib.ETypeField.Boolean_
        Cls.Add(Cln)

        Cln = New CommonLib.ClsFieldsSearch
        Cln.Name = "ShowLogonScreen"
        Cln.Caption = "Show Logon Box"
        Cln.TypeField = CommonLib.ETypeField.Boolean_
        Cls.Add(Cln)

        Cln = New CommonLib.ClsFieldsSearch
        Cln.Name = "SecuredConnection"
        Cln.Caption = "Secured Connection"
        Cln.TypeField = CommonLib.ETypeField.Boolean_
        Cls.Add(Cln)

        Cln = New CommonLib.ClsFieldsSearch
        Cln.Name = "DefaultBrowser"
        Cln.Caption = "Default Browser"
        Cln.TypeField = CommonLib.ETypeField.Boolean_
        Cls.Add(Cln)

        Cln = New CommonLib.ClsFieldsSearch
        Cln.Name = "WidthTab"
        Cln.Caption = "Width Multiview"
        Cln.TypeField = CommonLib.ETypeField.Integer_
        Cls.Add(Cln)

        Cln = New CommonLib.ClsFieldsSearch
        Cln.Name = "ImageBlock"
        Cln.Caption = "Image Block"
        Cln.TypeField = CommonLib.ETypeField.String_
        Cls.Add(Cln)

        Cln = New CommonLib.ClsFieldsSearch
        Cln.Name = "Hidden"
        Cln.Caption = "Hidden"
        Cln.TypeField = CommonLib.ETypeField.Boolean_
        Cls.Add(Cln)

        Cln = New CommonLib.ClsFieldsSearch
        Cln.Name = "NewWindowSametab"
        Cln.Caption = "New Same Tab"
        Cln.TypeField = CommonLib.ETypeField.Boolean_
        Cls.Add(Cln)

        ' The field list must be assigned before AddCriteria and BuildScreen, which build their
        ' criteria and layout into GrdSelection from it.
        ColActionFields.AllFields = Cls
        ColActionFields.AddCriteria()
        ColActionFields.BuildScreen(GrdSelection)
    End Sub

    ''' <summary>
    ''' Its SQL property decides how every reload works: non-empty means a search is active. Its
    ''' events drive the search and the saved-query actions handled here.
    ''' </summary>
    Private WithEvents ColActionFields As New CommonLib.ClsFieldsSearchActionCollection

    Private Sub BtnQrySave_Click() Handles ColActionFields.ViewSaveClick
        Dim rv As QueryItem

        rv = CType(CmbQueries.SelectedItem, QueryItem)
        ' Saves the current criteria over the query selected in the combo.
        ClsQueryManiputation.save(rv.Name, NameSelection, ColActionFields)
    End Sub

    Private Sub BtnQrySaveAs_Click() Handles ColActionFields.ViewSaveAsClick
        Dim s As String
        s = InputBox("Name for Query", "Save", "")
        ' InputBox returns an empty string on Cancel, so cancelling or entering an empty name
        ' saves nothing. The combo is refilled so the new query appears.
        If s <> "" Then
            ClsQueryManiputation.save(s, NameSelection, ColActionFields)
            OpenQueries()
        End If
    End Sub

    Private Sub BtnQryDelete_Click() Handles ColActionFields.ViewDeleteClick
        Dim rv As QueryItem = CType(CmbQueries.SelectedItem, QueryItem)
        ' Deletes the selected query, clears the criteria panel and refills the combo.
        ClsQueryManiputation.DeleteQuery(rv, NameSelection)
        GrdSelection.Children.Clear()
        OpenQueries()
    End Sub
#End Region

#Region "Movement"
    Private Sub BtnDown_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnDown.Click
        CommandDown()
    End Sub

    Private Sub BtnUp_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnUp.Click
        CommandUp()
    End Sub


    ''' <summary>
    ''' Swaps the Sequence values of the selected row and the row above it in the current view. Both
    ''' are written through a new ClsClouds, the list is reloaded, and the selection moves up one.
    ''' When the two values are equal, the row above is given one less, so the order still changes.
    ''' Example: 5 and 3 become 3 and 5; 4 and 4 become 3 for the selected row and 4 for the one
    ''' above. The top row does nothing. Any exception, such as having no selection, is ignored.
    ''' </summary>
    Public Sub CommandUp()
        Dim CurrentRow As DataRowView
        Dim SelId As Integer
        Dim id1, id2 As Guid
        Dim Crm1 As Crm.ClsClouds

        Try
            CurrentRow = CType(LstClouds.SelectedItem, DataRowView)
            SelId = LstClouds.SelectedIndex
            ' The refresh flag is set before the loop, so it is set even when no row moves.
            Refresh.Refresh_Clouds = True

            For i As Integer = 0 To DvwClouds.Count - 1
                If DvwClouds(i)("CloudID") = CurrentRow("CloudID") AndAlso i <> 0 Then
                    Dim qid1, qid2 As Long
                    qid1 = DvwClouds(i)("Sequence")
                    qid2 = DvwClouds(i - 1)("Sequence")
                    If qid1 = qid2 Then qid2 = qid2 - 1
                    id1 = CType(DvwClouds(i)("CloudID"), Guid)
                    id2 = CType(DvwClouds(i - 1)("CloudID"), Guid)

                    Crm1 = New Crm.ClsClouds
                    Crm1.Fetch(id1)
                    Crm1.Sequence = qid2
                    Crm1.Update()
                    Crm1.Fetch(id2)
                    Crm1.Sequence = qid1
                    Crm1.Update()

                    Clouds.ResetList()
                    Clouds.DvwClouds.RowFilter = Filter
                    BindData()
                    SelectRow(SelId - 1)

                    Exit For
                End If
            Next
            statusButton()
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Mirror of CommandUp using the row below. When the values are equal, the lower row is given
    ''' one more. Example: 4 and 4 become 5 for the selected row and 4 for the one below. The last
    ''' row does nothing.
    ''' </summary>
    Public Sub CommandDown()
        Dim CurrentRow As DataRowView
        Dim SelId As Integer
        Dim id1, id2 As Guid
        Dim Crm1 As Crm.ClsClouds

        Try
            CurrentRow = CType(LstClouds.SelectedItem, DataRowView)
            SelId = LstClouds.SelectedIndex
            Refresh.Refresh_Clouds = True

            For i As Integer = 0 To DvwClouds.Count - 1
                If DvwClouds(i)("CloudID") = CurrentRow("CloudID") AndAlso i <> DvwClouds.Count - 1 Then
                    Dim qid1, qid2 As Long
                    qid1 = DvwClouds(i)("Sequence")
                    qid2 = DvwClouds(i + 1)("Sequence")
                    If qid1 = qid2 Then qid2 = qid2 + 1
                    id1 = CType(DvwClouds(i)("CloudID"), Guid)
                    id2 = CType(DvwClouds(i + 1)("CloudID"), Guid)

                    Crm1 = New Crm.ClsClouds
                    Crm1.Fetch(id1)
                    Crm1.Sequence = qid2
                    Crm1.Update()
                    Crm1.Fetch(id2)
                    Crm1.Sequence = qid1
                    Crm1.Update()

                    Clouds.ResetList()
                    Clouds.DvwClouds.RowFilter = Filter
                    BindData()
                    SelectRow(SelId + 1)
                    Exit For
                End If
            Next
            statusButton()
        Catch ex As Exception
        End Try
    End Sub

    Public Sub statusButton()
        ' Only Opacity changes here. IsEnabled, set False by a header click, comes back in BindData.
        ' With no selection (index -1), Up is full opacity, and Down is dimmed only when the list
        ' is empty.
        If LstClouds.SelectedIndex = LstClouds.Items.Count - 1 Then
            BtnDown.Opacity = 0.5
        Else
            BtnDown.Opacity = 1
        End If
        ' With a single item, index 0 is both the first and the last row, so both buttons are
        ' dimmed.
        If LstClouds.SelectedIndex = 0 Then
            BtnUp.Opacity = 0.5
        Else
            BtnUp.Opacity = 1
        End If
    End Sub

#End Region

#Region "Export Buttons"
    ''' <summary>
    ''' Exports only the current SelectValue record, even when several rows are selected. The wait
    ''' cursor is cleared in Finally, so it is reset even if the export throws.
    ''' </summary>
    Private Sub BtnExport_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnExport.Click
        Dim ID As Guid
        Dim Exp As Crm.ExportBuisiness

        If Not IsRowSelected Then
            MsgBox("Select first a Row", MsgBoxStyle.Information)
            Exit Sub
        End If

        ID = SelectValue
        Exp = New Crm.ExportBuisiness
        Mouse.OverrideCursor = Cursors.Wait

        Try
            Exp.ExportClouds(ID, True)
        Finally
            Mouse.OverrideCursor = Nothing
        End Try

    End Sub
    Private Sub BtnExportDatabase_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnExportDatabase.Click
        If Not IsRowSelected Then
            MsgBox("Select first a Row", MsgBoxStyle.Information)
            Exit Sub
        End If
        Dim ID As Guid
        Dim Exp As Crm.ExportBuisinessDataBase
        Dim Lst As New List(Of Guid)

        ' An empty string from SelectConnection skips the export.
        Dim ConnString As String = Connection.SelectConnection

        If ConnString <> "" Then
            Mouse.OverrideCursor = Cursors.Wait
            Dim rv As DataRowView
            Dim i As Integer
            ' Every selected row's CloudID is collected and exported from the options database
            ' connection to the chosen one.
            For i = 0 To LstClouds.SelectedItems.Count - 1
                rv = CType(LstClouds.SelectedItems(i), DataRowView)
                If Not rv Is Nothing Then
                    Lst.Add((rv("CloudID")))
                End If
            Next
            Exp = New Crm.ExportBuisinessDataBase

            Try
                Exp.ExportClouds(Lst, Crm.ClsGlobal.ToConnectionstring(options.Database), ConnString)
            Finally
                Mouse.OverrideCursor = Nothing
            End Try
        End If


    End Sub
#End Region

    ''' <summary>
    ''' Only the New button is collapsed; AddNewRecord can still be called from code.
    ''' </summary>
    Public Sub HideButton()
        BtnNew.Visibility = Windows.Visibility.Collapsed
    End Sub
End Class
