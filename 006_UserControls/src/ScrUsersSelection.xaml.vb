''' <summary>
''' Modal picker around CtrlUsersSelection. After the window hides, callers read ReturnOk and
''' UserID.
''' </summary>
Partial Public Class ScrUsersSelection
    Inherits System.Windows.Window

    ''' <summary>
    ''' False until OkClick accepts a selection; CancelClick sets it back to False, so the flag
    ''' always reflects the latest way the window was hidden.
    ''' </summary>
    Private _ReturnOk As Boolean
    ''' <summary>
    ''' Nothing for a Guid is Guid.Empty, so UserID stays empty until a selection is accepted.
    ''' </summary>
    Private _UserID As System.Guid = Nothing

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Users.Load()
        Users.Rmatagrid.Visibility = System.Windows.Visibility.Collapsed
        Users.RmHid.Visibility = System.Windows.Visibility.Collapsed
        Users.LayoutSelectionScreen()
    End Sub

    Private Sub BtnOk_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnOk.Click
        OkClick()
    End Sub
    ''' <summary>
    ''' With no item selected nothing happens: the window stays open and ReturnOk and UserID keep
    ''' their previous values.
    ''' </summary>
    Public Sub OkClick()
        If Users.IsItemSelected Then
            UserID = Users.GetUserID
            ReturnOk = True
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
    Public Property UserID() As System.Guid
        Get
            Return _UserID
        End Get
        Set(ByVal value As System.Guid)
            _UserID = value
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
    ''' A click on an item accepts it at once, through the same selection check as the OK button.
    ''' </summary>
    Private Sub Users_ClickItem(ByVal UserID As System.Guid) Handles Users.ClickItem
        OkClick()
    End Sub
    Private Sub ScrUsersSelection_Loaded(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        Try
            ' The 75 leaves room for the button row.
            Me.Height = Users.ActualHeight + 75
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Escape and Return run the same methods as Cancel and OK.
    ''' </summary>
    Private Sub msgboxxaml_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown
        If e.Key = System.Windows.Input.Key.Escape Then
            CancelClick()
        End If
        If e.Key = System.Windows.Input.Key.Return Then
            OkClick()
        End If
    End Sub
    ''' <summary>
    ''' The window height follows the control as it resizes, e.g. a 400-pixel control gives a
    ''' 475-pixel window; if setting it fails, the height stays as it was.
    ''' </summary>
    Private Sub Users_SizeChanged(ByVal sender As System.Object, ByVal e As System.Windows.SizeChangedEventArgs) Handles Users.SizeChanged
        Try
            Me.Height = Users.ActualHeight + 75
        Catch ex As Exception

        End Try
    End Sub
End Class
