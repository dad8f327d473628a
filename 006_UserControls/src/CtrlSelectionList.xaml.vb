''' <summary>
''' The list part shared by the Ctrl*Selection controls: a search box over the records of one Crm
''' class, sorted by name. Picking a record raises ClickItem (ClickItemLong for a Long key), the
''' close mark raises ClickClose and the extended edit footer or menu raises ClickEdit. Each
''' Ctrl*Selection class names its key column, its name column and its Crm list query.
''' </summary>
Partial Public MustInherit Class CtrlSelectionList
    Inherits System.Windows.Controls.UserControl
    Implements Interfaces.ISelection

    Public Event ClickClose() Implements Interfaces.ISelection.ClickClose
    Public Event ClickEdit() Implements Interfaces.ISelection.ClickEdit
    Public Event ClickItemListUrl(ByVal url As System.Collections.Generic.List(Of String)) Implements Interfaces.ISelection.ClickItemListUrl
    Public Event ClickItemUrl(ByVal url As String) Implements Interfaces.ISelection.ClickItemUrl
    Public Event ClickItem(ByVal Gd As System.Guid) Implements Interfaces.ISelection.ClickItem
    Public Event ClickItemLong(ByVal ID As Long) Implements Interfaces.ISelection.ClickItemLong

    Private ReadOnly _IDField As String
    Private ReadOnly _NameField As String
    Private ReadOnly _Label As String
    Private ReadOnly _HasHiddenField As Boolean
    Private _connectionstring As String = ""
    Private _ExtraFilter As String = ""
    Private _NoHidden As Boolean
    Private _UniqueIdentifier As System.Guid
    Private _SearchText As String = ""
    Dim dvw As System.Data.DataView

    ''' <summary>
    ''' IDField is the key column, NameField the column shown, searched and sorted on, Label the
    ''' search box caption. HasHiddenField tells that the table has a Hidden column for Hidden to
    ''' filter on.
    ''' </summary>
    Protected Sub New(ByVal IDField As String, ByVal NameField As String, ByVal Label As String, ByVal HasHiddenField As Boolean)
        InitializeComponent()
        _IDField = IDField
        _NameField = NameField
        _Label = Label
        _HasHiddenField = HasHiddenField
        LstItems.DisplayMemberPath = NameField
    End Sub

    ''' <summary>
    ''' The records of the Crm class that match Criteria, read through ConnectionString.
    ''' </summary>
    Protected MustOverride Function GetList(ByVal Criteria As String) As System.Data.DataView

    Public Property ConnectionString() As String
        Get
            Return _connectionstring
        End Get
        Set(ByVal value As String)
            _connectionstring = value
        End Set
    End Property

    Public Property ExtraFilter As String
        Get
            ' As in the feed panel: with Hidden True the hidden rows are left out, for the tables
            ' that have a Hidden column.
            If Hidden = True And _HasHiddenField Then
                If _ExtraFilter = "" Then
                    Return " Hidden = False"
                End If
                Return _ExtraFilter & " and Hidden = False"
            End If
            Return _ExtraFilter
        End Get
        Set(ByVal value As String)
            _ExtraFilter = value
        End Set
    End Property

    Public Property Hidden As Boolean Implements Interfaces.ISelection.Hidden
        Get
            Return _NoHidden
        End Get
        Set(ByVal value As Boolean)
            _NoHidden = value
        End Set
    End Property

    Public Property UniqueIdentifier As System.Guid Implements Interfaces.ISelection.UniqueIdentifier
        Get
            Return _UniqueIdentifier
        End Get
        Set(ByVal value As System.Guid)
            _UniqueIdentifier = value
        End Set
    End Property

