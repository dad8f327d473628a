' Runs a dialog window in which the user picks one windows program from the embedded
' WindowsProgram list, and reports the choice through ReturnOk and WindowProgramID. The OK button,
' the Enter key and a click on a list item all go through OkClick, which closes the window only
' when an item is selected. Cancel and Escape go through CancelClick, which sets ReturnOk to
' False. The window is hidden rather than closed, so the caller can still read both properties
' afterwards. The window's height follows the list's height plus 75.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media.Animation


Public Class ScrWindowsProgramSelection
    Private _ReturnOk As Boolean
    Private _WindowProgramID As Guid

    ''' <summary>
    ''' The connection string is handed to the list before it is laid out; unlike the parameterless
    ''' constructor, this one neither calls Load nor collapses the list's two inner parts.
    ''' </summary>
    Public Sub New(ByVal ConnectionString As String)

        ' This call is required by the designer.
        InitializeComponent()
        WindowsProgram.ConnectionString = ConnectionString
        WindowsProgram.LayoutSelectionScreen()
        ' Add any initialization after the InitializeComponent() call.

    End Sub
    ''' <summary>
    ''' Load runs first, then Rmatagrid and RmHid are collapsed, and only then is the selection
    ''' layout applied.
    ''' </summary>
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()
        WindowsProgram.Load()
        WindowsProgram.Rmatagrid.Visibility = Windows.Visibility.Collapsed
        WindowsProgram.RmHid.Visibility = Windows.Visibility.Collapsed
        WindowsProgram.LayoutSelectionScreen()
        ' Add any initialization after the InitializeComponent() call.

    End Sub
    Private Sub BtnOk_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnOk.Click
        OkClick()
    End Sub
    Public Sub OkClick()

        ' With nothing selected, the window stays open and ReturnOk and WindowProgramID keep their
        ' earlier values, so Enter or OK does nothing.
        If WindowsProgram.IsItemSelected() Then
            WindowProgramID = WindowsProgram.GetWindowProgramID()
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
    Public Property WindowProgramID() As Guid
        Get
            Return _WindowProgramID
        End Get
        Set(ByVal value As Guid)
            _WindowProgramID = value
        End Set
    End Property
    Public Sub Extrafilter(ByVal filter As String)
        WindowsProgram.ExtraFilter = filter
    End Sub
    Private Sub BtnCancel_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnCancel.Click
        CancelClick()
    End Sub
    Public Sub CancelClick()
        ReturnOk = False
        Me.Hide()
    End Sub
    Private Sub WindowsProgram_ClickItem(ByVal WindowProgramID As System.Guid) Handles WindowsProgram.ClickItem
        OkClick()
    End Sub
    ''' <summary>
    ''' The height is set once the window is loaded and again on each list resize, with any failure
    ''' ignored; for example, a list 400 high gives a window 475 high.
    ''' </summary>
    Private Sub ScrConnectionsSelection_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles MyBase.Loaded
        Try
            Me.Height = WindowsProgram.ActualHeight + 75
        Catch
        End Try
    End Sub
    Private Sub msgboxxaml_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Input.KeyEventArgs) Handles MyBase.KeyDown
        If e.Key = Key.Escape Then
            CancelClick()
        End If
        If e.Key = Key.Enter Then
            OkClick()
        End If
    End Sub
    Private Sub Favorites_SizeChanged(ByVal sender As Object, ByVal e As System.Windows.SizeChangedEventArgs) Handles WindowsProgram.SizeChanged
        Try
            Me.Height = WindowsProgram.ActualHeight + 75
        Catch
        End Try
    End Sub

  
End Class
