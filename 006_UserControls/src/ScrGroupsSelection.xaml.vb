''' <summary>
''' Modal picker around CtrlGroupsSelection. After the window hides, callers read ReturnOk and
''' GroupID.
''' </summary>
Partial Public Class ScrGroupsSelection
    Inherits System.Windows.Window

    ''' <summary>
    ''' Stays False until OkClick succeeds. Closing the window any way other than CancelClick, such
    ''' as the title bar, leaves it at its last value, which is False on a fresh window.
    ''' </summary>
    Private _ReturnOk As Boolean
    ''' <summary>
    ''' Nothing gives a Guid its empty value. CancelClick does not reset it, so read it only when
    ''' ReturnOk is True.
    ''' </summary>
    Private _GroupID As System.Guid = Nothing

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Groups.Load()
        ' Collapsed rather than hidden, so these two take no layout space in the picker.
        Groups.Rmatagrid.Visibility = System.Windows.Visibility.Collapsed
        Groups.RmHid.Visibility = System.Windows.Visibility.Collapsed
        Groups.LayoutSelectionScreen()
    End Sub

    ''' <summary>
    ''' Shows the list for picking only, without the extended edit footer.
    ''' </summary>
    Public Sub SetSelectionStatus()
        Groups.GridEditInvisible()
    End Sub

    Private Sub BtnOk_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnOk.Click
        OkClick()
    End Sub
    Public Sub OkClick()
        ' With nothing selected this does nothing: the window stays open and both results keep
        ' their values. Return behaves the same way.
        If Groups.IsItemSelected Then
            GroupID = Groups.GetGroupID
            ReturnOk = True
            ' Hide rather than Close ends ShowDialog but keeps the window usable, so the caller
            ' can still read the results.
            Me.Hide()
        End If
    End Sub
    Public Property ReturnOk() As Boolean
        Get
            Return _ReturnOk
        End Get
        Set(ByVal value As Boolean)
            _ReturnOk = value
        End Set
    End Property
    Public Property GroupID() As System.Guid
        Get
            Return _GroupID
        End Get
        Set(ByVal value As System.Guid)
            _GroupID = value
        End Set
    End Property
    Private Sub BtnCancel_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnCancel.Click
        CancelClick()
    End Sub
    Public Sub CancelClick()
        ReturnOk = False
        Me.Hide()
    End Sub
    ''' <summary>
    ''' The GroupID argument goes unused and shadows the property here; OkClick reads the selection
    ''' from the control again.
    ''' </summary>
    Private Sub Groups_ClickItem(ByVal GroupID As System.Guid) Handles Groups.ClickItem
        OkClick()
    End Sub
    Private Sub ScrGroupsSelection_Loaded(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        Try
            ' The 75 leaves room for the button row.
            Me.Height = Groups.ActualHeight + 75
        Catch ex As Exception

        End Try
    End Sub
    Private Sub msgboxxaml_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown
        If e.Key = System.Windows.Input.Key.Escape Then
            CancelClick()
        End If
        If e.Key = System.Windows.Input.Key.Return Then
            OkClick()
        End If
    End Sub
    ''' <summary>
    ''' Makes the window's height follow the list, so a list 400 high gives a window 475 high. Any
    ''' failure leaves the height unchanged.
    ''' </summary>
    Private Sub Groups_SizeChanged(ByVal sender As System.Object, ByVal e As System.Windows.SizeChangedEventArgs) Handles Groups.SizeChanged
        Try
            Me.Height = Groups.ActualHeight + 75
        Catch ex As Exception

        End Try
    End Sub
End Class