#Region "Load"
    Public Sub Load() Implements Interfaces.ISelection.Load
        initForm()
        loadAlfabet()
    End Sub

    ''' <summary>
    ''' Non-administrators lose the extended edit footer.
    ''' </summary>
    Public Sub initForm()
        If user.Administrator = False Then
            imgEdit.Visibility = System.Windows.Visibility.Hidden
            GridEditInvisible()
        Else
            imgEdit.Visibility = System.Windows.Visibility.Visible
            SptExtendedEditFooter.Visibility = System.Windows.Visibility.Visible
            BrdExtendedEditFooter.Visibility = System.Windows.Visibility.Visible
        End If
        SetFocusText()
    End Sub

    ''' <summary>
    ''' Reads the list again with ExtraFilter, sorted by name, and keeps the current search text.
    ''' </summary>
    Public Sub loadAlfabet()
        SearchAlfabet.LabelSearch = _Label
        dvw = GetList(ExtraFilter)
        If dvw Is Nothing Then
            LstItems.ItemsSource = Nothing
            Exit Sub
        End If
        dvw.Sort = _NameField
        dosearch(_SearchText)
        LstItems.ItemsSource = dvw
    End Sub

    Public Sub Refresh() Implements Interfaces.ISelection.Refresh
        loadAlfabet()
    End Sub

    Public Sub Unload() Implements Interfaces.ISelection.Unload
        LstItems.ItemsSource = Nothing
        dvw = Nothing
    End Sub

    ''' <summary>
    ''' A selection window shows a list of fixed height, so the window can take its height from
    ''' the control, and has no close mark.
    ''' </summary>
    Public Sub LayoutSelectionScreen()
        LstItems.Height = 300
        imgClose.Visibility = System.Windows.Visibility.Collapsed
    End Sub

    Public Sub GridEditInvisible()
        SptExtendedEditFooter.Visibility = System.Windows.Visibility.Hidden
        BrdExtendedEditFooter.Visibility = System.Windows.Visibility.Hidden
    End Sub

    Public Sub SetVisibility(ByVal VisState As System.Windows.Visibility) Implements Interfaces.ISelection.SetVisibility
        Me.Visibility = VisState
    End Sub

    Public Sub SetFocusText() Implements Interfaces.ISelection.SetFocusText
        SearchAlfabet.Focus()
        SearchAlfabet.setFocusText()
    End Sub

    Private Sub CtrlSelectionList_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        SetFocusText()
    End Sub
#End Region

#Region "Selected item"
    Public Function IsItemSelected() As Boolean
        Return LstItems.SelectedItem IsNot Nothing
    End Function

    ''' <summary>
    ''' The key of the selected row, or Nothing when no row is selected.
    ''' </summary>
    Protected Function SelectedID() As Object
        If IsItemSelected() Then
            Return CType(LstItems.SelectedItem, System.Data.DataRowView)(_IDField)
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' A left click on a row raises ClickItem with its key, or ClickItemLong when the key is a
    ''' number.
    ''' </summary>
    Private Sub LstItems_PreviewMouseLeftButtonUp(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles LstItems.PreviewMouseLeftButtonUp
        If System.Windows.Controls.ItemsControl.ContainerFromElement(LstItems, TryCast(e.OriginalSource, System.Windows.DependencyObject)) Is Nothing Then
            Exit Sub
        End If
        If IsItemSelected() Then
            Dim ID As Object = SelectedID()
            If TypeOf ID Is System.Guid Then
                RaiseEvent ClickItem(CType(ID, System.Guid))
            Else
                RaiseEvent ClickItemLong(CLng(ID))
            End If
        End If
    End Sub
#End Region

#Region "Search"
    Private Sub SearchAlfabet_EnterClick(ByVal txt As String) Handles SearchAlfabet.EnterClick
        dosearch(txt)
    End Sub
    Private Sub SearchAlfabet_searchChanged(ByVal txt As String) Handles SearchAlfabet.searchChanged
        dosearch(txt)
    End Sub
    Private Sub SearchAlfabet_AlfabeticClick() Handles SearchAlfabet.AlfabeticClick
        _SearchText = ""
        loadAlfabet()
    End Sub

    ''' <summary>
    ''' Keeps the rows whose name contains txt anywhere. The characters that the row filter's like
    ''' reads as wildcards or brackets are enclosed in brackets, so they match themselves.
    ''' </summary>
    Sub dosearch(ByVal txt As String)
        _SearchText = txt
        If dvw Is Nothing Then
            Exit Sub
        End If
        If txt = "" Then
            dvw.RowFilter = ""
            Exit Sub
        End If
        Dim pattern As New System.Text.StringBuilder
        For Each ch As Char In txt
            Select Case ch
                Case "*"c, "%"c, "["c, "]"c
                    pattern.Append("[").Append(ch).Append("]")
                Case "'"c
                    pattern.Append("''")
                Case Else
                    pattern.Append(ch)
            End Select
        Next
        dvw.RowFilter = "[" & _NameField & "] like '%" & pattern.ToString & "%'"
    End Sub
#End Region

#Region "Close and extended edit"
    Private Sub imgClose_MouseLeftButtonDown(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles imgClose.MouseLeftButtonDown
        RaiseEvent ClickClose()
    End Sub
    Private Sub SptExtendedEditFooter_MouseLeftButtonDown(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles SptExtendedEditFooter.PreviewMouseLeftButtonDown
        RaiseEvent ClickEdit()
    End Sub
    Private Sub Rmatagrid_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Rmatagrid.Click
        RaiseEvent ClickEdit()
    End Sub

    ''' <summary>
    ''' As in the feed panel, switches whether the side panel closes after a pick.
    ''' </summary>
    Private Sub RmHid_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles RmHid.Click
        If options.HidePanels = True Then
            options.HidePanels = False
        Else
            options.HidePanels = True
        End If
    End Sub
#End Region

End Class
