' Edits one cloud record in a WPF detail form, either creating a new record or updating an
' existing one held in a Crm.ClsClouds object. The host assigns Clouds, and optionally
' ConnectionString and DefaulValues, then calls ShowForAddNew or ShowForUpdate. These set the
' mode, load the record and copy its fields into the controls through PutInformationOnTheSreen. On
' OK or New, save validates the controls with CheckInput, copies them back into the record and
' writes it with Update or AddNew followed by SaveAll. The form reports back only through the
' HideScreenOk and HideScreenCancel events, and the private MultipeAdd flag decides which one
' Cancel raises after records were added in a row.
Imports System.Data.SqlClient
Imports DataAccess
Imports System.Collections

Imports APErrorHandling
Imports APSecurrity
Imports NorviTia
Imports MakeWebSite
Imports System.Windows
Imports System.Windows.Threading
Imports System.Net.Mail
Imports System.Xml.XPath
Imports System.Net.Security
Imports System.Security.Cryptography
Imports System.Security.Cryptography.X509Certificates
Imports System.Windows.Resources
Imports System.Windows.Media.Animation
Imports System


Imports sh = ControlLibrary.ControlLibrary.ScreenHelper
Imports ml = ControlLibrary.ControlLibrary.MassageLibrary
Imports System.Windows.Markup
Imports Crm
Imports bs = Crm.BasicSiteSettings

