' Shows a translation list in a window that returns the Guid of the chosen translation. The caller
' may set Extrafilter, shows the window, and checks ReturnOk and TranslationsID after it hides.
' The OK button, the Enter key and a click on an item lead to OkClick, which accepts only when the
' list has a selection. The Cancel button and the Escape key lead to CancelClick, which clears
' ReturnOk. The window's height tracks the list's actual height plus 75.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media.Animation
Imports APTextBox
''' <summary>
''' Interaction logic for ScrTranslationsSelection.xaml
''' </summary>
Partial Public Class ScrTranslationsSelection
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

    Sub New(ByVal ConnectionString As String)

        ' This call is required by the designer.
        InitializeComponent()
        ' The list gets the connection string before its selection layout is applied; Load is not
        ' called here.
        Translations.ConnectionString = ConnectionString
        Translations.LayoutSelectionScreen()
        ' Add any initialization after the InitializeComponent() call.

    End Sub
    Sub New()

        ' This call is required by the designer.
        InitializeComponent()
        ' After loading, only Rmatagrid is collapsed before the selection layout is applied.
        Translations.Load()
        Translations.Rmatagrid.Visibility = Windows.Visibility.Collapsed
        Translations.LayoutSelectionScreen()
        ' Add any initialization after the InitializeComponent() call.

    End Sub

    Private Sub BtnOk_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnOk.Click
        OkClick()
    End Sub
    Sub OkClick()
        ' With no selected item nothing happens, so the window stays open and ReturnOk keeps its
        ' previous value.
        If Translations.IsItemSelected = True Then
            TranslationsID = Translations.GetTranslationsID
            ReturnOk = True
            Me.Hide()
        End If

    End Sub
    ''' <summary>
    ''' Starts as Guid.Empty and changes only when a selection is confirmed.
    ''' </summary>
    Private _TranslationsID As Guid = Nothing
    Public Property TranslationsID() As Guid
        Get
            Return _TranslationsID
        End Get
        Set(ByVal value As Guid)
            _TranslationsID = value
        End Set
    End Property


    Public Sub Extrafilter(ByVal filter As String)
        ' Forwards the filter text unchanged to the list's ExtraFilter.
        Translations.ExtraFilter = filter
    End Sub

    Private Sub BtnCancel_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnCancel.Click
        CancelClick()
    End Sub
    Sub CancelClick()
        ReturnOk = False
        Me.Hide()
    End Sub
    ''' <summary>
    ''' Ignores the Guid argument; OkClick takes the ID from the list itself.
    ''' </summary>
    Private Sub Translations_ClickItem(ByVal TranslationsID As Guid) Handles Translations.ClickItem
        OkClick()
    End Sub
    Private Sub ScrConnectionsSelection_Loaded(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        Try
            ' Exceptions are swallowed and the height is left as it was. For example, a list 300
            ' high gives a window 375 high.
            Height = Translations.ActualHeight + 75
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

    Private Sub Favorites_SizeChanged(ByVal sender As Object, ByVal e As System.Windows.SizeChangedEventArgs) Handles Translations.SizeChanged
        Try
            ' Keeps the window 75 taller than the list every time the list resizes.
            Height = Translations.ActualHeight + 75
        Catch
        End Try

    End Sub
End Class
