' A settings editor control that copies the shared options object into its check boxes and text
' boxes, and writes them back when OK is pressed. The constructor calls Load, which records the
' database value at open, locks admin-only fields for non-administrators, fills every field,
' refreshes and raises okClick. BtnOk_Click wraps Save so that number-conversion errors show a
' message box instead of raising okClick. Save compares options.Database with the value Load
' recorded, so Load must run before Save.
Imports System.Windows.Controls
Imports System.Windows

Public Class CtrlScreenSettingsDetail
    Public Event CancelClick()
    Public Event okClick()
    Private Sub BtnOk_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnOK.Click
        Try
            Save()
        Catch ex As Exception When TypeOf ex Is InvalidCastException OrElse TypeOf ex Is OverflowException
            MessageBox.Show(ex.Message)
            Exit Sub
        End Try
        RaiseEvent okClick()
    End Sub
    Public Sub Save()
        ' For example, "abc" raises InvalidCastException, and "99999999999999999999" is too large
        ' for Long and raises OverflowException.
        Dim maxOpen As Long = CLng(TxtRssfeedMaxopen.Text)
        Dim refreshSeconds As Long = CLng(TxtRssFeedRefreshSeconds.Text)
        Dim maxDescription As Long = CLng(TxtRssMaxDescription.Text)
        options.HidePanels = ChkHidePanels.IsChecked
        options.PreOpen = ChkPreOpen.IsChecked
        options.RssAlwaysOpen = ChkRssAlwaysOpen.IsChecked
        options.WelcomeMessage = TxtWelcomeMessage.Text
        options.Sound = ChkSound.IsChecked
        options.NameDatabase = TxtNameDatabase.Text

        options.SimpleUserSwitch = ChkSimpleUserSwitch.IsChecked
        options.HistoryKeep = ChkHistoryKeep.IsChecked
        options.HideEmptyGroups = ChkHideEmptyGroups.IsChecked
        options.ImageStart = TxtImageStart.Text
        options.FTPAddress = TxtFTPAddress.Text
        options.Logon = TxtLogon.Text
        ' An empty password box leaves the stored Pswd unchanged, so leaving the field blank never
        ' clears a saved password.
        If TxtPswd.Password = "" Then Else options.Pswd = (TxtPswd.Password)

        options.MapDocuments = TxtMapDocuments.Text
        options.HideButtonOtherBrowser = ChkHideButtonOtherBrowser.IsChecked
        ' CLng throws on empty or non-numeric text; the numbers are converted at the start so
        ' no option is written when that happens.
        options.RssfeedMaxopen = maxOpen
        options.RssFeedRefreshSeconds = refreshSeconds

        options.ConnectionDatabase = TxtConnectionDatabase.Text
        options.RssMaxDescription = maxDescription
        options.RssBrowser = ChkRssBrowser.IsChecked
        ' The flag is only ever set to True here and never reset, so after one detected change it
        ' stays True for this control's lifetime.
        If startDatabase = options.Database Then Else DataBaseChanged = True
    End Sub
    Public DataBaseChanged As Boolean = False
    Dim startDatabase As String
    Public Sub Load()
        startDatabase = options.Database
        ' Disabled fields still hold the loaded values, and Save writes those same values back
        ' unchanged.
        If user.Administrator = False Then
            ChkSimpleUserSwitch.IsEnabled = False
            TxtWelcomeMessage.IsEnabled = False
            TxtImageStart.IsEnabled = False
            ChkHideEmptyGroups.IsEnabled = False
            ChkHistoryKeep.IsEnabled = False
            TxtFTPAddress.IsEnabled = False
            TxtLogon.IsEnabled = False
            TxtPswd.IsEnabled = False
            ChkHideButtonOtherBrowser.IsEnabled = False
            TxtNameDatabase.IsEnabled = False
            TxtConnectionDatabase.IsEnabled = False
        End If
        ChkRssAlwaysOpen.IsChecked = options.RssAlwaysOpen
        ChkHideButtonOtherBrowser.IsChecked = options.HideButtonOtherBrowser
        ChkRssBrowser.IsChecked = options.RssBrowser
        BtnCancel.Visibility = Windows.Visibility.Visible
        BtnNew.Visibility = Windows.Visibility.Hidden
        ChkHidePanels.IsChecked = options.HidePanels
        TxtWelcomeMessage.Text = options.WelcomeMessage
        ChkPreOpen.IsChecked = options.PreOpen
        TxtNameDatabase.Text = options.NameDatabase
        ChkSimpleUserSwitch.IsChecked = options.SimpleUserSwitch

        ChkSound.IsChecked = options.Sound
        TxtRssMaxDescription.Text = CStr(options.RssMaxDescription)
        ChkHistoryKeep.IsChecked = options.HistoryKeep
        ChkHideEmptyGroups.IsChecked = options.HideEmptyGroups
        TxtImageStart.Text = options.ImageStart
        TxtFTPAddress.Text = options.FTPAddress
        TxtLogon.Text = options.Logon
        TxtPswd.Password = options.Pswd
        TxtMapDocuments.Text = options.MapDocuments
        TxtRssFeedRefreshSeconds.Text = CStr(options.RssFeedRefreshSeconds)
        TxtRssfeedMaxopen.Text = CStr(options.RssfeedMaxopen)
        TxtConnectionDatabase.Text = options.ConnectionDatabase
        Refresh.AllRefresh()
        ' When Load runs from New, no handler can be attached yet, so this event only reaches
        ' listeners when Load is called again later.
        RaiseEvent okClick()
    End Sub
    Public Sub New()
        InitializeComponent()
        Load()
    End Sub
    Private Sub BtnCancel_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnCancel.Click
        RaiseEvent CancelClick()
    End Sub
    Private Sub UserControl1_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles MyBase.Loaded

    End Sub
End Class
