''' <summary>
''' Shows the embedded RssFeed list as a pick-one dialog and reports the outcome through ReturnOk
''' and the Guid in RssFeedID once the dialog hides itself. The OK button, the Enter key and a list
''' item click all run OkClick, which accepts only when the list has a selected item. Cancel and
''' Escape run CancelClick, which clears ReturnOk. The dialog height follows the list's actual
''' height plus 75, both on load and on each resize.
''' </summary>
Public Class ScrRssFeedSelection
    Private _ReturnOk As Boolean
    Private _RssFeedID As System.Guid = New System.Guid
    Public Sub New(ByVal ConnectionString As String)

        ' This call is required by the designer.
        InitializeComponent()
        ' Hands the connection string to the list before laying it out; this path skips Load and
        ' leaves Rmatagrid and RmHid visible.
        RssFeed.ConnectionString = ConnectionString

        ' Add any initialization after the InitializeComponent() call.
        RssFeed.LayoutSelectionScreen()
    End Sub
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()
        ' Loads the list itself, then collapses both Rmatagrid and RmHid before the selection
        ' layout is applied.
        RssFeed.Load()
        RssFeed.Rmatagrid.Visibility = Visibility.Collapsed
        RssFeed.RmHid.Visibility = Visibility.Collapsed


        ' Add any initialization after the InitializeComponent() call.
        RssFeed.LayoutSelectionScreen()
    End Sub


    Private Sub BtnOk_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnOk.Click
        OkClick()
    End Sub
    ''' <summary>
    ''' With no selection nothing changes and the dialog stays open.
    ''' </summary>
    Public Sub OkClick()

        If RssFeed.IsItemSelected Then
            RssFeedID = RssFeed.GetRssFeedID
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
    ''' Set only on an accepted selection; a later cancel does not reset it, so check ReturnOk
    ''' before using it.
    ''' </summary>
    Public Property RssFeedID() As System.Guid
        Get
            Return _RssFeedID
        End Get
        Set(ByVal Value As System.Guid)
            _RssFeedID = Value
        End Set
    End Property

    Public Sub Extrafilter(ByVal filter As String)
        RssFeed.ExtraFilter = filter
    End Sub
    Private Sub BtnCancel_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnCancel.Click
        CancelClick()
    End Sub
    Public Sub CancelClick()
        [ReturnOk] = False
        Hide()
    End Sub

    ''' <summary>
    ''' OkClick reads the ID from the list again instead of using the event argument.
    ''' </summary>
    Private Sub RssFeed_ClickItem(ByVal RssFeedID As System.Guid) Handles RssFeed.ClickItem
        OkClick()
    End Sub
    Private Sub ScrConnectionsSelection_Loaded(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles MyBase.Loaded
        Try
            ' For example, a list 300 high makes the dialog 375 high.
            Me.Height = RssFeed.ActualHeight + 75
        Catch
        End Try
    End Sub
    Private Sub msgboxxaml_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Input.KeyEventArgs) Handles MyBase.KeyDown
        If e.Key = System.Windows.Input.Key.Escape Then
            CancelClick()
        End If
        If e.Key = System.Windows.Input.Key.Enter Then
            ' Enter uses the same checked path as the OK button, so it does nothing without a
            ' selection.
            OkClick()
        End If
    End Sub

    Private Sub Favorites_SizeChanged(ByVal sender As System.Object, ByVal e As System.Windows.SizeChangedEventArgs) Handles RssFeed.SizeChanged
        Try
            Me.Height = RssFeed.ActualHeight + 75
        Catch
        End Try
    End Sub

End Class
