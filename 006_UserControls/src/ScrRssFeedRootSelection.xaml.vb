''' <summary>
''' Shows the embedded RssFeedRoot list as a pick-one dialog and reports the outcome through
''' ReturnOk and RssFeedRootID once the dialog hides itself. The OK button, the Enter key and a
''' click on a list item all go through OkClick, which accepts only when the list reports a selected
''' item. The Cancel button and Escape go through CancelClick, which clears ReturnOk. On load and on
''' every resize of the list, the dialog height is set to the list's actual height plus 75.
''' </summary>
Public Class ScrRssFeedRootSelection
    Private _ReturnOk As Boolean
    Private _RssFeedRootID As Long

    ''' <summary>
    ''' Uses Hidden rather than Collapsed, so the footer parts and edit image keep their layout
    ''' space while invisible.
    ''' </summary>
    Public Sub setEditInvisible()
        RssFeedRoot.SptExtendedEditFooter.Visibility = Visibility.Hidden
        RssFeedRoot.BrdExtendedEditFooter.Visibility = Visibility.Hidden
        RssFeedRoot.imgEdit.Visibility = Visibility.Hidden
    End Sub

    Public Sub LoadAlfabet()
        RssFeedRoot.loadAlfabet()
    End Sub

    ''' <summary>
    ''' Gives the list its connection string before laying it out; unlike the parameterless
    ''' constructor it neither calls Load nor collapses Rmatagrid.
    ''' </summary>
    Public Sub New(ByVal ConnectionString As String)

        ' This call is required by the designer.
        InitializeComponent()
        RssFeedRoot.ConnectionString = ConnectionString

        ' Add any initialization after the InitializeComponent() call.
        RssFeedRoot.LayoutSelectionScreen()
    End Sub
    ''' <summary>
    ''' Loads the list and collapses Rmatagrid before switching it to the selection layout.
    ''' </summary>
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()
        RssFeedRoot.Load()
        RssFeedRoot.Rmatagrid.Visibility = Visibility.Collapsed

        ' Add any initialization after the InitializeComponent() call.
        RssFeedRoot.LayoutSelectionScreen()
    End Sub


    Private Sub BtnOk_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnOk.Click
        OkClick()
    End Sub
    ''' <summary>
    ''' When nothing is selected this does nothing: the dialog stays open and ReturnOk keeps its
    ''' previous value.
    ''' </summary>
    Public Sub OkClick()
        If RssFeedRoot.IsItemSelected Then
            RssFeedRootID = RssFeedRoot.GetRssFeedRootID
            ReturnOk = True
            Hide()
        End If
    End Sub
    Public Property ReturnOk() As Boolean
        Get
            Return _ReturnOk
        End Get
        Set(ByVal Value As Boolean)
            _ReturnOk = Value
        End Set
    End Property
    ''' <summary>
    ''' Written only by OkClick, so after a cancel it still holds any earlier accepted ID; read it
    ''' only when ReturnOk is True.
    ''' </summary>
    Public Property RssFeedRootID() As Long
        Get
            Return _RssFeedRootID
        End Get
        Set(ByVal Value As Long)
            _RssFeedRootID = Value
        End Set
    End Property

    Public Sub Extrafilter(ByVal filter As String)
        RssFeedRoot.ExtraFilter = filter
    End Sub
    Private Sub BtnCancel_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnCancel.Click
        CancelClick()
    End Sub
    Public Sub CancelClick()
        [ReturnOk] = False
        Hide()
    End Sub

    ''' <summary>
    ''' The event's ID argument is ignored, because OkClick reads the ID from the list again.
    ''' </summary>
    Private Sub RssFeedRoot_ClickItem(ByVal RssFeedRootID As Long) Handles RssFeedRoot.ClickItemLong
        OkClick()
    End Sub
    Private Sub ScrConnectionsSelection_Loaded(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles MyBase.Loaded
        Try
            ' Adds a fixed 75 to the list's rendered height, e.g. a list 400 high gives a dialog
            ' 475 high; SizeChanged repeats this so the two stay in step.
            Me.Height = RssFeedRoot.ActualHeight + 75
        Catch
        End Try
    End Sub
    Private Sub msgboxxaml_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Input.KeyEventArgs) Handles MyBase.KeyDown
        If e.Key = System.Windows.Input.Key.Escape Then
            CancelClick()
        End If
        ' Enter uses the same checked path as the OK button, so it is ignored while no item is
        ' selected.
        If e.Key = System.Windows.Input.Key.Enter Then
            OkClick()
        End If
    End Sub

    Private Sub Favorites_SizeChanged(ByVal sender As System.Object, ByVal e As System.Windows.SizeChangedEventArgs) Handles RssFeedRoot.SizeChanged
        Try
            Me.Height = RssFeedRoot.ActualHeight + 75
        Catch
        End Try
    End Sub

End Class
