' Shows website records from a data view in a list grid and lets the user add, edit, delete,
' search and open them. initCtrl must run after construction: it creates the Website object, gives
' it the connection string, binds its view and selects the first row, and most other members rely
' on Website being set. When Redirect is True, add, update and delete raise Click_AddNew,
' Click_Update or Click_Delete for the host to handle; otherwise the detail dialog opens here.
' After any change the grid reloads by one of two paths: if the search collection holds SQL,
' searchSQl reruns that query; otherwise Website's list is reset, the stored Filter is reapplied
' and the view is rebound. Opening a site raises NavigateClick for the host, and the saved-query
' combo box drives the search panel built by SearchInit.
Imports CommonLib
Imports System.Data
Imports Crm
Imports System.Windows
Imports System.Windows.Media.Animation
Imports System.Windows.Controls
Imports NorviTia
Imports ControlLibrary
Partial Public Class GridWebsite
    Public Event Got()


    Private Sub HpCreateWebsite_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles HpCreateWebsite.Click
        Dim Upload As New Clouds.upload2
        ' Guid.Empty means no row is selected; GetWebSiteID has already shown the prompt, so the
        ' click ends here.
        If GetWebSiteID() = Guid.Empty Then Return
        Upload.Website.Fetch(GetWebSiteID())
        Upload.settitle()

        Upload.ShowDialog()
        ' Navigation to the regular page (overviewWeb False) happens only when the upload dialog
        ' reports success.
        If Upload.uploadok Then
            gotowebsite(False)
        End If
    End Sub

    Private Sub HpViewWebsite_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles HpViewWebsite.Click
        gotowebsite(False)
    End Sub
    ''' <summary>
    ''' The address is plusbarWeb(UrlWebsite), then "Overview" when overviewWeb is True or nothing
    ''' when it is False, then HtmlPage. For example, with HtmlPage "index.htm" the True case yields
    ''' plusbarWeb(UrlWebsite) &amp; "Overview" &amp; "index.htm".
    ''' </summary>
    Public Sub gotowebsite(ByVal overviewWeb As Boolean)
        Dim over As String = "Overview"
        If overviewWeb = False Then
            over = ""
        End If
        ' Each GetWebSiteID call reads the current selection again; with no selection it shows the
        ' prompt and the method stops.
        If GetWebSiteID() = Guid.Empty Then Return


        Dim WebSiteStarup As New ClsWebsite
        ' A failed fetch ends the method without raising NavigateClick.
        If WebSiteStarup.Fetch(GetWebSiteID()) = False Then
            Return
        End If
        ' Title becomes the name, uniqueIdentifier is passed empty and this control's
        ' UniqueIdentifier goes as Parent.
        RaiseEvent NavigateClick(CommonFunctions.plusbarWeb(WebSiteStarup.UrlWebsite) & over & WebSiteStarup.HtmlPage, WebSiteStarup.Title, "", Me.UniqueIdentifier, False)
    End Sub
    ''' <summary>
    ''' A selected row yields its WebsiteId cell. With no selection, the user is prompted and
    ''' Guid.Empty is returned, which callers treat as "stop".
    ''' </summary>
    Public Function GetWebSiteID() As Guid
        Dim RvSelected As DataRowView = DirectCast(LstWebsite.SelectedItem, System.Data.DataRowView)
        If RvSelected IsNot Nothing Then
            Return CType(RvSelected("WebsiteId"), System.Guid)
        Else
            clsMessageBox.MessageBoxOK("Select first a row", "Albatross Rss")
            Return Guid.Empty
        End If
    End Function
    Private Sub HpViewWebsiteOverview_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles HpViewWebsiteOverview.Click
        gotowebsite(True)
    End Sub

    Private Sub HpViewWebsiteHelp_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles HpViewWebsiteHelp.Click
        ' The help page uses a fixed address and passes no parent identifier.
        RaiseEvent NavigateClick("http://help.example/public/newscontrol/News_Control1", "Help Web Control", "", "", False)

    End Sub

    Public Event SelectionChanged(ByVal WebsiteID As Guid)
    Public Event NavigateClick(ByVal url As String, ByVal name As String, ByVal uniqueIdentifier As String, ByVal Parent As String, ByVal confirmation As Boolean)
    Public Event Click_AddNew()
    Public Event Click_Delete(ByVal RvSelected As DataRowView)
    Public Event Click_Update(ByVal RvSelected As DataRowView)
    ''' <summary>
    ''' When True, the New, update and delete actions only raise Click_AddNew, Click_Update or
    ''' Click_Delete and leave the work to the host.
    ''' </summary>
    Public Redirect As Boolean
    Public Event AddNew(ByVal WebsiteID As Guid)
    ''' <summary>
    ''' Must run before any member that reads Website, because Website is created only here.
    ''' </summary>
    Public Sub initCtrl()
        Dim objWebsite As New Crm.ClsWebsite
        Me.Website = objWebsite
        ' BindData reads Website.DvwWebsite, so the connection string is set before binding.
        objWebsite.ConnectionStringDatabase = Me.ConnectionString

        'Bind the datagrid
        BindData()

        'Select the first row, if there are rows
        SelectFirstRow()

    End Sub
    Public Property ConnectionString() As String
    ''' <summary>
    ''' Me.New() has already run InitializeComponent and loaded the saved queries; the stored string
    ''' is used only when initCtrl runs.
    ''' </summary>
    Public Sub New(ByVal ConnectionString As String)
        Me.New()

        Me._ConnectionString = ConnectionString

    End Sub
    ''' <summary>
    ''' Sent as the Parent argument of NavigateClick when this control opens a site or a start page.
    ''' </summary>
    Public Property UniqueIdentifier() As String = ""
    ''' <summary>
    ''' Together with CurrentSortDirection, remembers the last sort so a second click on the same
    ''' header reverses it.
    ''' </summary>
    Private CurrentSortField As String
    Private CurrentSortDirection As String

    ''' <summary>
    ''' The header Tag holds the column name. Clicking "Title" sorts "Title ASC"; clicking it again
    ''' gives "Title DESC"; a third click gives ASC again; a different header always starts with
    ''' ASC.
    ''' </summary>
    Private Sub GridViewColumnHeader_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)

        Dim CurrentClickedColumnHeader As GridViewColumnHeader = DirectCast(e.OriginalSource, GridViewColumnHeader)

        Dim FieldType As String = ""
        Dim SortName As String = ""
        SortName = CType(CurrentClickedColumnHeader.Tag, String)
        If SortName = Me.CurrentSortField And CurrentSortDirection = "ASC" Then FieldType = "DESC" Else FieldType = "ASC"
        Me.CurrentSortDirection = FieldType
        Me.CurrentSortField = SortName
        ' DataView.Sort takes "column direction", and the bound grid reorders immediately.
        Me.DvwWebsite.Sort = SortName & " " & FieldType
    End Sub
    Private Sub Link_StartPage(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        ' The hyperlink's Tag carries the address to open.
        Dim hp As Documents.Hyperlink = DirectCast(sender, Documents.Hyperlink)
        RaiseEvent NavigateClick(CType(hp.Tag, String), "", "", Me.UniqueIdentifier, False)
    End Sub
    ''' <summary>
    ''' Handed to the detail dialog when adding, as initial values for the new record.
    ''' </summary>
    Public DefaulValues As New Collections.Hashtable
    ''' <summary>
    ''' Key under which this screen's queries are saved, opened and deleted.
    ''' </summary>
    Private NameSelection As Object = "Website Screen"
    Private _IsRowSelected As Boolean
    ''' <summary>
    ''' The getter recomputes the flag from SelectedIndex on every read, so a value written through
    ''' the setter lasts only until the next read.
    ''' </summary>
    Public Property IsRowSelected() As Boolean
        Get
            If LstWebsite.SelectedIndex = -1 Then
                _IsRowSelected = False
            Else
                _IsRowSelected = True
            End If
            Return _IsRowSelected
        End Get
        Set(ByVal Value As Boolean)
            _IsRowSelected = Value
        End Set
    End Property
    Private _SelectValue As Guid
    ''' <summary>
    ''' With a selected row, the getter caches and returns its WebsiteID; with none, it returns the
    ''' last cached value, or Guid.Empty if no row was ever read.
    ''' </summary>
    Public Property SelectValue() As Guid
        Get
            Dim rv As DataRowView = LstWebsite.SelectedItem
            If Not rv Is Nothing Then
                _SelectValue = rv.Item("WebsiteID")
            End If
            Return _SelectValue
        End Get
        Set(ByVal Value As Guid)
            _SelectValue = Value
        End Set
    End Property
    ''' <summary>
    ''' Returns SelectedIndex as Object, −1 when nothing is selected; assignments are ignored.
    ''' </summary>
    Public Property GetSelectedRows() As Object
        Get
            Return LstWebsite.SelectedIndex
        End Get
        Set(ByVal Value As Object)

        End Set
    End Property
    ''' <summary>
    ''' Returns False on an empty view and leaves the selection unchanged.
    ''' </summary>
    Public Function SelectFirstRow() As Boolean
        If DvwWebsite.Count > 0 Then
            SelectRow(0)
            Return True
        End If
        Return False
    End Function
    ''' <summary>
    ''' Selects by position, then scrolls so that the selected row is visible.
    ''' </summary>
    Public Sub SelectRow(ByVal Row As Integer)
        LstWebsite.SelectedIndex = Row
        Dim rowView As System.Data.DataRowView = DirectCast(LstWebsite.SelectedItem, System.Data.DataRowView)
        LstWebsite.ScrollIntoView(rowView)
    End Sub
    Public Sub New()
        ' Must come first: OpenQueries fills CmbQueries and statusSearchButton reads its selected
        ' item.
        Me.InitializeComponent()

        OpenQueries()
        statusSearchButton()

    End Sub
    Public Sub statusSearchButton()
        ' Expects CmbQueries to have a selected QueryItem; the search buttons follow that query's
        ' Editable flag.
        Dim qr As QueryItem = CType(CmbQueries.SelectedItem, QueryItem)
        ColActionFields.statusSearchButton(qr.Editable)
    End Sub


    Private _DvwWebsite As DataView
    ''' <summary>
    ''' Each assignment also sets the list's DataContext, so setting this property is how the grid
    ''' is rebound.
    ''' </summary>
    Public Property DvwWebsite() As DataView
        Get
            Return _DvwWebsite
        End Get
        Set(ByVal Value As DataView)
            _DvwWebsite = Value

            'Bind to the datagrid
            LstWebsite.DataContext = _DvwWebsite
        End Set
    End Property
    Private _Website As ClsWebsite
    Public Property Website() As ClsWebsite
        Get
            Return _Website
        End Get
        Set(ByVal Value As ClsWebsite)
            _Website = Value
        End Set
    End Property
    ''' <summary>
    ''' Takes whatever view Website currently holds; callers set RowFilter on Website.DvwWebsite
    ''' before calling.
    ''' </summary>
    Public Function BindData() As Boolean
        'Bind to DvwWebsiteDefault
        DvwWebsite = Website.DvwWebsite

    End Function
    Public Function BindDataFilter(ByVal Filter As String) As Boolean
        ' Storing the filter lets later resets reapply it through Me.Filter.
        _Filter = Filter
        Website.DvwWebsite.RowFilter = Filter
        'Bind to DvwWebsiteDefault
        DvwWebsite = Website.DvwWebsite

    End Function
    Public Sub AddNewRecord()
        'Add New Record
        Dim fAddNew As New ScrWebsiteDetail
        ' The dialog shares this control's Website object rather than getting its own.
        fAddNew.Website = Me.Website
        fAddNew.DefaulValues = DefaulValues
        fAddNew.StatusAddNew()
        fAddNew.Owner = Window.GetWindow(Me)
        fAddNew.ShowDialog()

        ' Tag "OK" marks a saved record; on any other value nothing is reloaded or raised.
        If fAddNew.Tag = "OK" Then
            If ColActionFields.SQL <> "" Then
                searchSQl()
            Else
                Website.ResetList()
                Website.DvwWebsite.RowFilter = Me.Filter
                BindData()
            End If

            'Select the last row
            SelectRow(Website.DvwWebsite.Count - 1)

            'Fire the event AddNew
            RaiseEvent AddNew(fAddNew.WebsiteID)
        End If
    End Sub
    Private Sub NewClick(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnNew.Click
        If Redirect = True Then
            RaiseEvent Click_AddNew()
        Else
            AddNewRecord()
        End If
    End Sub
    ''' <summary>
    ''' Linear scan of the bound view; the first matching row is selected, and with no match the
    ''' selection stays as it was.
    ''' </summary>
    Public Sub SelectRowByID(ByVal WebsiteID As Guid)
        Dim inti As Integer
        For inti = 0 To DvwWebsite.Count - 1
            If CType(DvwWebsite.Item(inti)("WebsiteID"), Guid) = WebsiteID Then
                LstWebsite.SelectedItem = DvwWebsite.Item(inti)

                Exit For
            End If
        Next inti

    End Sub
    ''' <summary>
    ''' The icon's Tag holds its row's WebsiteID. If that row is not the selected one, it is
    ''' selected first so that UpdateRecord and DeleteRecord act on the clicked row. Any exception,
    ''' such as a Tag that is not a Guid, is ignored.
    ''' </summary>
    Public Sub SelectRecordPicture(ByVal sender As Object)
        Try
            Dim img As Controls.Image = DirectCast(sender, Controls.Image)
            Dim rvSelected As DataRowView = DirectCast(LstWebsite.SelectedItem, System.Data.DataRowView)

            If rvSelected Is Nothing Then
                SelectRowByID(CType(img.Tag, Guid))
            Else
                If ClsGuid.ToGuid(CType(rvSelected("WebsiteID"), Guid)) <> ClsGuid.ToGuid(CType(img.Tag, Guid)) Then
                    SelectRowByID(CType(img.Tag, Guid))
                End If
            End If
        Catch

        End Try
    End Sub
    Public Sub UpdateRecordIcon(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)
        ' Selecting first matters: UpdateRecord works on whatever row is selected.
        SelectRecordPicture(sender)
        UpdateRecord()


    End Sub
    ''' <summary>
    ''' Gathers the IDs of all selected rows. With more than one, for example three, the user
    ''' confirms a prompt that shows the count 3, and each record is fetched into its own ClsWebsite
    ''' and deleted. With one row or none, the clicked icon's row goes through DeleteRecord.
    ''' </summary>
    Public Sub DeleteRecordIcon(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)
        Dim rv As DataRowView
        Dim i As Integer
        Dim lijst As New List(Of Guid)
        For i = 0 To LstWebsite.SelectedItems.Count - 1
            rv = DirectCast(LstWebsite.SelectedItems(i), System.Data.DataRowView)
            If rv Is Nothing Then
            Else
                lijst.Add(CType(rv.Item("WebsiteID"), Guid))
            End If

        Next i
        If lijst.Count > 1 Then
            If clsMessageBox.MessageBoxYesNo("Do you want to delete the selected records " & lijst.Count.ToString, "Delete Multiple Records", Window.GetWindow(Me)) Then
                Dim oWebSite As ClsWebsite
                For i = 0 To lijst.Count - 1
                    oWebSite = New ClsWebsite
                    oWebSite.Fetch(lijst(i))
                    oWebSite.Delete()
                Next i
                ' Same two-way reload as after an add: rerun the search SQL if any, else reset the
                ' list and reapply Filter.
                If ColActionFields.SQL <> "" Then
                    searchSQl()
                Else
                    Website.ResetList()
                    Website.DvwWebsite.RowFilter = Me.Filter
                    BindData()
                End If

            End If

        Else
            SelectRecordPicture(sender)
            DeleteRecord()
        End If

    End Sub
    Private _FilerValue As Integer
    ''' <summary>
    ''' Only stored and returned here.
    ''' </summary>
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
    ''' Reapplied as RowFilter on Website.DvwWebsite each time the list is reset.
    ''' </summary>
    Public Property Filter() As String
        Get
            Return _Filter
        End Get
        Set(ByVal Value As String)
            _Filter = Value
        End Set
    End Property

    Public Sub UpdateRecord()
        'Verify if it is in Redirect mode
        If Redirect = True Then
            ' In redirect mode the selected item is passed as is, possibly Nothing.
            Dim RvSelected As DataRowView = DirectCast(LstWebsite.SelectedItem, System.Data.DataRowView)
            RaiseEvent Click_Update(RvSelected)
        Else
            'Verify is there is a row selected
            If Not IsRowSelected Then
                MsgBox("Select first a Row", MsgBoxStyle.Information)
                Exit Sub
            End If

            'Update
            Dim inti As Integer = GetSelectedRows
            Dim lngID As Guid = SelectValue
            Dim fEdit As New ScrWebsiteDetail
            fEdit.Website = Me.Website
            fEdit.StatusUpdate(lngID)
            fEdit.Owner = Window.GetWindow(Me)
            fEdit.ShowDialog()
            If fEdit.Tag = "OK" Then
                If ColActionFields.SQL <> "" Then
                    searchSQl()
                Else
                    Website.ResetList()
                    Website.DvwWebsite.RowFilter = Me.Filter
                    BindData()
                End If


            End If
            'Select the row
            SelectRow(inti)
        End If
    End Sub
    ''' <summary>
    ''' Non-redirect path: loads the selected record into the shared Website object, confirms using
    ''' its Title, deletes it, saves, reloads the list and selects a neighbouring row.
    ''' </summary>
    Public Sub DeleteRecord()
        Dim lngSelect As Guid, RvSelected As DataRowView
        'Verify if it is in the Redirect mode
        If Redirect Then
            RvSelected = DirectCast(LstWebsite.SelectedItem, System.Data.DataRowView)
            RaiseEvent Click_Delete(RvSelected)
        Else

            'Get the selected value
            lngSelect = SelectValue

            'Fetch this record
            Website.Fetch(lngSelect)

            'Prompt Yes and No dialog box to verify if the user want to delete this record
            If clsMessageBox.MessageBoxYesNo("Do you want to delete the current record " & Website.Title & "?", "Albatross Rss", Window.GetWindow(Me)) Then

                'Get Selected Row Index
                Dim intRow = LstWebsite.SelectedIndex
                'delete record
                If Not Website.Delete Then
                    ' On failure Website's error is shown and the list is not reloaded.
                    MsgBox(Website.ErrorMessage)
                    Exit Sub
                End If

                'save website
                Website.SaveAll()
                ' Shared flag set after the delete has been saved.
                Refresh.Refresh_Website = True

                'Bind the datagrid in a new way
                If ColActionFields.SQL <> "" Then
                    searchSQl()
                Else

                    Website.ResetList()
                    Website.DvwWebsite.RowFilter = Me.Filter
                    BindData()
                End If

                'Select the prior row after a delete
                If Website.DvwWebsite.Count > 0 Then
                    ' Selects the row before the deleted one: intRow 3 selects 2, intRow 2 selects
                    ' 1, and intRow 1 or 0 selects 0.
                    If intRow - 1 > 0 Then
                        SelectRow(intRow - 1)
                    Else
                        SelectRow(0)
                    End If
                End If

            End If 'Confirm Yes or No
        End If 'Verify is it is Redirect mode

    End Sub
    ''' <summary>
    ''' With no selection, SelectValue gives the last cached ID, so the event can repeat an earlier
    ''' website.
    ''' </summary>
    Private Sub LstWebsite_SelectionChanged(ByVal sender As Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles LstWebsite.SelectionChanged
        Dim inti As Integer = GetSelectedRows
        Dim lngID As Guid = SelectValue
        RaiseEvent SelectionChanged(lngID)
    End Sub

    Public Sub setHeigtWidth(ByVal height As Integer, ByVal width As Integer)
        ' Leaves 35 units of width and 60 of height for the surrounding layout.
        LstWebsite.Width = width - 35
        LstWebsite.Height = height - 60
    End Sub
    ''' <summary>
    ''' The getter sums the Width of every column header, each of which must be a
    ''' GridViewColumnHeader.
    ''' </summary>
    Public Property IdealWidth() As Integer
        Get
            Dim gdvw As GridViewColumn
            Dim grv As GridView = DirectCast(LstWebsite.View, GridView)

            Dim h As GridViewColumnHeader
            For Each gdvw In grv.Columns
                h = DirectCast(gdvw.Header, GridViewColumnHeader)
                IdealWidth += h.Width
            Next


        End Get
        Set(ByVal Value As Integer)
            _IdealWidth = Value
        End Set
    End Property
    ''' <summary>
    ''' Adds 13.89 per column plus one. Four columns whose headers total 400 give 400 + 5 × 13.89 ≈
    ''' 469. Two columns totalling 200 give about 242, which is below 300 and becomes 350.
    ''' </summary>
    Public Function GetIdealWidth() As Integer
        Dim gv As GridView = DirectCast(LstWebsite.View, GridView)
        GetIdealWidth = CType(IdealWidth + (gv.Columns.Count + 1) * 13.88888889, Integer)
        If GetIdealWidth < 300 Then GetIdealWidth = 350

    End Function

    Private _IdealWidth As Integer
    Private Sub LstWebsite_MouseDoubleClick(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles LstWebsite.MouseDoubleClick
        UpdateRecord()
    End Sub
    Private Sub GridWebsite_SizeChanged(ByVal sender As Object, ByVal e As System.Windows.SizeChangedEventArgs) Handles Me.SizeChanged
    End Sub

    ''' <summary>
    ''' Runs when the search panel raises SearchClick.
    ''' </summary>
    Public Sub DoitSql() Handles ColActionFields.SearchClick

        searchSQl()

    End Sub
    ''' <summary>
    ''' Binds the grid to the view returned for the panel's SQL; Website.DvwWebsite and its
    ''' RowFilter are left untouched.
    ''' </summary>
    Public Sub searchSQl()
        Try
            ' Any exception is reported, and the previous view stays bound.
            DvwWebsite = Website.GetListWebsite(ColActionFields.SQL)
        Catch ex As Exception
            clsMessageBox.MessageBoxOK(ex.Message, "Albatross Rss", Window.GetWindow(Me))
        End Try
    End Sub

    Private Sub BtnSearch_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnSearch.Click
        ' Rebuilds the search panel from scratch, discarding any criteria already shown.
        SearchInit()
        statusSearchButton()
    End Sub
    ''' <summary>
    ''' True while the combo box is being refilled, so the SelectionChanged events this raises are
    ''' ignored.
    ''' </summary>
    Private IsLoadingQueries As Boolean
    Public Sub OpenQueries()
        IsLoadingQueries = True
        ClsQueryManiputation.OpenQueries(CmbQueries, NameSelection)
        IsLoadingQueries = False
    End Sub

    Private Sub CmbQueries_SelectionChanged(ByVal sender As Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles CmbQueries.SelectionChanged
        ' Selection changes before the control is loaded, or during a refill, do nothing.
        If Me.IsLoaded = False Or IsLoadingQueries Then
            Exit Sub
        End If
        statusSearchButton()
        ' Index 0 means no saved query: the panel is cleared and the full list is restored with
        ' Filter applied.
        If CmbQueries.SelectedIndex = 0 Then
            GrdSelection.Children.Clear()
            Website.ResetList()
            Website.DvwWebsite.RowFilter = Me.Filter
            BindData()
            Exit Sub
        End If
        SearchInit()
        Dim qr As QueryItem = CType(CmbQueries.SelectedItem, QueryItem)

        ' Loads the saved criteria into ColActionFields, and searchSQl then runs their SQL.
        ClsQueryManiputation.Open(qr.Name, NameSelection, ColActionFields)
        searchSQl()

    End Sub
    Private Sub SaveQuery() Handles ColActionFields.HideClick
        ColActionFields.ClearAll()

        ' When this actually changes the index on a loaded control, CmbQueries_SelectionChanged
        ' runs the same reset as the lines below.
        CmbQueries.SelectedIndex = 0
        GrdSelection.Children.Clear()
        Website.ResetList()
        Website.DvwWebsite.RowFilter = Me.Filter
        BindData()
    End Sub

    ''' <summary>
    ''' Clears the panel, then builds the searchable fields: each Name is the column used in the
    ''' SQL, and the Group and Language fields are combo boxes filled from group and translation
    ''' rows. AllFields must be assigned before AddCriteria and BuildScreen draw the panel into
    ''' GrdSelection.
    ''' </summary>
    Public Sub SearchInit()
        ColActionFields.AllFields.ClearAll()
        ColActionFields.ClearAll()

        Dim ColFilds As New ClsFieldsSearchCollection
        Dim objFieldFilter As ClsFieldsSearch
        Dim i As Integer
        objFieldFilter = New ClsFieldsSearch
        objFieldFilter.Name = "Title"
        objFieldFilter.Caption = "Title"

        objFieldFilter.TypeField = ETypeField.String_
        ColFilds.Add(objFieldFilter)
        Dim GroupColumn As New ArrayList
        Dim OGroup As New ClsGroups
        For i = 0 To OGroup.DvwGroups.Count - 1
            ' Rows with a null GroupName are skipped, and each ID is kept as text for the combo
            ' list.
            If Not IsDBNull(OGroup.DvwGroups.Item(i)("GroupName")) Then

                Dim tl As New ClsTextID
                tl.text = CType(OGroup.DvwGroups.Item(i)("GroupName"), String)
                tl.ID = OGroup.DvwGroups.Item(i)("GroupId").ToString
                GroupColumn.Add(tl)
            End If
        Next i
        objFieldFilter = New ClsFieldsSearch
        objFieldFilter.Name = "Website.GroupID"
        objFieldFilter.Caption = "Group"
        objFieldFilter.TypeField = ETypeField.Combobox_
        objFieldFilter.CmbValueList = GroupColumn
        ColFilds.Add(objFieldFilter)
        objFieldFilter = New ClsFieldsSearch
        objFieldFilter.Name = "HtmlPage"
        objFieldFilter.Caption = "HTML Page"

        objFieldFilter.TypeField = ETypeField.String_
        ColFilds.Add(objFieldFilter)

        objFieldFilter = New ClsFieldsSearch
        objFieldFilter.Name = "ConfigurationXML"
        objFieldFilter.Caption = "XML File"

        objFieldFilter.TypeField = ETypeField.String_
        ColFilds.Add(objFieldFilter)

        objFieldFilter = New ClsFieldsSearch
        objFieldFilter.Name = "UrlWebsite"
        objFieldFilter.Caption = "Url WebSite"

        objFieldFilter.TypeField = ETypeField.String_
        ColFilds.Add(objFieldFilter)

        objFieldFilter = New ClsFieldsSearch
        objFieldFilter.Name = "StartPage"
        objFieldFilter.Caption = "Start Page"

        objFieldFilter.TypeField = ETypeField.String_
        ColFilds.Add(objFieldFilter)

        objFieldFilter = New ClsFieldsSearch
        objFieldFilter.Name = "WidthMenu"
        objFieldFilter.Caption = "Width Menu"

        objFieldFilter.TypeField = ETypeField.String_
        ColFilds.Add(objFieldFilter)

        objFieldFilter = New ClsFieldsSearch
        objFieldFilter.Name = "ClickRegistration"
        objFieldFilter.Caption = "Registration"

        objFieldFilter.TypeField = ETypeField.Boolean_
        ColFilds.Add(objFieldFilter)


        objFieldFilter = New ClsFieldsSearch
        objFieldFilter.Name = "Database"
        objFieldFilter.Caption = "Database"

        objFieldFilter.TypeField = ETypeField.String_
        ColFilds.Add(objFieldFilter)

        objFieldFilter = New ClsFieldsSearch
        objFieldFilter.Name = "FitToPage"
        objFieldFilter.Caption = "Fit To Page"

        objFieldFilter.TypeField = ETypeField.Boolean_
        ColFilds.Add(objFieldFilter)



        Dim LaguageColumn As New ArrayList
        Dim Olg As New ClsTranslations
        For i = 0 To Olg.DvwTranslations.Count - 1
            ' Same rule as for groups: unnamed translations are left out and IDs are stored as
            ' text.
            If Not IsDBNull(Olg.DvwTranslations.Item(i)("Name")) Then

                Dim tl As New ClsTextID
                tl.text = CType(Olg.DvwTranslations.Item(i)("Name"), String)
                tl.ID = Olg.DvwTranslations.Item(i)("TranslationsID").ToString
                LaguageColumn.Add(tl)
            End If
        Next i

        objFieldFilter = New ClsFieldsSearch
        objFieldFilter.Name = "Website.TranslationsID"
        objFieldFilter.Caption = "Language"
        objFieldFilter.TypeField = ETypeField.Combobox_
        objFieldFilter.CmbValueList = LaguageColumn

        ColFilds.Add(objFieldFilter)


        objFieldFilter = New ClsFieldsSearch
        objFieldFilter.Name = "TopBackGround"
        objFieldFilter.Caption = "Top Background"

        objFieldFilter.TypeField = ETypeField.String_
        ColFilds.Add(objFieldFilter)


        objFieldFilter = New ClsFieldsSearch
        objFieldFilter.Name = "TopForeGround"
        objFieldFilter.Caption = "Top Font"

        objFieldFilter.TypeField = ETypeField.String_
        ColFilds.Add(objFieldFilter)

        objFieldFilter = New ClsFieldsSearch
        objFieldFilter.Name = "FrameBackground"
        objFieldFilter.Caption = "Background "
        objFieldFilter.TypeField = ETypeField.String_
        ColFilds.Add(objFieldFilter)


        objFieldFilter = New ClsFieldsSearch
        objFieldFilter.Name = "PathSilverLight"
        objFieldFilter.Caption = "Path Control"
        objFieldFilter.TypeField = ETypeField.String_
        ColFilds.Add(objFieldFilter)
        objFieldFilter = New ClsFieldsSearch
        objFieldFilter.Name = "BorderRssFeedColor"
        objFieldFilter.Caption = "Rss Feed Border"
        objFieldFilter.TypeField = ETypeField.String_
        ColFilds.Add(objFieldFilter)

        objFieldFilter = New ClsFieldsSearch
        objFieldFilter.Name = "StartPicturue"
        objFieldFilter.Caption = "Front Image"
        objFieldFilter.TypeField = ETypeField.String_
        ColFilds.Add(objFieldFilter)

        objFieldFilter = New ClsFieldsSearch
        objFieldFilter.Name = "StartPicturueUrl"
        objFieldFilter.Caption = "Front Image Url"
        objFieldFilter.TypeField = ETypeField.String_
        ColFilds.Add(objFieldFilter)
        ColActionFields.AllFields = ColFilds

        ColActionFields.AddCriteria()


        ColActionFields.BuildScreen(GrdSelection)


    End Sub

    ''' <summary>
    ''' Its events (SearchClick, HideClick and the ViewSave, ViewSaveAs and ViewDelete clicks) drive
    ''' the handlers in this control.
    ''' </summary>
    Private WithEvents ColActionFields As New ClsFieldsSearchActionCollection
    Private Sub BtnQrySave_Click() Handles ColActionFields.ViewSaveClick
        ' Overwrites the currently selected saved query with the panel's present criteria.
        Dim qr As QueryItem = CType(CmbQueries.SelectedItem, QueryItem)

        ClsQueryManiputation.save(qr.Name, NameSelection, ColActionFields)
    End Sub
    Private Sub BtnQrySaveAs_Click() Handles ColActionFields.ViewSaveAsClick
        Dim nameQuery As String = InputBox("Name for Query", "Save", "", -1, -1)
        ' An empty name, as returned when the input box is cancelled, saves nothing; after a save
        ' the combo box is reloaded so the new query appears.
        If nameQuery <> "" Then
            ClsQueryManiputation.save(nameQuery, NameSelection, ColActionFields)
            OpenQueries()
        End If
    End Sub
    Private Sub BtnQryDelete_Click() Handles ColActionFields.ViewDeleteClick
        Dim qr As QueryItem = CType(CmbQueries.SelectedItem, QueryItem)
        ' After deleting the selected query, the panel is cleared and the query list is reloaded.
        ClsQueryManiputation.DeleteQuery(qr, Me.NameSelection)
        GrdSelection.Children.Clear()
        OpenQueries()

    End Sub
    Public Sub HideButton()
        BtnNew.Visibility = Windows.Visibility.Collapsed
    End Sub
End Class
