' Hosts a search-robot list control in a window so the caller can pick one record and read back
' its Guid. The caller builds the window, may set Extrafilter, shows it, and reads ReturnOk and
' SearchRobotsID once it hides. The OK button, the Enter key and a click on an item all go through
' OkClick. The Cancel button and the Escape key go through CancelClick. The window's height
' follows the list's actual height plus 75.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media.Animation
Imports APTextBox
''' <summary>
''' Interaction logic for ScrSearchRobotsSelection.xaml
''' </summary>
Partial Public Class ScrSearchRobotsSelection
    Inherits System.Windows.Window
    Private _ReturnOk As Boolean
    Public Property ReturnOk() As Boolean
        Get
            Return _ReturnOk
        End Get
        Set(ByVal value As Boolean)
            _ReturnOk = value
        End Set
    End Property

    ''' <summary>
    ''' Passes the connection string to the list before applying the selection layout. Unlike the
    ''' parameterless constructor, this one does not call Load.
    ''' </summary>
    Sub New(ByVal ConnectionString As String)

        ' This call is required by the designer.
        InitializeComponent()
        SearchRobots.ConnectionString = ConnectionString
        SearchRobots.LayoutSelectionScreen()
        ' Add any initialization after the InitializeComponent() call.

    End Sub
    ''' <summary>
    ''' Loads the list itself and collapses Rmatagrid and RmHid before the selection layout is
    ''' applied.
    ''' </summary>
    Sub New()

        ' This call is required by the designer.
        InitializeComponent()
        SearchRobots.Load()
        SearchRobots.Rmatagrid.Visibility = Windows.Visibility.Collapsed
        SearchRobots.RmHid.Visibility = Windows.Visibility.Collapsed
        SearchRobots.LayoutSelectionScreen()
        ' Add any initialization after the InitializeComponent() call.

    End Sub

    Private Sub BtnOk_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnOk.Click
        OkClick()
    End Sub
    ''' <summary>
    ''' Does nothing unless the list reports a selected item, so OK or Enter with no selection
    ''' leaves the window open and ReturnOk unchanged.
    ''' </summary>
    Sub OkClick()
        If SearchRobots.IsItemSelected = True Then
            SearchRobotsID = SearchRobots.GetSearchRobotsID
            ReturnOk = True
            Me.Hide()
        End If

    End Sub
    ''' <summary>
    ''' Nothing on a Guid gives Guid.Empty, which stays until a selection is confirmed.
    ''' </summary>
    Private _SearchRobotsID As Guid = Nothing
    Public Property SearchRobotsID() As Guid
        Get
            Return _SearchRobotsID
        End Get
        Set(ByVal value As Guid)
            _SearchRobotsID = value
        End Set
    End Property


    Public Sub Extrafilter(ByVal filter As String)
        SearchRobots.ExtraFilter = filter
    End Sub

    Private Sub BtnCancel_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnCancel.Click
        CancelClick()
    End Sub
    Sub CancelClick()
        ReturnOk = False
        Me.Hide()
    End Sub
    ''' <summary>
    ''' The event's Guid argument is not used; OkClick reads the ID from the list again.
    ''' </summary>
    Private Sub SearchRobots_ClickItem(ByVal SearchRobotsID As Guid) Handles SearchRobots.ClickItem
        OkClick()
    End Sub
    Private Sub ScrConnectionsSelection_Loaded(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        Try
            ' Any exception here is swallowed and the window keeps its current height. For
            ' example, a list 400 high gives a window 475 high.
            Height = SearchRobots.ActualHeight + 75
        Catch
        End Try

    End Sub
    Private Sub msgboxxaml_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown
        If e.Key = Key.Escape Then
            CancelClick()
        End If
        If e.Key = Key.Enter Then
            OkClick()
        End If
    End Sub

    Private Sub Favorites_SizeChanged(ByVal sender As Object, ByVal e As System.Windows.SizeChangedEventArgs) Handles SearchRobots.SizeChanged
        Try
            ' Resizes the window whenever the list's size changes, using the same 75 margin.
            Height = SearchRobots.ActualHeight + 75
        Catch
        End Try

    End Sub
End Class
