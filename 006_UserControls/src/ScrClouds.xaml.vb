' Window that lets the user pick one cloud from the embedded Clouds list and hands the choice back
' through ReturnOk and CloudID. OK, Return and a click on a list item all go through OkClick,
' while Cancel and Escape go through CancelClick. The window is hidden rather than closed, so the
' instance and its properties stay readable afterwards, and its height follows the list's height.
Imports System
Imports System.Windows
Imports System.Windows.Controls
Imports Interfaces

Partial Public Class ScrCloudsSelection
    Inherits Window
    Private _ReturnOk As Boolean
    Private _CloudID As Guid = Nothing
    Public Sub New(ByVal ConnectionString As String)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Clouds.ConnectionString = ConnectionString
        ' This path sets the connection string before the layout call but calls no Load and leaves
        ' Rmatagrid and RmHid visible, unlike the parameterless constructor.
        Clouds.LayoutSelectionScreen()
    End Sub
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Clouds.Load()
        Clouds.Rmatagrid.Visibility = Visibility.Collapsed
        Clouds.RmHid.Visibility = Visibility.Collapsed
        Clouds.LayoutSelectionScreen()
    End Sub

    Private Sub BtnOk_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnOk.Click
        OkClick()
    End Sub
    Public Sub OkClick()
        ' With nothing selected the call does nothing and the window stays open, so OK or Return
        ' cannot close it empty.
        If Clouds.IsItemSelected Then
            CloudID = Clouds.GetCloudID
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
    Public Property CloudID() As Guid
        Get
            Return _CloudID
        End Get
        Set(ByVal value As Guid)
            _CloudID = value
        End Set
    End Property
    Public Sub Extrafilter(ByVal filter As String)
        Clouds.ExtraFilter = filter
    End Sub
    Private Sub BtnCancel_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnCancel.Click
        CancelClick()
    End Sub
    Public Sub CancelClick()
        ReturnOk = False
        Me.Hide()
    End Sub
    ''' <summary>
    ''' The ID argument is ignored; OkClick reads it back from the list, so an item click acts
    ''' exactly like OK.
    ''' </summary>
    Private Sub Clouds_ClickItem(ByVal CloudID As System.Guid) Handles Clouds.ClickItem
        OkClick()
    End Sub
    Private Sub ScrConnectionsSelection_Loaded(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        Try
            ' The 75 is added to the list height, so a list 400 high gives a window 475 high; any
            ' exception is swallowed and the height stays as it was.
            Me.Height = Clouds.ActualHeight + 75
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
    Private Sub Favorites_SizeChanged(ByVal sender As System.Object, ByVal e As System.Windows.SizeChangedEventArgs) Handles Clouds.SizeChanged
        Try
            Me.Height = Clouds.ActualHeight + 75
        Catch ex As Exception

        End Try
    End Sub

End Class
