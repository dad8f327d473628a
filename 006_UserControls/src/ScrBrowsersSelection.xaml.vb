' Lets the user pick one record from the Browsers list control and hands back its ID. The
' constructor that takes a connection string passes it to the list before laying it out. The
' parameterless one loads the list and collapses Rmatagrid first. The OK button, Enter and a click
' on a list item all run OkClick, while Cancel and Escape set ReturnOk to False. The window hides
' rather than closes, so ReturnOk and BrowserID stay readable afterwards.
Imports System.ComponentModel
Imports System.Data.SqlClient
Imports Crm.ClsBrowsers

Partial Public Class ScrBrowsersSelection
    Inherits System.Windows.Window

    Private _ReturnOk As Boolean


    Public Sub New(ConnectionString As String)
        ' This call is required by the designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        Browsers.ConnectionString = ConnectionString
        Browsers.LayoutSelectionScreen()
    End Sub


    Public Sub New()

        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        Browsers.Load()
        Browsers.Rmatagrid.Visibility = Windows.Visibility.Collapsed
        Browsers.LayoutSelectionScreen()
    End Sub

    Private Sub BtnOk_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles BtnOk.Click
        OkClick()
    End Sub
    ''' <summary>
    ''' With nothing selected this does nothing: the window stays open and ReturnOk and BrowserID
    ''' keep their previous values.
    ''' </summary>
    Public Sub OkClick()
        If Browsers.IsItemSelected Then
            BrowserID = Browsers.GetBrowserID
            ReturnOk = True
            Me.Hide()
        End If


    End Sub
    Public Property ReturnOk As Boolean
        Get
            Return _ReturnOk
        End Get
        Set(value As Boolean)
            _ReturnOk = value
        End Set
    End Property

    Private _BrowserID As New Guid
    Public Property BrowserID As Guid
        Get
            Return _BrowserID
        End Get
        Set(value As Guid)
            _BrowserID = value
        End Set
    End Property



    ''' <summary>
    ''' The filter text is passed to the list unchanged.
    ''' </summary>
    Public Sub Extrafilter(filter As String)
        Browsers.ExtraFilter = filter
    End Sub
    Private Sub BtnCancel_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles BtnCancel.Click
        CancelClick()
    End Sub

    Public Sub CancelClick()
        ReturnOk = False
        Me.Hide()
    End Sub

    Private Sub Browsers_ClickItem(ByVal BrowserID As System.Guid) Handles Browsers.ClickItem
        OkClick()

    End Sub

    ''' <summary>
    ''' The window height follows the list's rendered height plus 75, so a list 500 high gives a
    ''' window 575 high; any exception while setting it is ignored.
    ''' </summary>
    Private Sub ScrConnectionsSelection_Loaded(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded

        Try
            Me.Height = Browsers.ActualHeight + 75
        Catch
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
    ''' Keeps the height in step whenever the list resizes, using the same 75 margin as the Loaded
    ''' handler.
    ''' </summary>
    Private Sub Favorites_SizeChanged(sender As System.Object, e As System.Windows.SizeChangedEventArgs) Handles Browsers.SizeChanged
        Try
            Me.Height = Browsers.ActualHeight + 75
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Hidden rather than Collapsed, so these parts keep their layout space and the list height
    ''' does not change.
    ''' </summary>
    Public Sub setEditInvisible()
        Browsers.SptExtendedEditFooter.Visibility = Windows.Visibility.Hidden
        Browsers.BrdExtendedEditFooter.Visibility = Windows.Visibility.Hidden
        Browsers.imgEdit.Visibility = Windows.Visibility.Hidden
    End Sub

    Public Sub LoadAlfabet()
        Browsers.loadAlfabet()
    End Sub
End Class
