''' <summary>
''' Modal picker around CtrlMultipleLinkSelection. After the window hides, callers read ReturnOk
''' and MutipleLinkID.
''' </summary>
Partial Public Class ScrMultipleLinkSelection
    Inherits System.Windows.Window

    ''' <summary>
    ''' False until a selection is confirmed. Closing by the title bar does not call CancelClick, so
    ''' the value stays as it was.
    ''' </summary>
    Private _ReturnOk As Boolean
    ''' <summary>
    ''' Starts as the empty Guid. CancelClick leaves it untouched, so it is meaningful only when
    ''' ReturnOk is True.
    ''' </summary>
    Private _MutipleLinkID As System.Guid = Nothing

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        MultipleLinks.Load()
        ' Collapsed, not hidden, so these take no space before LayoutSelectionScreen arranges the
        ' picker.
        MultipleLinks.Rmatagrid.Visibility = System.Windows.Visibility.Collapsed
        MultipleLinks.RmHid.Visibility = System.Windows.Visibility.Collapsed
        MultipleLinks.LayoutSelectionScreen()
    End Sub

    Private Sub BtnOk_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnOk.Click
        OkClick()
    End Sub
    Public Sub OkClick()
        ' Without a selected item nothing changes and the window stays open. This also applies
        ' when Return is pressed.
        If MultipleLinks.IsItemSelected Then
            MutipleLinkID = MultipleLinks.GetMutipleLinkID
            ReturnOk = True
            ' Hidden rather than closed: ShowDialog returns, and the properties stay readable on
            ' the same instance.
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
    Public Property MutipleLinkID() As System.Guid
        Get
            Return _MutipleLinkID
        End Get
        Set(ByVal value As System.Guid)
            _MutipleLinkID = value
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
    ''' The passed ID is ignored; OkClick fetches it from the control through GetMutipleLinkID.
    ''' </summary>
    Private Sub MultipleLinks_ClickItem(ByVal MutipleLinkID As System.Guid) Handles MultipleLinks.ClickItem
        OkClick()
    End Sub
    Private Sub ScrMultipleLinkSelection_Loaded(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        Try
            ' The 75 leaves room for the button row.
            Me.Height = MultipleLinks.ActualHeight + 75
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
    ''' Recomputes the window height on every resize of the list, for example 300 plus 75 gives 375.
    ''' Errors are swallowed and the old height stays.
    ''' </summary>
    Private Sub MultipleLinks_SizeChanged(ByVal sender As System.Object, ByVal e As System.Windows.SizeChangedEventArgs) Handles MultipleLinks.SizeChanged
        Try
            Me.Height = MultipleLinks.ActualHeight + 75
        Catch ex As Exception

        End Try
    End Sub
    Public Sub setEditInvisible()
        ' Hidden keeps the space of these three parts, so the rest of the layout does not shift
        ' when they disappear.
        MultipleLinks.SptExtendedEditFooter.Visibility = System.Windows.Visibility.Hidden
        MultipleLinks.BrdExtendedEditFooter.Visibility = System.Windows.Visibility.Hidden
        MultipleLinks.imgEdit.Visibility = System.Windows.Visibility.Hidden
    End Sub
    Public Sub LoadAlfabet()
        ' Only forwards to the control's loadAlfabet.
        MultipleLinks.loadAlfabet()
    End Sub
End Class