Partial Public Class CtrlCloudsDetail

    ''' <summary>
    ''' Raised when the form should close after a successful save. It carries the ID the caller
    ''' should select, which after a run of New presses is the last record saved.
    ''' </summary>
    Public Event HideScreenOk(ByVal CloudID As Guid)
    ''' <summary>
    ''' Raised when the user cancels without having saved any record through New.
    ''' </summary>
    Public Event HideScreenCancel()


    ''' <summary>
    ''' Chosen by ShowForAddNew or ShowForUpdate. Save and CheckInput branch on it, so one of those
    ''' methods must run before OK is pressed.
    ''' </summary>
    Private Enum Mode
        Update = 1
        Addnew = 2

    End Enum
    Private status As Mode

    ''' <summary>
    ''' Noun placed in the title text, giving for example "Add new Clouds App", or "Update Clouds
    ''' App " followed by the record name.
    ''' </summary>
    Public WordObject As String = "Clouds App"

    ''' <summary>
    ''' Record object shared by every method here. The host must assign it before setting
    ''' ConnectionString or calling a Show method or save, since they all dereference it.
    ''' </summary>
    Private _Clouds As Crm.ClsClouds
    Property Clouds() As Crm.ClsClouds
        Get
            Return _Clouds
        End Get
        Set(ByVal Value As Crm.ClsClouds)
            _Clouds = Value
        End Set

    End Property

    ''' <summary>
    ''' Key of the record being edited in update mode. Save refetches by it so the values copied
    ''' from the screen land on current stored data.
    ''' </summary>
    Private _CloudID As System.Guid
    Property CloudID() As System.Guid
        Get
            Return _CloudID
        End Get
        Set(ByVal Value As System.Guid)

            _CloudID = Value
        End Set
    End Property

    ''' <summary>
    ''' Preset values for a new record, keyed by ClsClouds property name. The host fills it and
    ''' Correction applies it.
    ''' </summary>
    Public DefaulValues As New Collections.Hashtable

    ''' <summary>
    ''' Copies each present DefaulValues entry onto Clouds, converting as it goes: Guid keys are
    ''' parsed from the value's text, flags go through CBool and numbers through CLng, so a value
    ''' such as "True" or 5 is accepted. Absent keys leave the value from Clear untouched. Keys
    ''' without a control (UserID, PrivateItem, Sequence, NeverClose) still reach the record, but
    ''' save overwrites UserID and PrivateItem for new records.
    ''' </summary>
    Public Sub Correction()

        If DefaulValues.ContainsKey("CloudID") Then Me.Clouds.CloudID = New Guid(DefaulValues("CloudID").ToString)
        If DefaulValues.ContainsKey("Name") Then Me.Clouds.Name = CStr(DefaulValues("Name"))
        If DefaulValues.ContainsKey("Url") Then Me.Clouds.Url = CStr(DefaulValues("Url"))
        If DefaulValues.ContainsKey("Description") Then Me.Clouds.Description = CStr(DefaulValues("Description"))
        If DefaulValues.ContainsKey("GroupID") Then Me.Clouds.GroupID = New Guid(DefaulValues("GroupID").ToString)
        If DefaulValues.ContainsKey("Logon") Then Me.Clouds.Logon = CStr(DefaulValues("Logon"))
        If DefaulValues.ContainsKey("PassWord") Then Me.Clouds.PassWord = CStr(DefaulValues("PassWord"))
        If DefaulValues.ContainsKey("Hint") Then Me.Clouds.Hint = CStr(DefaulValues("Hint"))
        If DefaulValues.ContainsKey("LogonHTMLFiekd") Then Me.Clouds.LogonHTMLFiekd = CStr(DefaulValues("LogonHTMLFiekd"))
        If DefaulValues.ContainsKey("PasswordHTMLFiekd") Then Me.Clouds.PasswordHTMLFiekd = CStr(DefaulValues("PasswordHTMLFiekd"))
        If DefaulValues.ContainsKey("PopupBlocker") Then Me.Clouds.PopupBlocker = CBool(DefaulValues("PopupBlocker"))
        If DefaulValues.ContainsKey("PopupInNewTab") Then Me.Clouds.PopupInNewTab = CBool(DefaulValues("PopupInNewTab"))
        If DefaulValues.ContainsKey("NeverClose") Then Me.Clouds.NeverClose = CBool(DefaulValues("NeverClose"))
        If DefaulValues.ContainsKey("ConfirmationBeforeClose") Then Me.Clouds.ConfirmationBeforeClose = CBool(DefaulValues("ConfirmationBeforeClose"))
        If DefaulValues.ContainsKey("NavigationHide") Then Me.Clouds.NavigationHide = CBool(DefaulValues("NavigationHide"))
        If DefaulValues.ContainsKey("PrivateItem") Then Me.Clouds.PrivateItem = CBool(DefaulValues("PrivateItem"))
        If DefaulValues.ContainsKey("UserID") Then Me.Clouds.UserID = New Guid(DefaulValues("UserID").ToString)
        If DefaulValues.ContainsKey("Sequence") Then Me.Clouds.Sequence = CLng(DefaulValues("Sequence"))
        If DefaulValues.ContainsKey("ShowLogonScreen") Then Me.Clouds.ShowLogonScreen = CBool(DefaulValues("ShowLogonScreen"))
        If DefaulValues.ContainsKey("SecuredConnection") Then Me.Clouds.SecuredConnection = CBool(DefaulValues("SecuredConnection"))
        If DefaulValues.ContainsKey("DefaultBrowser") Then Me.Clouds.DefaultBrowser = CBool(DefaulValues("DefaultBrowser"))
        If DefaulValues.ContainsKey("WidthTab") Then Me.Clouds.WidthTab = CLng(DefaulValues("WidthTab"))
        If DefaulValues.ContainsKey("ImageBlock") Then Me.Clouds.ImageBlock = CStr(DefaulValues("ImageBlock"))
        If DefaulValues.ContainsKey("Hidden") Then Me.Clouds.Hidden = CBool(DefaulValues("Hidden"))
        If DefaulValues.ContainsKey("NewWindowSametab") Then Me.Clouds.NewWindowSametab = CBool(DefaulValues("NewWindowSametab"))

    End Sub

    ''' <summary>
    ''' The record is cleared before presets are applied, so nothing from a previously shown or
    ''' just-saved record carries over. BtnNew relies on this to start the next entry.
    ''' </summary>
    Sub ShowForAddNew()


        Me.status = Mode.Addnew
        Me.Clouds.Clear()
        Me.Correction()
        PutInformationOnTheSreen()
        Me.txtTitleForm.Text = "Add new " & Me.WordObject


    End Sub

    Sub ShowForUpdate(ByVal CloudID As Guid)

        Me.status = Mode.Update
        ' Opening an existing record starts outside any run of New presses, so Cancel raises
        ' HideScreenCancel.
        MultipeAdd = False

        _CloudID = CloudID
        ' Fetch must come before the title line because the title includes the fetched Name.
        Me.Clouds.Fetch(CloudID)

        Me.txtTitleForm.Text = "Update " & Me.WordObject & " " & Me.Clouds.Name
        PutInformationOnTheSreen()

    End Sub

    ''' <summary>
    ''' Copies the record into the controls one by one. The group combo is rebuilt from a fresh
    ''' ClsGroups list each time, with the record's GroupID preselected. UserID, PrivateItem,
    ''' Sequence and NeverClose have no control, so they live only in the record.
    ''' </summary>
    Sub PutInformationOnTheSreen()

        ' Name 


        Me.TxtName.Text = Me.Clouds.Name
        ' Focus goes to the name so typing can start at once. This also fires TxtName_GotFocus.
        Me.TxtName.Focus()
        ' Url 


        Me.TxtUrl.Text = Me.Clouds.Url
        ' Description 


        Me.TxtDescription.Text = Me.Clouds.Description
        ' GroupID 
        Dim Groups As New Crm.ClsGroups
        Me.CmbGroupID.Init(Groups.DvwGroups, "GroupName", "GroupID", Me.Clouds.GroupID)
        ' Logon 


        Me.TxtLogon.Text = Me.Clouds.Logon
        ' PassWord 


        Me.TxtPassWord.Password = Me.Clouds.PassWord
        ' Hint 


        Me.TxtHint.Text = Me.Clouds.Hint
        ' LogonHTMLFiekd 


        Me.TxtLogonHTMLFiekd.Text = Me.Clouds.LogonHTMLFiekd
        ' PasswordHTMLFiekd 


        Me.TxtPasswordHTMLFiekd.Text = Me.Clouds.PasswordHTMLFiekd
        ' PopupBlocker 


        Me.ChkPopupBlocker.IsChecked = Me.Clouds.PopupBlocker
        ' PopupInNewTab 


        Me.ChkPopupInNewTab.IsChecked = Me.Clouds.PopupInNewTab

        ' ConfirmationBeforeClose 

        Me.ChkConfirmationBeforeClose.IsChecked = Me.Clouds.ConfirmationBeforeClose
        ' NavigationHide 

        Me.ChkNavigationHide.IsChecked = Me.Clouds.NavigationHide

        ' ShowLogonScreen 

        Me.ChkShowLogonScreen.IsChecked = Me.Clouds.ShowLogonScreen
        ' SecuredConnection 

        Me.ChkSecuredConnection.IsChecked = Me.Clouds.SecuredConnection
        ' DefaultBrowser 

        Me.ChkDefaultBrowser.IsChecked = Me.Clouds.DefaultBrowser

        ' WidthTab 


        Me.TxtWidthTab.Text = Me.Clouds.WidthTab
        ' ImageBlock 


        Me.TxtImageBlock.Text = Me.Clouds.ImageBlock
        ' Hidden 


        Me.ChkHidden.IsChecked = Me.Clouds.Hidden
        ' NewWindowSametab 


        Me.ChkNewWindowSametab.IsChecked = Me.Clouds.NewWindowSametab


    End Sub
    ''' <summary>
    ''' Returns True only when input passes CheckInput and the Update or AddNew call succeeds; a
    ''' failed check leaves the function's default of False. In update mode the record is refetched
    ''' first, so fields without a control keep their stored values instead of whatever the object
    ''' held.
    ''' </summary>
    Function save() As Boolean

        If Not Me.CheckInput() Then Exit Function

        ' The refresh flag is raised once input is valid, before the write is attempted.
        Refresh.Refresh_Clouds = True

        save = True
        If Me.status = Mode.Update Then Me.Clouds.Fetch(Me._CloudID)

        Me.Clouds.Name = Me.TxtName.Text

        Me.Clouds.Url = Me.TxtUrl.Text

        Me.Clouds.Description = Me.TxtDescription.Text

        ' An empty combo selection keeps the GroupID already in the record, either fetched or set
        ' by Correction for a new one.
        If Me.CmbGroupID.SelectedValue <> "" Then Me.Clouds.GroupID = New System.Guid(Me.CmbGroupID.SelectedValue)

        Me.Clouds.Logon = Me.TxtLogon.Text

        Me.Clouds.PassWord = Me.TxtPassWord.Password

        Me.Clouds.Hint = Me.TxtHint.Text

        Me.Clouds.LogonHTMLFiekd = Me.TxtLogonHTMLFiekd.Text

        Me.Clouds.PasswordHTMLFiekd = Me.TxtPasswordHTMLFiekd.Text

        Me.Clouds.PopupBlocker = CBool(Me.ChkPopupBlocker.IsChecked)

        Me.Clouds.PopupInNewTab = CBool(Me.ChkPopupInNewTab.IsChecked)

        Me.Clouds.ConfirmationBeforeClose = CBool(Me.ChkConfirmationBeforeClose.IsChecked)

        Me.Clouds.NavigationHide = CBool(Me.ChkNavigationHide.IsChecked)

        Me.Clouds.ShowLogonScreen = CBool(Me.ChkShowLogonScreen.IsChecked)

        Me.Clouds.SecuredConnection = CBool(Me.ChkSecuredConnection.IsChecked)

        Me.Clouds.DefaultBrowser = CBool(Me.ChkDefaultBrowser.IsChecked)

        ' CheckInput has already rejected non-numeric text, so only the empty case needs care. It
        ' is written back to the box as 0 so CLng has something to convert; an empty box therefore
        ' saves WidthTab = 0.
        If Me.TxtWidthTab.Text = "" Then Me.TxtWidthTab.Text = "0"

        Me.Clouds.WidthTab = CLng(Me.TxtWidthTab.Text)

        Me.Clouds.ImageBlock = Me.TxtImageBlock.Text

        Me.Clouds.Hidden = CBool(Me.ChkHidden.IsChecked)

        Me.Clouds.NewWindowSametab = CBool(Me.ChkNewWindowSametab.IsChecked)


        Select Case Me.status

            Case Mode.Update
                If Not Me.Clouds.Update Then
                    MsgBox(Me.Clouds.ErrorMessage, , "Update Error")
                    save = False
                    Exit Function
                End If

            Case Mode.Addnew
                ' Owner and privacy come from the logged-in user only for new records. In update
                ' mode the refetched values stay.
                Me.Clouds.UserID = user.UserID
                Me.Clouds.PrivateItem = user.PrivateItem

                If Not Me.Clouds.AddNew Then
                    MsgBox(Me.Clouds.ErrorMessage, , "Add new Error")
                    save = False
                    Exit Function
                End If

        End Select
        ' Reached only when Update or AddNew reported success. On failure the error text is shown
        ' and the function returns early with False.
        Me.Clouds.SaveAll()
    End Function


    ''' <summary>
    ''' Closes the form only after a successful save. On failure the form stays open with the user's
    ''' input intact.
    ''' </summary>
    Private Sub BtnOk_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnOK.Click

        If Not Me.save() Then Exit Sub
        MultipeAdd = False

        RaiseEvent HideScreenOk(Me.Clouds.CloudID)

    End Sub


    ''' <summary>
    ''' When records were added through New, cancelling the current blank entry still reports
    ''' success with the last saved ID. For example, save A, press New, then Cancel: HideScreenOk is
    ''' raised with A's ID.
    ''' </summary>
    Private Sub BtnCancel_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnCancel.Click

        ' MultipeAdd is only set by BtnNew, and is reset when the screen closes.
        If Not Me.MultipeAdd Then
            RaiseEvent HideScreenCancel()
        Else
            MultipeAdd = False
            RaiseEvent HideScreenOk(LastSavedCloudID)
        End If

    End Sub

    ''' <summary>
    ''' Collects every problem into one message instead of stopping at the first, so the user sees
    ''' all of them together. Each failing check calls Focus, so the last failing field keeps focus:
    ''' with an empty Name and an empty Url, focus ends on TxtUrl. The duplicate-name test runs only
    ''' in add mode, so an update can keep its own name.
    ''' </summary>
    Function CheckInput() As Boolean

        CheckInput = True
        Dim ss As String
        ss = ""
        ' Line breaks separate the messages only when they are shown in a box. With sound on, the
        ' text is only spoken.
        If Not options.Sound Then ss = vbCrLf

        Dim ErrorMessage As String

        If Me.status = Mode.Addnew Then
            If Me.Clouds.ExistsName(Me.TxtName.Text) Then
                ErrorMessage += "A record with the Name " & Me.TxtName.Text & " already exists " & ss
                Me.TxtName.Focus()
                Me.TxtName.Tag = "1"
                Me.TxtName.Tag = "2"
                CheckInput = False
            End If
        End If
        If Me.TxtName.Text = "" Then
            ErrorMessage += "Name is a required field. " & ss
            Me.TxtName.Focus()
            Me.TxtName.Tag = "1"
            Me.TxtName.Tag = "2"
            CheckInput = False
        End If
        If Me.TxtUrl.Text = "" Then
            ErrorMessage += "Url is a required field. " & ss
            Me.TxtUrl.Focus()
            Me.TxtUrl.Tag = "1"
            Me.TxtUrl.Tag = "2"
            CheckInput = False
        End If
        Dim WidthTabValue As Long
        If Me.TxtWidthTab.Text <> "" AndAlso Not Long.TryParse(Me.TxtWidthTab.Text, WidthTabValue) Then
            ErrorMessage += "Width tab must be a whole number. " & ss
            Me.TxtWidthTab.Focus()
            CheckInput = False
        End If
        If ErrorMessage <> "" Then
            ' The box appears only with sound off, while the text goes to the speaker in both
            ' cases. Leaving early keeps the False set by the failing checks.
            If Not Options.Sound Then clsMessageBox.MessageBoxOK(ErrorMessage, "Input Error", Window.GetWindow(Me))
            speaker.Speak("" & ErrorMessage)

            Exit Function

        End If

    End Function

    ''' <summary>
    ''' True after New has saved at least one record while the form is open. Cancel reads it, and
    ''' OK, Cancel and ShowForUpdate clear it.
    ''' </summary>
    Private _MultipeAdd As Boolean
    ''' <summary>
    ''' ID of the most recent record saved through New, which Cancel reports.
    ''' </summary>
    Private LastSavedCloudID As Guid

    Private Property MultipeAdd() As Boolean

        Get
            Return Me._MultipeAdd
        End Get

        Set(ByVal Value As Boolean)
            Me._MultipeAdd = Value
        End Set

    End Property
    ''' <summary>
    ''' Saves the current entry, then clears the form for another one instead of closing. The saved
    ''' ID is captured before ShowForAddNew clears the record.
    ''' </summary>
    Private Sub BtnNew_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnNew.Click
        If Not Save() Then Exit Sub
        MultipeAdd = True
        LastSavedCloudID = Me.Clouds.CloudID
        ShowForAddNew()
    End Sub

    ''' <summary>
    ''' Every field's GotFocus handler calls ClossPopups, so focusing any control runs the same
    ''' routine.
    ''' </summary>
    Private Sub TxtName_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles TxtName.GotFocus
        ClossPopups()
    End Sub
    Private Sub TxtUrl_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles TxtUrl.GotFocus
        ClossPopups()
    End Sub
    Private Sub TxtDescription_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles TxtDescription.GotFocus
        ClossPopups()
    End Sub

    Private Sub CmbGroupID_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles CmbGroupID.GotFocus
        ClossPopups()
    End Sub

    Private Sub TxtLogon_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles TxtLogon.GotFocus
        ClossPopups()
    End Sub

    Private Sub TxtPassWord_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles TxtPassWord.GotFocus
        ClossPopups()
    End Sub

    Private Sub TxtHint_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles TxtHint.GotFocus
        ClossPopups()
    End Sub

    Private Sub TxtLogonHTMLFiekd_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles TxtLogonHTMLFiekd.GotFocus
        ClossPopups()
    End Sub

    Private Sub TxtPasswordHTMLFiekd_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles TxtPasswordHTMLFiekd.GotFocus
        ClossPopups()
    End Sub

    Private Sub ChkPopupBlocker_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles ChkPopupBlocker.GotFocus
        ClossPopups()
    End Sub

    Private Sub ChkPopupInNewTab_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles ChkPopupInNewTab.GotFocus
        ClossPopups()
    End Sub

    Private Sub ChkConfirmationBeforeClose_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles ChkConfirmationBeforeClose.GotFocus
        ClossPopups()
    End Sub

    Private Sub ChkNavigationHide_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles ChkNavigationHide.GotFocus
        ClossPopups()
    End Sub

    Private Sub ChkShowLogonScreen_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles ChkShowLogonScreen.GotFocus
        ClossPopups()
    End Sub

    Private Sub ChkSecuredConnection_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles ChkSecuredConnection.GotFocus
        ClossPopups()
    End Sub

    Private Sub ChkDefaultBrowser_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles ChkDefaultBrowser.GotFocus
        ClossPopups()
    End Sub

    Private Sub TxtWidthTab_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles TxtWidthTab.GotFocus
        ClossPopups()
    End Sub

    Private Sub TxtImageBlock_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles TxtImageBlock.GotFocus
        ClossPopups()
    End Sub

    Private Sub ChkHidden_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles ChkHidden.GotFocus
        ClossPopups()
    End Sub

    Private Sub ChkNewWindowSametab_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles ChkNewWindowSametab.GotFocus
        ClossPopups()
    End Sub


    Sub ClossPopups()

        Try

        Catch

        End Try

    End Sub

    ''' <summary>
    ''' Only administrators may open the group editor. Others get a message and the combo is left as
    ''' it is.
    ''' </summary>
    Sub CmbGroupIDButtonClick() Handles CmbGroupID.ButtonClicked
        If user.Administrator Then

            Dim Old As New ScrGroupsGrid2

            Dim ID As Guid = Me.Clouds.GroupID
            If Me.CmbGroupID.SelectedValue <> "" Then
                ID = New Guid(Me.CmbGroupID.SelectedValue)
            End If


            ' Setting Owner to this control's window ties the dialog to the form, and ShowDialog
            ' blocks until it closes, so the list is rebuilt only afterwards.
            Old.Owner = Window.GetWindow(Me)
            Old.ShowDialog()

            Dim Groups1 As New Crm.ClsGroups
            ' The group list is rebuilt after the dialog closes so that new groups appear. The
            ' selection keeps the value picked on screen, or the record's GroupID if none was picked.
            Me.CmbGroupID.Init(Groups1.DvwGroups, "GroupName", "GroupID", ID)
        Else
            clsMessageBox.MessageBoxOK("You don't have the user rights to add new categories", "No User Rights", Window.GetWindow(Me))
        End If
    End Sub

    Private _connectionstring As String
    ''' <summary>
    ''' Setting the connection string also passes it to Clouds, so Clouds must already be assigned.
    ''' The getter returns only the stored copy.
    ''' </summary>
    Property ConnectionString() As String
        Get
            ConnectionString = _connectionstring
        End Get
        Set(ByVal Value As String)
            Me.Clouds.ConnectionStringDatabase = Value
            _connectionstring = Value
        End Set
    End Property

End Class
