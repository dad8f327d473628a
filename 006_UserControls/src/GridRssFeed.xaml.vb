' A WPF user control that lists RSS feed records from a ClsRssFeed DataView and lets the user add,
' edit, delete, reorder, search, save searches and export them. initCtrl creates the ClsRssFeed,
' and BindData sorts its view by Sequence and hands it to DvwRssFeed, whose setter rebinds the
' ListView. After each change the list is refreshed in one of two ways: if ColActionFields.SQL is
' non-empty the search is rerun, otherwise ResetList runs, Filter is reapplied and BindData is
' called. When Redirect is True, add, update and delete raise events for the host instead of
' opening ScrRssFeedDetail. ConnectionString must be set before initCtrl.
Imports System.Windows.Controls.Primitives
Imports System.Windows.Media.Animation
Imports Crm
Imports System.Windows.Media
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Documents
Imports NorviTia.clsMessageBox

Partial Public Class GridRssFeed
    Inherits UserControl
    ''' <summary>
    ''' Renumbers Sequence across every group that has feeds, in group-name order. Within a group
    ''' the channel feed comes first, then each channel in order of its lowest current Sequence,
    ''' then each channel's feeds in their current Sequence order. The counter runs on across
    ''' groups, so the numbers are consecutive from 1. Example: group A has channel feed X, channel
    ''' "" (P=5, Q=7) and channel "News" (R=6). That gives X=1, P=2, Q=3, R=4, and the next group
    ''' starts at 5.
    ''' </summary>
    Private Sub HpReorganize_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles HpReorganize.Click
        Try
            Mouse.OverrideCursor = System.Windows.Input.Cursors.Wait
            ' Starts at 0 and is incremented before each assignment, so the first feed gets 1.
            Dim Sequence As Integer
            Dim sql As String
            Dim DvFeedChannel As DataView
            Dim DvFeeds As DataView
            Dim DvChannelFeed As DataView
            Dim DvFeed As DataView
            Dim i, j As Integer


            Dim Feed As New Crm.ClsRssFeed
            ' Only groups that own at least one feed are returned, sorted by name; this order
            ' decides which group receives the lowest numbers.
            sql = "  Select Groups.GroupName,Groups.GroupID "
            sql &= " FROM RssFeed INNER JOIN Groups ON RssFeed.GroupID = Groups.GroupID"
            sql &= " GROUP BY Groups.GroupName,Groups.GroupID "
            sql &= " ORDER BY Groups.GroupName"
            DvFeedChannel = clsGlobal.Query(sql)
            For i = 0 To DvFeedChannel.Count - 1
                ' One row per channel of the group, carrying its smallest current Sequence, so the
                ' channels keep their relative order after renumbering.
                sql = "  SELECT RssFeed.Channel, Min(RssFeed.Sequence) AS MinOfSequence, RssFeed.GroupID"
                sql &= "  FROM(RssFeed)"
                sql &= "  GROUP BY RssFeed.Channel, RssFeed.GroupID"
                ' The group id is written as a {guid {...}} escape literal inside the SQL text.
                sql &= "  HAVING (((RssFeed.GroupID)={guid {" & DvFeedChannel(i).Item("GroupId").ToString & "}}))"
                sql &= "  ORDER BY Min(RssFeed.Sequence)"
                DvFeeds = clsGlobal.Query(sql)
                'Put Channel in right order!
                DvChannelFeed = Feed.GetListRssFeed("RssFeed.GroupID ={guid {" & DvFeedChannel(i).Item("GroupId").ToString & "}} and ChannelFeed = True")

                ' Only the first channel feed returned is numbered here, before any channel's
                ' feeds, so it heads its group.
                If DvChannelFeed.Count > 0 Then
                    Feed.Fetch(DvChannelFeed(0).Item("RssFeedId"))
                    Sequence += 1
                    Feed.Sequence = Sequence
                    Feed.Update()
                End If

                For j = 0 To DvFeeds.Count - 1
                    ' A Null channel is turned into "" so the comparison below works and is
                    ' treated the same as an empty channel.
                    If IsDBNull(DvFeeds(j).Item("Channel")) Then DvFeeds(j).Item("Channel") = ""
                    If DvFeeds(j).Item("Channel") = "" Then
                        DvFeed = clsGlobal.Query("Select * From RssFeed where RssFeed.GroupID = {guid {" & DvFeedChannel(i).Item("GroupId").ToString & "}} and (RssFeed.Channel ='' OR RssFeed.Channel Is Null)")
                    Else
                        ' Single quotes are doubled so a channel name containing an apostrophe
                        ' stays inside the SQL string literal.
                        DvFeed = clsGlobal.Query("Select * From RssFeed where RssFeed.GroupID = {guid {" & DvFeedChannel(i).Item("GroupId").ToString & "}} and Channel = '" & DvFeeds(j).Item("Channel").ToString.Replace("'", "''") & "'")
                    End If
                    ' Sorting by the existing Sequence keeps the relative order of the feeds
                    ' within the channel.
                    DvFeed.Sort = "Sequence"

                    For k As Integer = 0 To DvFeed.Count - 1
                        Feed.Fetch(DvFeed(k).Item("RssFeedId"))
                        ' Channel feeds were already numbered above, so they are skipped here to
                        ' avoid a second number.
                        If Not Feed.ChannelFeed Then
                            Sequence += 1
                            Feed.Sequence = Sequence
                            Feed.Update()
                        End If
                    Next
                Next
            Next
            ' The same refresh used after every edit: reset, reapply Filter, and rebind;
            ' BindData's Sequence sort makes the new numbering visible.
            RssFeed.ResetList()
            RssFeed.DvwRssFeed.RowFilter = Filter
            BindData()
        Catch ex As Exception
        End Try
        ' Runs after the Try whether or not the renumbering threw, so the wait cursor is cleared
        ' either way.
        Mouse.OverrideCursor = Nothing
    End Sub
    ''' <summary>
    ''' Raised on every list selection change with SelectValue, which is the previously stored id
    ''' when nothing is selected.
    ''' </summary>
    Event SelectionChanged(ByVal RssFeedID As Guid)
    ''' <summary>
    ''' Raised by both hyperlink handlers, with the link's Tag as url, empty name and id, and
    ''' UniqueIdentifier as Parent.
    ''' </summary>
    Event NavigateClick(ByVal url As String, ByVal name As String, ByVal uniqueIdentifier As String, ByVal Parent As String, ByVal confirmation As Boolean)
    ''' <summary>
    ''' Click_AddNew, Click_Delete and Click_Update are raised in place of the built-in dialogs when
    ''' Redirect is True.
    ''' </summary>
    Event Click_AddNew()
    Event Click_Delete(ByVal RvSelected As System.Data.DataRowView)
    Event Click_Update(ByVal RvSelected As System.Data.DataRowView)
    ''' <summary>
    ''' When True, New, Update and Delete only raise events and leave the work to the host.
    ''' </summary>
    Public Redirect As Boolean
    ''' <summary>
    ''' Raised after a record is added through the detail dialog, with the new record's id.
    ''' </summary>
    Event AddNew(ByVal RssFeedID As System.Guid)

    ''' <summary>
    ''' Track header-click sorting so a second click on the same column reverses it; BindData resets
    ''' the field to Sequence but leaves the direction.
    ''' </summary>
    Dim CurrentSortField As String
    Dim CurrentSortDirection As String

    ''' <summary>
    ''' Creates a fresh ClsRssFeed, gives it ConnectionString, binds it and selects the first row,
    ''' so ConnectionString must be set first.
    ''' </summary>
    Public Sub initCtrl()
        Dim f As New Crm.ClsRssFeed
        RssFeed = f
        f.ConnectionStringDatabase = ConnectionString
        BindData()
        SelectFirstRow()
    End Sub


    ''' <summary>
    ''' Only read by initCtrl, so changing it afterwards does not affect the current RssFeed object.
    ''' </summary>
    Public Property ConnectionString() As String
        Get
            Return _ConnectionString
        End Get
        Set(ByVal value As String)
            _ConnectionString = value
        End Set
    End Property


    Dim _ConnectionString As String
    ''' <summary>
    ''' Constuctor for mdi
    ''' </summary>
    Public Sub New(ByVal ConnectionString As String)
        Me.New()
        _ConnectionString = ConnectionString
    End Sub
    ''' <summary>
    ''' Default field values for the add dialog; the same Hashtable is handed over, so a GroupID
    ''' added during an add stays here for later adds.
    ''' </summary>
    Public DefaulValues As New Hashtable
    ''' <summary>
    ''' Key under which ClsQueryManiputation stores and loads this screen's saved queries.
    ''' </summary>
    Dim NameSelection As Object = "RssFeed Screen"
    ''' <summary>
    ''' Passed as the Parent argument of NavigateClick.
    ''' </summary>
    Public Property UniqueIdentifier() As String = ""
    ''' <summary>
    ''' Toggles the sort: the same column while ascending gives DESC, anything else gives ASC.
    ''' Example: clicking Name twice gives "Name ASC" then "Name DESC"; clicking Url next gives "Url
    ''' ASC". Up and Down are disabled because the moves swap with the neighbour in displayed order,
    ''' which is only the Sequence neighbour under BindData's Sequence sort.
    ''' </summary>
    Private Sub GridViewColumnHeader_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        ' The header's Tag holds the DataView column name used in the Sort expression.
        Dim column As GridViewColumnHeader = e.OriginalSource
        Dim Direction As String = ""
        Dim newSortField As String = CType(column.Tag, String)
        If newSortField = CurrentSortField And CurrentSortDirection = "ASC" Then
            Direction = "DESC"
        Else
            Direction = "ASC"
        End If
        CurrentSortDirection = Direction
        CurrentSortField = newSortField
        DvwRssFeed.Sort = newSortField & " " & Direction
        BtnUp.IsEnabled = False
        BtnDown.IsEnabled = False
        BtnDown.Opacity = 0.5
        BtnUp.Opacity = 0.5

    End Sub

    ''' <summary>
    ''' Link_Url and Link_Website behave the same; the target comes from the hyperlink's Tag.
    ''' </summary>
    Private Sub Link_Url(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)

        Dim link As Hyperlink = sender
        RaiseEvent NavigateClick(link.Tag, "", "", UniqueIdentifier, False)
    End Sub
    Private Sub Link_Website(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        Dim link As Hyperlink = sender
        RaiseEvent NavigateClick(link.Tag, "", "", UniqueIdentifier, False)
    End Sub
    Dim _IsRowSelected As Boolean
    ''' <summary>
    ''' The getter recomputes from the ListView on every read, so a value passed to the setter lasts
    ''' only until the next read.
    ''' </summary>
    Public Property IsRowSelected() As Boolean
        Get
            If LstRssFeed.SelectedIndex = -1 Then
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
    Dim _SelectValue As Guid
    ''' <summary>
    ''' Returns the selected row's RssFeedID; with no selection it returns the last value read or
    ''' set.
    ''' </summary>
    Public Property SelectValue() As Guid
        Get
            Dim rv As DataRowView = LstRssFeed.SelectedItem
            If Not rv Is Nothing Then
                _SelectValue = rv.Item("RssFeedID")
            End If
            Return _SelectValue
        End Get
        Set(ByVal value As Guid)
            _SelectValue = value
        End Set
    End Property

    ''' <summary>
    ''' Returns the ListView's SelectedIndex (-1 with no selection); assignments are ignored.
    ''' </summary>
    Public Property GetSelectedRows() As Object
        Get
            Return LstRssFeed.SelectedIndex
        End Get
        Set(ByVal value As Object)
        End Set
    End Property

    ''' <summary>
    ''' Returns False and leaves the selection untouched when the displayed view is empty.
    ''' </summary>
    Public Function SelectFirstRow() As Boolean
        If DvwRssFeed.Count > 0 Then
            SelectRow(0)
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Row is an index into the displayed (sorted and filtered) items; the row is scrolled into
    ''' view after selection.
    ''' </summary>
    Public Sub SelectRow(ByVal Row As Integer)
        LstRssFeed.SelectedIndex = Row
        Dim selcustomer As DataRowView = LstRssFeed.SelectedItem
        LstRssFeed.ScrollIntoView(selcustomer)
    End Sub

    ''' <summary>
    ''' Constructor for user control
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        ' Queries are loaded before statusSearchButton, because it reads the selected QueryItem.
        OpenQueries()
        statusSearchButton()
        ' With an empty list, SelectedIndex -1 equals Items.Count - 1, so Down starts dimmed and
        ' Up does not.
        statusButton()

    End Sub
    ''' <summary>
    ''' Enables or disables the search panel's buttons according to whether the selected saved query
    ''' is Editable.
    ''' </summary>
    Public Sub statusSearchButton()
        Dim q As QueryItem = CmbQueries.SelectedItem
        ColActionFields.statusSearchButton(q.Editable)
    End Sub
    ''' <summary>
    ''' Every assignment also sets the ListView's DataContext, so both BindData and searchSQl rebind
    ''' the grid through this setter.
    ''' </summary>
    Dim _DvwRssFeed As DataView
    Public Property DvwRssFeed() As DataView
        Get
            Return _DvwRssFeed
        End Get
        Set(ByVal value As DataView)
            _DvwRssFeed = value
            LstRssFeed.DataContext = _DvwRssFeed
        End Set
    End Property

    ''' <summary>
    ''' The business object whose DvwRssFeed backs the grid; it is also handed to the detail dialog
    ''' and used by DeleteRecord to fetch the record.
    ''' </summary>
    Dim _RssFeed As clsRssFeed
    Public Property RssFeed() As clsRssFeed
        Get
            Return _RssFeed
        End Get
        Set(ByVal value As clsRssFeed)
            _RssFeed = value
        End Set
    End Property

    ''' <summary>
    ''' Resets sort tracking and re-enables Up and Down, then sorts by Sequence and rebinds; callers
    ''' set RowFilter beforehand because it is not set here. Opacity is left to statusButton.
    ''' </summary>
    Public Function BindData() As Boolean
        CurrentSortField = "Sequence"
        BtnUp.IsEnabled = True
        BtnDown.IsEnabled = True
        RssFeed.DvwRssFeed.Sort = "Sequence"
        DvwRssFeed = RssFeed.DvwRssFeed
    End Function

    ''' <summary>
    ''' Stores the filter in _Filter so every later refresh reapplies it, then binds with a Sequence
    ''' sort.
    ''' </summary>
    Public Function BindDataFilter(ByVal Filter As String) As Boolean
        _Filter = Filter
        RssFeed.DvwRssFeed.RowFilter = Filter
        RssFeed.DvwRssFeed.Sort = "Sequence"
        DvwRssFeed = RssFeed.DvwRssFeed

    End Function

    ''' <summary>
    ''' Opens the detail dialog modally in add mode. On "OK" it refreshes, selects the last row of
    ''' RssFeed's view and raises AddNew with the dialog's id.
    ''' </summary>
    Public Sub AddNewRecord()
        Dim f As New ScrRssFeedDetail
        f.RssFeed = RssFeed
        f.DefaulValues = DefaulValues
        ' A default GroupID from ClsGroups is supplied when the caller gave none.
        If Not DefaulValues.ContainsKey("GroupID") Then
            Dim G As New Crm.ClsGroups
            f.DefaulValues.Remove("GroupID")
            f.DefaulValues.Add("GroupID", G.GetDefaultID)
        End If

        f.StatusAddNew()
        f.Owner = Window.GetWindow(Me)
        f.ShowDialog()
        ' The dialog reports success by setting its Tag to "OK"; any other outcome leaves the list
        ' untouched.
        If f.Tag = "OK" Then
            ' A non-empty SQL means a search is active, so it is rerun instead of showing the full
            ' list.
            If ColActionFields.SQL <> "" Then
                searchSQl()
            Else
                RssFeed.ResetList()
                RssFeed.DvwRssFeed.RowFilter = Filter
                BindData()
            End If
            SelectRow(RssFeed.DvwRssFeed.Count - 1)
            RaiseEvent AddNew(f.RssFeedID)
        End If

    End Sub

    Private Sub NewClick(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnNew.Click
        If Redirect Then
            RaiseEvent Click_AddNew()
        Else
            AddNewRecord()
        End If
    End Sub


    ''' <summary>
    ''' Linear scan of the displayed view; if no row matches, the selection stays as it was.
    ''' </summary>
    Public Sub SelectRowByID(ByVal RssFeedID As Guid)
        Dim i As Integer
        For i = 0 To DvwRssFeed.Count - 1
            If CType(DvwRssFeed(i).Item("RssFeedID"), Guid) = RssFeedID Then
                LstRssFeed.SelectedItem = DvwRssFeed(i)
                Exit For
            End If
        Next
    End Sub
    ''' <summary>
    ''' Clicking a row's icon may not select that row, so the row whose RssFeedID is in the icon's
    ''' Tag is selected first. The following update or delete then acts on the clicked row. Ids are
    ''' compared as ClsGuid.ToGuid strings, and any exception leaves the selection unchanged.
    ''' </summary>
    Public Sub SelectRecordPicture(ByVal sender As Object)
        Try
            Dim Icon As Image = sender
            Dim Resultaten As DataRowView = LstRssFeed.SelectedItem
            If Resultaten Is Nothing Then
                SelectRowByID(Icon.Tag)
                Exit Sub
            Else
                Dim res As String = ClsGuid.ToGuid(Resultaten.Item("RssFeedID"))

                If res <> ClsGuid.ToGuid(Icon.Tag) Then
                    SelectRowByID(Icon.Tag)
                End If


            End If
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Selects the clicked row before editing it.
    ''' </summary>
    Public Sub UpdateRecordIcon(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)
        SelectRecordPicture(sender)
        UpdateRecord()
    End Sub

    ''' <summary>
    ''' With more than one row selected, one confirmation shows the count, each feed is deleted
    ''' through its own ClsRssFeed, and the list is refreshed. With one or no rows selected, the
    ''' clicked row is selected and DeleteRecord asks its own confirmation.
    ''' </summary>
    Public Sub DeleteRecordIcon(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)
        Dim listFeeds As New List(Of Guid)
        For i As Integer = 0 To LstRssFeed.SelectedItems.Count - 1
            Dim Results As DataRowView = LstRssFeed.SelectedItems(i)
            If Not Results Is Nothing Then
                listFeeds.Add(Results.Item("RssFeedID"))
            End If
        Next
        If listFeeds.Count > 1 Then
            If NorviTia.clsMessageBox.MessageBoxYesNo("Do you want to delete the selected records " & listFeeds.Count.ToString, "Delete Multiple Records", Window.GetWindow(Me)) Then
                For i As Integer = 0 To listFeeds.Count - 1
                    ' Declared inside the loop body, so it hides the RssFeed property only there;
                    ' the refresh below uses the control's RssFeed.
                    Dim RssFeed As New Crm.ClsRssFeed
                    RssFeed.Fetch(listFeeds(i))
                    RssFeed.Delete()
                Next
                If ColActionFields.SQL <> "" Then
                    searchSQl()
                Else
                    RssFeed.ResetList()
                    RssFeed.DvwRssFeed.RowFilter = Filter
                    BindData()
                End If
            End If
        Else
            SelectRecordPicture(sender)
            DeleteRecord()
        End If
    End Sub
    Dim _FilerValue As Integer
    Public Property FilterValue() As Integer
        Get
            Return _FilerValue
        End Get
        Set(ByVal value As Integer)
            _FilerValue = value
        End Set
    End Property

    ''' <summary>
    ''' RowFilter expression reapplied after every ResetList; it is also set by BindDataFilter.
    ''' </summary>
    Dim _Filter As String
    Public Property Filter() As String
        Get
            Return _Filter
        End Get
        Set(ByVal value As String)
            _Filter = value
        End Set
    End Property

    ''' <summary>
    ''' In Redirect mode it raises Click_Update with the selected row, which may be Nothing.
    ''' Otherwise it requires a selection, edits the record modally, refreshes on "OK" and restores
    ''' the selection index.
    ''' </summary>
    Public Sub UpdateRecord()
        If Redirect Then
            Dim Results As DataRowView = LstRssFeed.SelectedItem
            RaiseEvent Click_Update(Results)
        Else

            If Not IsRowSelected Then
                MsgBox("Select first a Row", MsgBoxStyle.Information)
                Exit Sub
            End If
            ' The index is taken before the dialog because refreshing rebinds the list; it is
            ' restored even when the dialog was cancelled.
            Dim singlerow As Integer = GetSelectedRows
            Dim FeedSelected As Guid = SelectValue
            Dim f As New ScrRssFeedDetail
            f.RssFeed = RssFeed
            f.StatusUpdate(FeedSelected)
            f.Owner = Window.GetWindow(Me)
            f.ShowDialog()
            If f.Tag = "OK" Then
                If ColActionFields.SQL <> "" Then
                    searchSQl()
                Else
                    RssFeed.ResetList()
                    RssFeed.DvwRssFeed.RowFilter = Filter
                    BindData()
                End If

            End If
            SelectRow(singlerow)
        End If
    End Sub

    ''' <summary>
    ''' Fetches the selected record into RssFeed to show its Name in the confirmation. A failed
    ''' Delete shows ErrorMessage and stops. Success saves, flags the change, refreshes and selects
    ''' the row above.
    ''' </summary>
    Public Sub DeleteRecord()
        If Redirect Then
            Dim Results As DataRowView = LstRssFeed.SelectedItem
            RaiseEvent Click_Delete(Results)
        Else
            Dim FeedSelected As Guid = SelectValue
            RssFeed.Fetch(FeedSelected)
            If MessageBoxYesNo("Do you want to delete the current record " & RssFeed.Name & "?", "Albatross Rss", Window.GetWindow(Me)) Then
                Dim Select_Renamed As Integer
                ' Used afterwards to pick the new selection. Example: deleting index 3 selects
                ' index 2; deleting index 1 or 0 selects index 0, because 0 is not greater than 0.
                Select_Renamed = LstRssFeed.SelectedIndex

                If Not RssFeed.Delete() Then
                    MsgBox(RssFeed.ErrorMessage)
                    Exit Sub
                Else
                    RssFeed.SaveAll()
                    ' The same flag is set by CommandUp and CommandDown when rows are reordered.
                    Refresh.Refresh_RssFeed = True
                    If ColActionFields.SQL <> "" Then
                        searchSQl()
                    Else
                        RssFeed.ResetList()
                        RssFeed.DvwRssFeed.RowFilter = Filter
                        BindData()
                    End If

                End If
                ' With no rows left, nothing is selected.
                If RssFeed.DvwRssFeed.Count > 0 Then
                    If (Select_Renamed - 1) > 0 Then

                        SelectRow(Select_Renamed - 1)
                    Else

                        SelectRow(0)
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Updates the arrow opacities and then tells the host which feed is selected.
    ''' </summary>
    Private Sub LstRssFeed_SelectionChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles LstRssFeed.SelectionChanged
        statusButton()
        Dim singlerow As Integer = GetSelectedRows
        Dim VenSelected As Guid = SelectValue

        RaiseEvent SelectionChanged(VenSelected)
    End Sub

    ''' <summary>
    ''' Sizes the list from the given size minus fixed amounts of 35 and 60.
    ''' </summary>
    Public Sub setHeigtWidth(ByVal height As Integer, ByVal width As Integer)
        LstRssFeed.Width = width - 35
        LstRssFeed.Height = height - 60
    End Sub

    Private _IdealWidth As Integer
    ''' <summary>
    ''' Computed on each read as the sum of the column headers' Width values.
    ''' </summary>
    Public Property IdealWidth() As Integer
        Get
            Dim gv As GridView = LstRssFeed.View
            Dim _IdealWidth As Integer
            For Each column As GridViewColumn In gv.Columns
                Dim header As GridViewColumnHeader = column.Header
                _IdealWidth += header.Width
            Next
            Return _IdealWidth
        End Get
        Set(ByVal value As Integer)
            _IdealWidth = value
        End Set
    End Property

    ''' <summary>
    ''' Adds about 13.89 per column plus one. Example: 4 columns with headers totalling 400 give 400
    ''' + 5 × 13.89 ≈ 469.4, stored as 469. A result under 300 becomes 350, while 300 to 349 is
    ''' kept.
    ''' </summary>
    Public Function GetIdealWidth() As Integer
        Dim gv As GridView = LstRssFeed.View
        GetIdealWidth = IdealWidth + ((gv.Columns.Count + 1) * 13.88888889)
        If GetIdealWidth < 300 Then
            GetIdealWidth = 350
        End If
    End Function


    ''' <summary>
    ''' Double-clicking a row opens it for editing, or raises Click_Update in Redirect mode.
    ''' </summary>
    Private Sub LstRssFeed_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles LstRssFeed.MouseDoubleClick
        UpdateRecord()
    End Sub

    Private Sub GridRssFeed_SizeChanged(ByVal sender As System.Object, ByVal e As System.Windows.SizeChangedEventArgs) Handles Me.SizeChanged
    End Sub
    ''' <summary>
    ''' Runs when the search panel raises SearchClick.
    ''' </summary>
    Public Sub DoitSql() Handles ColActionFields.SearchClick
        searchSQl()
    End Sub
    ''' <summary>
    ''' Binds the view returned for the panel's SQL as is, without BindData's Sequence sort. On
    ''' error the message is shown and the current view stays.
    ''' </summary>
    Public Sub searchSQl()
        Try
            DvwRssFeed = RssFeed.GetListRssFeed(ColActionFields.SQL)
        Catch ex As Exception
            NorviTia.clsMessageBox.MessageBoxOK(ex.Message, "Albatross Rss", Window.GetWindow(Me))
        End Try

    End Sub

    ''' <summary>
    ''' Rebuilds the search panel from scratch, then updates its buttons for the selected query.
    ''' </summary>
    Private Sub BtnSearch_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnSearch.Click
        SearchInit()
        statusSearchButton()
    End Sub
    ''' <summary>
    ''' Set while the combo is refilled so CmbQueries_SelectionChanged ignores the selection changes
    ''' this causes.
    ''' </summary>
    Dim IsLoadingQueries As Boolean
    Public Sub OpenQueries()
        IsLoadingQueries = True
        ClsQueryManiputation.OpenQueries(CmbQueries, NameSelection)
        IsLoadingQueries = False
    End Sub

    ''' <summary>
    ''' Ignored before the control is loaded or while queries are loading. Index 0 clears the
    ''' criteria and shows the list with only Filter applied. Any other index rebuilds the panel,
    ''' loads that saved query into it and runs it.
    ''' </summary>
    Private Sub CmbQueries_SelectionChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles CmbQueries.SelectionChanged
        If Not Me.IsLoaded Or IsLoadingQueries Then Exit Sub
        statusSearchButton()
        If CmbQueries.SelectedIndex = 0 Then

            GrdSelection.Children.Clear()
            RssFeed.ResetList()
            RssFeed.DvwRssFeed.RowFilter = Filter
            BindData()
            Exit Sub
        End If
        SearchInit()

        Dim q As QueryItem = CmbQueries.SelectedItem
        ClsQueryManiputation.Open(q.Name, NameSelection, ColActionFields)

        searchSQl()
    End Sub
    ''' <summary>
    ''' Handles the panel's HideClick: clears criteria, resets the combo to its first entry and
    ''' shows the list with only Filter applied.
    ''' </summary>
    Private Sub SaveQuery() Handles ColActionFields.HideClick
        ColActionFields.ClearAll()
        CmbQueries.SelectedIndex = 0
        GrdSelection.Children.Clear()
        RssFeed.ResetList()
        RssFeed.DvwRssFeed.RowFilter = Filter
        BindData()
    End Sub
    ''' <summary>
    ''' Clears previous fields and criteria and defines the searchable fields by column name. Groups
    ''' and search engines become combo lists, skipping rows whose name is Null, and the panel is
    ''' built into GrdSelection. AllFields must be assigned before AddCriteria and BuildScreen.
    ''' </summary>
    Public Sub SearchInit()
        ColActionFields.AllFields.ClearAll()
        ColActionFields.ClearAll()

        Dim Fields As New CommonLib.ClsFieldsSearchCollection
        Dim a As CommonLib.ClsFieldsSearch

        a = New CommonLib.ClsFieldsSearch
        a.Name = "Name"
        a.Caption = "Name"
        a.TypeField = CommonLib.ETypeField.String_
        Fields.Add(a)

        a = New CommonLib.ClsFieldsSearch
        a.Name = "Url"
        a.Caption = "Url"
        a.TypeField = CommonLib.ETypeField.String_
        Fields.Add(a)

        a = New CommonLib.ClsFieldsSearch
        a.Name = "Website"
        a.Caption = "Website"
        a.TypeField = CommonLib.ETypeField.String_
        Fields.Add(a)

        ' Each combo entry pairs the group name with its GroupID as a string.
        Dim ValuesGroup As CommonLib.ClsTextID
        Dim listGroup As New ArrayList
        Dim G As New Crm.ClsGroups
        For i As Integer = 0 To G.DvwGroups.Count - 1
            If Not IsDBNull(G.DvwGroups(i).Item("GroupName")) Then
                ValuesGroup = New CommonLib.ClsTextID
                ValuesGroup.text = G.DvwGroups(i).Item("GroupName")
                ValuesGroup.ID = G.DvwGroups(i).Item("GroupID").ToString

                listGroup.Add(ValuesGroup)
            End If
        Next


        a = New CommonLib.ClsFieldsSearch
        ' Carries the RssFeed table prefix, as in the filter passed to GetListRssFeed in
        ' HpReorganize_Click.
        a.Name = "RssFeed.GroupID"
        a.Caption = "Group"
        a.TypeField = CommonLib.ETypeField.Combobox_
        a.CmbValueList = listGroup
        Fields.Add(a)


        a = New CommonLib.ClsFieldsSearch
        a.Name = "RefreshByOpen"
        a.Caption = "Refresh "
        a.TypeField = CommonLib.ETypeField.Boolean_
        Fields.Add(a)

        a = New CommonLib.ClsFieldsSearch
        a.Name = "Encoding"
        a.Caption = "Encoding"
        a.TypeField = CommonLib.ETypeField.String_
        Fields.Add(a)

        a = New CommonLib.ClsFieldsSearch
        a.Name = "logon"
        a.Caption = "logon"
        a.TypeField = CommonLib.ETypeField.String_
        Fields.Add(a)

        a = New CommonLib.ClsFieldsSearch
        a.Name = "Password"
        a.Caption = "Password"
        a.TypeField = CommonLib.ETypeField.String_
        Fields.Add(a)

        a = New CommonLib.ClsFieldsSearch
        a.Name = "AddToReaderButton"
        a.Caption = "Add Reader Button"
        a.TypeField = CommonLib.ETypeField.Boolean_
        Fields.Add(a)


        a = New CommonLib.ClsFieldsSearch
        a.Name = "Webservice"
        a.Caption = "Use Web Service"
        a.TypeField = CommonLib.ETypeField.Boolean_
        Fields.Add(a)

        a = New CommonLib.ClsFieldsSearch
        a.Name = "Channel"
        a.Caption = "Channel"
        a.TypeField = CommonLib.ETypeField.String_
        Fields.Add(a)

        a = New CommonLib.ClsFieldsSearch
        a.Name = "ChannelFeed"
        a.Caption = "Channel feed"
        a.TypeField = CommonLib.ETypeField.Boolean_
        Fields.Add(a)

        a = New CommonLib.ClsFieldsSearch
        a.Name = "HiddenMenu"
        a.Caption = "Hidden Menu"
        a.TypeField = CommonLib.ETypeField.Boolean_
        Fields.Add(a)

        a = New CommonLib.ClsFieldsSearch
        a.Name = "KeepItem"
        a.Caption = "Keep items Menu"
        a.TypeField = CommonLib.ETypeField.Boolean_
        Fields.Add(a)


        a = New CommonLib.ClsFieldsSearch
        a.Name = "PictureTop"
        a.Caption = "Image Top"
        a.TypeField = CommonLib.ETypeField.String_
        Fields.Add(a)


        a = New CommonLib.ClsFieldsSearch
        a.Name = "PictureBackGround"
        a.Caption = "Background"
        a.TypeField = CommonLib.ETypeField.String_
        Fields.Add(a)

        a = New CommonLib.ClsFieldsSearch
        a.Name = "SchemaColor"
        a.Caption = "Schema Color"
        a.TypeField = CommonLib.ETypeField.String_
        Fields.Add(a)

        a = New CommonLib.ClsFieldsSearch
        a.Name = "IconFeed"
        a.Caption = "Icon Feed"
        a.TypeField = CommonLib.ETypeField.String_
        Fields.Add(a)

        a = New CommonLib.ClsFieldsSearch
        a.Name = "FontSize"
        a.Caption = "FontSize"
        a.TypeField = CommonLib.ETypeField.Integer_
        Fields.Add(a)

        a = New CommonLib.ClsFieldsSearch
        a.Name = "VisibleDate"
        a.Caption = "Date Visible"
        a.TypeField = CommonLib.ETypeField.Boolean_
        Fields.Add(a)

        a = New CommonLib.ClsFieldsSearch
        a.Name = "VisibleAuthor"
        a.Caption = "Author Visible"
        a.TypeField = CommonLib.ETypeField.Boolean_
        Fields.Add(a)

        a = New CommonLib.ClsFieldsSearch
        a.Name = "TargetLink"
        a.Caption = "TargetLink"
        a.TypeField = CommonLib.ETypeField.String_
        Fields.Add(a)


        a = New CommonLib.ClsFieldsSearch
        a.Name = "SearchFeed"
        a.Caption = "Search Feed"
        a.TypeField = CommonLib.ETypeField.Boolean_
        Fields.Add(a)

        ' Built the same way as the group list, from each search engine with a non-Null
        ' NameSearch.
        Dim ValuesSearchFeed As CommonLib.ClsTextID
        Dim listSearchFeed As New ArrayList
        Dim SearchFeed As New Crm.ClsSearchFeed
        For i As Integer = 0 To SearchFeed.DvwSearchFeed.Count - 1
            If Not IsDBNull(SearchFeed.DvwSearchFeed(i).Item("NameSearch")) Then
                ValuesSearchFeed = New CommonLib.ClsTextID
                ValuesSearchFeed.text = SearchFeed.DvwSearchFeed(i).Item("NameSearch")
                ValuesSearchFeed.ID = SearchFeed.DvwSearchFeed(i).Item("SearchFeedID").ToString

                listSearchFeed.Add(ValuesSearchFeed)
            End If
        Next


        a = New CommonLib.ClsFieldsSearch
        a.Name = "RssFeed.SearchFeedID"
        a.Caption = "Search Engine"
        a.TypeField = CommonLib.ETypeField.Combobox_
        a.CmbValueList = listSearchFeed
        Fields.Add(a)



        ColActionFields.AllFields = Fields
        ColActionFields.AddCriteria()
        ColActionFields.BuildScreen(GrdSelection)

    End Sub
    ''' <summary>
    ''' Created with the control so its events are wired from the start; a non-empty SQL makes every
    ''' refresh rerun the search instead of reloading.
    ''' </summary>
    Dim WithEvents ColActionFields As New CommonLib.ClsFieldsSearchActionCollection
    ''' <summary>
    ''' Saves the current criteria under the name of the selected query.
    ''' </summary>
    Private Sub BtnQrySave_Click() Handles ColActionFields.ViewSaveClick
        Dim q As QueryItem = CmbQueries.SelectedItem
        ClsQueryManiputation.save(q.Name, NameSelection, ColActionFields)
    End Sub

    ''' <summary>
    ''' A cancelled or empty name does nothing; otherwise the query is saved and the combo is
    ''' reloaded under the IsLoadingQueries guard.
    ''' </summary>
    Private Sub BtnQrySaveAs_Click() Handles ColActionFields.ViewSaveAsClick
        Dim result As String = InputBox("Name for Query", "Save")
        If result <> "" Then
            ClsQueryManiputation.save(result, NameSelection, ColActionFields)
            OpenQueries()
        End If
    End Sub

    ''' <summary>
    ''' Deletes the selected saved query, clears the criteria panel and reloads the combo.
    ''' </summary>
    Private Sub BtnQryDelete_Click() Handles ColActionFields.ViewDeleteClick
        Dim q As QueryItem = CmbQueries.SelectedItem
        ClsQueryManiputation.DeleteQuery(q, NameSelection)
        GrdSelection.Children.Clear()
        OpenQueries()
    End Sub

    Private Sub BtnDown_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnDown.Click
        CommandDown()
    End Sub

    Private Sub BtnUp_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnUp.Click
        CommandUp()
    End Sub

    ''' <summary>
    ''' Finds the selected row in the displayed view and, unless it is first, swaps its Sequence
    ''' with the row above. Both are saved through a separate ClsRssFeed, the list is reloaded, and
    ''' the moved row is reselected at s - 1. With no selection, reading selected throws, and the
    ''' Try ends the move without change.
    ''' </summary>
    Public Sub CommandUp()
        Try
            Dim selected As System.Data.DataRowView = LstRssFeed.SelectedItem
            Dim s As Integer = LstRssFeed.SelectedIndex

            ' Set before knowing whether a move will happen.
            Refresh.Refresh_RssFeed = True

            For i As Integer = 0 To DvwRssFeed.Count - 1
                If DvwRssFeed(i).Item("RssFeedID") = selected.Item("RssFeedID") Then
                    If i <> 0 Then
                        Dim first As Long = DvwRssFeed(i).Item("Sequence")
                        Dim second As Long = DvwRssFeed(i - 1).Item("Sequence")
                        ' Equal numbers would not change the order after a swap. Example: both are
                        ' 5, so the selected row gets 4 and the row above gets 5. With 7 and 3 the
                        ' selected row gets 3 and the row above gets 7.
                        If first = second Then second = second - 1
                        Dim firstID As Guid = DvwRssFeed(i).Item("RssFeedID")
                        Dim secondID As Guid = DvwRssFeed(i - 1).Item("RssFeedID")
                        Dim Feed As New Crm.ClsRssFeed
                        Feed.Fetch(firstID)
                        Feed.Sequence = second
                        Feed.Update()
                        Feed.Fetch(secondID)
                        Feed.Sequence = first
                        Feed.Update()

                        RssFeed.ResetList()
                        RssFeed.DvwRssFeed.RowFilter = Filter
                        BindData()
                        SelectRow(s - 1)
                        Exit For
                    End If
                End If
            Next
            statusButton()
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Mirror of CommandUp: unless the selected row is last, it swaps Sequence with the row below
    ''' and reselects at s + 1.
    ''' </summary>
    Public Sub CommandDown()
        Try
            Dim selected As System.Data.DataRowView = LstRssFeed.SelectedItem
            Dim s As Integer = LstRssFeed.SelectedIndex
            Refresh.Refresh_RssFeed = True
            For i As Integer = 0 To DvwRssFeed.Count - 1
                If DvwRssFeed(i).Item("RssFeedID") = selected.Item("RssFeedID") Then
                    If i <> (DvwRssFeed.Count - 1) Then
                        Dim first As Long = DvwRssFeed(i).Item("Sequence")
                        Dim second As Long = DvwRssFeed(i + 1).Item("Sequence")
                        ' Equal numbers are separated the other way. Example: both are 5, so the
                        ' selected row gets 6 and the row below gets 5.
                        If first = second Then second = second + 1

                        Dim firstID As Guid = CType(DvwRssFeed(i).Item("RssFeedID"), Guid)
                        Dim secondID As Guid = CType(DvwRssFeed(i + 1).Item("RssFeedID"), Guid)
                        Dim Feed As New Crm.ClsRssFeed
                        Feed.Fetch(firstID)
                        Feed.Sequence = second
                        Feed.Update()
                        Feed.Fetch(secondID)
                        Feed.Sequence = first
                        Feed.Update()

                        RssFeed.ResetList()
                        RssFeed.DvwRssFeed.RowFilter = Filter
                        BindData()
                        SelectRow(s + 1)
                        Exit For
                    End If
                End If
            Next
            statusButton()
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Only sets opacity: Down is dimmed on the last row and Up on the first; enabling is handled
    ''' by BindData and header sorting.
    ''' </summary>
    Public Sub statusButton()
        If LstRssFeed.SelectedIndex = LstRssFeed.Items.Count - 1 Then
            BtnDown.Opacity = 0.5
        Else
            BtnDown.Opacity = 1
        End If
        If LstRssFeed.SelectedIndex = 0 Then
            BtnUp.Opacity = 0.5
        Else
            BtnUp.Opacity = 1
        End If
    End Sub


    ''' <summary>
    ''' Exports the single selected feed; the cursor is reset in Finally, and an exception from the
    ''' export is not caught here.
    ''' </summary>
    Private Sub BtnExport_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnExport.Click
        If Not IsRowSelected Then
            MsgBox("Select first a Row", MsgBoxStyle.Information)
            Exit Sub
        End If

        Dim RssFeedSelected As Guid = SelectValue
        Dim ExportBuisinessItem As New Crm.ExportBuisiness
        Mouse.OverrideCursor = Cursors.Wait
        Try
            ExportBuisinessItem.ExportRssFeed(RssFeedSelected, True)
        Finally
            Mouse.OverrideCursor = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Exports every selected feed to a database chosen by Connection.SelectConnection, with
    ''' options.Database as the source. An empty choice does nothing, and the local ConnectionString
    ''' hides the property.
    ''' </summary>
    Private Sub BtnExportDatabase_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnExportDatabase.Click
        If Not IsRowSelected Then
            MsgBox("Select first a Row", MsgBoxStyle.Information)
            Exit Sub
        End If
        Dim listFeeds As New List(Of Guid)
        Dim ConnectionString As String = Connection.SelectConnection

        If ConnectionString <> "" Then
            Mouse.OverrideCursor = Cursors.Wait
            For i As Integer = 0 To LstRssFeed.SelectedItems.Count - 1
                Dim Results As DataRowView = LstRssFeed.SelectedItems(i)
                If Not Results Is Nothing Then
                    listFeeds.Add(Results.Item("RssFeedID"))
                End If
            Next
            Dim MyDatabase As New Crm.ExportBuisinessDataBase
            Try
                MyDatabase.ExportRssFeed(listFeeds, ClsGlobal.ToConnectionstring(options.Database), ConnectionString)
            Finally
                Mouse.OverrideCursor = Nothing
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Collapses only the New button; update and delete stay available.
    ''' </summary>
    Public Sub HideButton()
        BtnNew.Visibility = Visibility.Collapsed
    End Sub

End Class
