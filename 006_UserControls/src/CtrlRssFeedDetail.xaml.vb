' Edits one RSS feed record held in a ClsRssFeed object, either as a new record or as an update of
' an existing one. The caller assigns RssFeed (and ConnectionString after it), may fill
' DefaulValues, and then calls ShowForAddNew or ShowForUpdate. Both of those set the mode, prepare
' the object and copy it onto the controls through PutInformationOnTheSreen. OK and New run save,
' which validates with CheckInput, copies the controls back onto the object, calls Update or
' AddNew by mode and then SaveAll. The outcome goes to the host through HideScreenOk or
' HideScreenCancel, and after New has saved a record, Cancel also reports HideScreenOk.
Imports System.Windows
Imports System.Windows.Controls
Imports Database
Imports Crm
Imports ProjectValues
Imports Microsoft.Win32
Imports APComponents

Imports System.Resources

Imports System.Data.SqlClient
Imports Microsoft.VisualBasic.FileIO
Imports System.ComponentModel
Imports System.Security
Imports System.Security.Permissions
Imports System.Text
Imports CommonLib.Common
Imports System.Timers
Imports System.Windows.Threading
Imports System.Windows.Interop
Imports System.Runtime.InteropServices
Imports System.Speech.Synthesis
Imports System.Media


Partial Public Class CtrlRssFeedDetail
	Inherits System.Windows.Controls.UserControl


	''' <summary>
	''' Raised after a successful save with the ID RssFeed holds then, and by Cancel once New has
	''' saved a record; HideScreenCancel is raised only when nothing was saved through New.
	''' </summary>
	Public Event HideScreenOk(ByVal RssFeedID As System.Guid)
	Public Event HideScreenCancel()

	''' <summary>
	''' Chooses the branch in save: Update fetches the stored ID again and calls RssFeed.Update,
	''' while Addnew stamps the current user and calls RssFeed.AddNew.
	''' </summary>
	Private Enum Mode
		Update = 1
		Addnew = 2
	End Enum

	''' <summary>
	''' Set only by ShowForAddNew and ShowForUpdate, so one of them must run before save; left at
	''' its default 0 it matches neither mode, and save calls neither Update nor AddNew.
	''' </summary>
	Private status As CtrlRssFeedDetail.Mode
	''' <summary>
	''' Appended to the form title, e.g. "Add new Rss Feed".
	''' </summary>
	Public WordObject As String = "Rss Feed"

	''' <summary>
	''' Never created in this class; the caller must assign RssFeed before any Show method, save or
	''' the ConnectionString setter, since all of them dereference it.
	''' </summary>
	Private _RssFeed As ClsRssFeed
	Public Property RssFeed() As ClsRssFeed
		Get
			Return Me._RssFeed
		End Get
		Set(ByVal value As ClsRssFeed)
			Me._RssFeed = value
		End Set
	End Property

	Private _RssFeedID As Guid
	Public Property RssFeedID() As Guid
		Get
			Return Me._RssFeedID
		End Get
		Set(ByVal value As Guid)
			Me._RssFeedID = value
		End Set
	End Property
	''' <summary>
	''' Correction matches keys case-sensitively (the Hashtable default), so "heightScreen" and
	''' "logon" must be spelled exactly as it does; values may be text or already typed.
	''' </summary>
	Public DefaulValues As New Hashtable

	''' <summary>
	''' Copies each key present in DefaulValues onto RssFeed, converting by property type. Guid keys
	''' go through ToString and New Guid, so both a Guid and its text form work, and CBool and CLng
	''' accept text such as "True" or "5". A value that fails to convert throws, and the keys after
	''' it are not applied. Absent keys leave the property as it was.
	''' </summary>
	Public Sub Correction()

		If DefaulValues.ContainsKey("RssFeedID") Then RssFeed.RssFeedID = New Guid(DefaulValues.Item("RssFeedID").ToString)
		If DefaulValues.ContainsKey("Name") Then RssFeed.Name = CStr(DefaulValues.Item("Name"))
		If DefaulValues.ContainsKey("Url") Then RssFeed.Url = CStr(DefaulValues.Item("Url"))
		If DefaulValues.ContainsKey("Website") Then RssFeed.Website = CStr(DefaulValues.Item("Website"))
		If DefaulValues.ContainsKey("Description") Then RssFeed.Description = CStr(DefaulValues.Item("Description"))
		If DefaulValues.ContainsKey("GroupID") Then RssFeed.GroupID = New Guid(DefaulValues.Item("GroupID").ToString)
		If DefaulValues.ContainsKey("NeverClose") Then RssFeed.NeverClose = CBool(DefaulValues.Item("NeverClose"))
		If DefaulValues.ContainsKey("PrivateItem") Then RssFeed.PrivateItem = CBool(DefaulValues.Item("PrivateItem"))
		If DefaulValues.ContainsKey("UserID") Then RssFeed.UserID = New Guid(DefaulValues.Item("UserID").ToString)
		If DefaulValues.ContainsKey("Sequence") Then RssFeed.Sequence = CLng(DefaulValues.Item("Sequence"))
		If DefaulValues.ContainsKey("RefreshByOpen") Then RssFeed.RefreshByOpen = CBool(DefaulValues.Item("RefreshByOpen"))
		If DefaulValues.ContainsKey("Refresh") Then RssFeed.Refresh = CBool(DefaulValues.Item("Refresh"))
		If DefaulValues.ContainsKey("RefreshSeconds") Then RssFeed.RefreshSeconds = CLng(DefaulValues.Item("RefreshSeconds"))
		If DefaulValues.ContainsKey("LastUpdate") Then RssFeed.LastUpdate = CStr(DefaulValues.Item("LastUpdate"))
		If DefaulValues.ContainsKey("WidthTab") Then RssFeed.WidthTab = CLng(DefaulValues.Item("WidthTab"))
		If DefaulValues.ContainsKey("AutoOpenlinks") Then RssFeed.AutoOpenlinks = CBool(DefaulValues.Item("AutoOpenlinks"))
		If DefaulValues.ContainsKey("ImageBlock") Then RssFeed.ImageBlock = CStr(DefaulValues.Item("ImageBlock"))
		If DefaulValues.ContainsKey("Hidden") Then RssFeed.Hidden = CBool(DefaulValues.Item("Hidden"))
		If DefaulValues.ContainsKey("MaxState") Then RssFeed.MaxState = CBool(DefaulValues.Item("MaxState"))
		If DefaulValues.ContainsKey("heightScreen") Then RssFeed.heightScreen = CLng(DefaulValues.Item("heightScreen"))
		If DefaulValues.ContainsKey("Encoding") Then RssFeed.Encoding = CStr(DefaulValues.Item("Encoding"))
		If DefaulValues.ContainsKey("GroupIdentifier") Then RssFeed.GroupIdentifier = New Guid(DefaulValues.Item("GroupIdentifier").ToString)
		If DefaulValues.ContainsKey("logon") Then RssFeed.logon = CStr(DefaulValues.Item("logon"))
		If DefaulValues.ContainsKey("Password") Then RssFeed.Password = CStr(DefaulValues.Item("Password"))
		If DefaulValues.ContainsKey("AddToReaderButton") Then RssFeed.AddToReaderButton = CBool(DefaulValues.Item("AddToReaderButton"))
		If DefaulValues.ContainsKey("Webservice") Then RssFeed.Webservice = CBool(DefaulValues.Item("Webservice"))
		If DefaulValues.ContainsKey("Channel") Then RssFeed.Channel = CStr(DefaulValues.Item("Channel"))
		If DefaulValues.ContainsKey("ChannelFeed") Then RssFeed.ChannelFeed = CBool(DefaulValues.Item("ChannelFeed"))
		If DefaulValues.ContainsKey("HiddenMenu") Then RssFeed.HiddenMenu = CBool(DefaulValues.Item("HiddenMenu"))
		If DefaulValues.ContainsKey("KeepItem") Then RssFeed.KeepItem = CBool(DefaulValues.Item("KeepItem"))
		If DefaulValues.ContainsKey("PictureTop") Then RssFeed.PictureTop = CStr(DefaulValues.Item("PictureTop"))
		If DefaulValues.ContainsKey("PictureBackGround") Then RssFeed.PictureBackGround = CStr(DefaulValues.Item("PictureBackGround"))
		If DefaulValues.ContainsKey("SearchUrl") Then RssFeed.SearchUrl = CStr(DefaulValues.Item("SearchUrl"))
		If DefaulValues.ContainsKey("SchemaColor") Then RssFeed.SchemaColor = CStr(DefaulValues.Item("SchemaColor"))
		If DefaulValues.ContainsKey("IconFeed") Then RssFeed.IconFeed = CStr(DefaulValues.Item("IconFeed"))
		If DefaulValues.ContainsKey("FontSize") Then RssFeed.FontSize = CLng(DefaulValues.Item("FontSize"))
		If DefaulValues.ContainsKey("VisibleDate") Then RssFeed.VisibleDate = CBool(DefaulValues.Item("VisibleDate"))
		If DefaulValues.ContainsKey("VisibleAuthor") Then RssFeed.VisibleAuthor = CBool(DefaulValues.Item("VisibleAuthor"))
		If DefaulValues.ContainsKey("TargetLink") Then RssFeed.TargetLink = CStr(DefaulValues.Item("TargetLink"))
		If DefaulValues.ContainsKey("SearchFeed") Then RssFeed.SearchFeed = CBool(DefaulValues.Item("SearchFeed"))
		If DefaulValues.ContainsKey("SearchFeedID") Then RssFeed.SearchFeedID = New Guid(DefaulValues.Item("SearchFeedID").ToString)
		If DefaulValues.ContainsKey("Home") Then RssFeed.Home = CBool(DefaulValues.Item("Home"))

	End Sub

	Public Sub ShowForAddNew()
		status = Mode.Addnew

		' Clear runs before Correction so the defaults land on a blank record; in the reverse
		' order Clear would wipe them.
		RssFeed.Clear()
		Correction()

		PutInformationOnTheSreen()


		Me.txtTitleForm.Text = "Add new " & WordObject

	End Sub

	Public Sub ShowForUpdate(ByVal RssFeedID As Guid)

		status = Mode.Update
		' Kept so save can fetch the same record again before writing the form values over it.
		Me._RssFeedID = RssFeedID
		RssFeed.Fetch(RssFeedID)

		' Built after Fetch so the title shows the fetched Name.
		Me.txtTitleForm.Text = "Update " & WordObject & " " & RssFeed.Name
		PutInformationOnTheSreen()

	End Sub


	''' <summary>
	''' Rebuilds both combo lists from new ClsGroups and ClsSearchFeed objects on every call,
	''' preselecting the record's GroupID and SearchFeedID. Properties with no control here, such as
	''' NeverClose or Sequence, are not touched by save and keep whatever RssFeed holds.
	''' </summary>
	Public Sub PutInformationOnTheSreen()

		TxtName.Text = RssFeed.Name
		TxtName.Focus()
		TxtUrl.Text = RssFeed.Url
		TxtWebsite.Text = RssFeed.Website
		TxtDescription.Text = RssFeed.Description


		Dim clsGroups As New ClsGroups
		CmbGroupID.Init(clsGroups.DvwGroups, "GroupName", "GroupID", RssFeed.GroupID)
		ChkRefreshByOpen.IsChecked = RssFeed.RefreshByOpen
		TxtEncoding.SelectedValue = RssFeed.Encoding
		Txtlogon.Text = RssFeed.logon
		TxtPassword.Password = RssFeed.Password
		ChkAddToReaderButton.IsChecked = RssFeed.AddToReaderButton
		ChkWebservice.IsChecked = RssFeed.Webservice
		TxtChannel.Text = RssFeed.Channel
		ChkChannelFeed.IsChecked = RssFeed.ChannelFeed
		ChkHiddenMenu.IsChecked = RssFeed.HiddenMenu
		ChkKeepItem.IsChecked = RssFeed.KeepItem
		TxtPictureTop.Text = RssFeed.PictureTop
		TxtPictureBackGround.Text = RssFeed.PictureBackGround
		TxtSchemaColor.SelectedValue = RssFeed.SchemaColor
		TxtIconFeed.Text = RssFeed.IconFeed
		TxtFontSize.Text = CStr(RssFeed.FontSize)
		ChkVisibleDate.IsChecked = RssFeed.VisibleDate
		ChkVisibleAuthor.IsChecked = RssFeed.VisibleAuthor
		TxtTargetLink.SelectedValue = RssFeed.TargetLink
		ChkSearchFeed.IsChecked = RssFeed.SearchFeed
		Dim clsSearchFeed As New ClsSearchFeed
		CmbSearchFeedID.Init(clsSearchFeed.DvwSearchFeed, "NameSearch", "SearchFeedID", RssFeed.SearchFeedID)

	End Sub


	''' <summary>
	''' Returns False when CheckInput fails (Return Nothing in a Boolean function yields False) or
	''' when Update or AddNew reports an error. Otherwise it returns True through the save = True
	''' set before the copy. Refresh.Refresh_RssFeed is set as soon as the input is valid, even if
	''' Update or AddNew then fails.
	''' </summary>
	Public Function save() As Boolean

		If Not CheckInput() Then Return Nothing
		Refresh.Refresh_RssFeed = True
		save = True

		' Fetching again means properties without a control keep their values from Fetch, and only
		' the fields copied below overwrite them.
		If status = Mode.Update Then
			RssFeed.Fetch(Me._RssFeedID)
		End If

		RssFeed.Name = TxtName.Text
		RssFeed.Url = TxtUrl.Text
		RssFeed.Website = TxtWebsite.Text
		RssFeed.Description = TxtDescription.Text
		' An empty selection keeps the GroupID already in RssFeed (from Clear and Correction, or
		' from Fetch) instead of calling New Guid on an empty string.
		If CmbGroupID.SelectedValue <> "" Then RssFeed.GroupID = New Guid(CmbGroupID.SelectedValue)
		RssFeed.RefreshByOpen = ChkRefreshByOpen.IsChecked
		RssFeed.Encoding = TxtEncoding.SelectedValue
		RssFeed.logon = Txtlogon.Text
		RssFeed.Password = TxtPassword.Password
		RssFeed.AddToReaderButton = ChkAddToReaderButton.IsChecked
		RssFeed.Webservice = ChkWebservice.IsChecked
		RssFeed.Channel = TxtChannel.Text
		RssFeed.ChannelFeed = ChkChannelFeed.IsChecked
		RssFeed.HiddenMenu = ChkHiddenMenu.IsChecked
		RssFeed.KeepItem = ChkKeepItem.IsChecked
		RssFeed.PictureTop = TxtPictureTop.Text
		RssFeed.PictureBackGround = TxtPictureBackGround.Text
		RssFeed.SchemaColor = TxtSchemaColor.SelectedValue
		RssFeed.IconFeed = TxtIconFeed.Text
		' An empty font size is stored as 0 and the text box is set to "0" too. CheckInput has
		' already rejected non-numeric text, and CLng rounds half to even, e.g. "2.5" becomes 2
		' and "3.5" becomes 4.
		If TxtFontSize.Text = "" Then TxtFontSize.Text = "0"
		RssFeed.FontSize = CLng(TxtFontSize.Text)
		RssFeed.VisibleDate = ChkVisibleDate.IsChecked
		RssFeed.VisibleAuthor = ChkVisibleAuthor.IsChecked
		RssFeed.TargetLink = TxtTargetLink.SelectedValue
		RssFeed.SearchFeed = ChkSearchFeed.IsChecked
		If CmbSearchFeedID.SelectedValue <> "" Then RssFeed.SearchFeedID = New Guid(CmbSearchFeedID.SelectedValue)

		Select Case status
			Case Mode.Update
				If Not RssFeed.Update() Then
					MsgBox(RssFeed.ErrorMessage, MsgBoxStyle.OkOnly, "Update Error")
					Return False
				End If
			Case Mode.Addnew

				' These two assignments run after Correction, so they override any UserID or
				' PrivateItem given through DefaulValues.
				RssFeed.UserID = user.UserID 'Set as private for user
				RssFeed.PrivateItem = user.PrivateItem

				If Not RssFeed.AddNew() Then
					MsgBox(RssFeed.ErrorMessage, MsgBoxStyle.OkOnly, "Add new Error")
					Return False
				End If
		End Select

		' Reached only after Update or AddNew succeeded, because both failure paths return first.
		RssFeed.SaveAll()

	End Function


	Private Sub BtnOk_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnOK.Click
		' Nothing is raised unless save returns True, so the entered values stay on the form after
		' a failed check or save.
		If Not save() Then Return
		RaiseEvent HideScreenOk(RssFeed.RssFeedID)
	End Sub

	Private Sub BtnCancel_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnCancel.Click

		' Once New has saved a record, Cancel reports the last record saved through New via
		' HideScreenOk. In both cases the values currently on the form are not saved.
		If Not MultipeAdd Then
			RaiseEvent HideScreenCancel()
		Else
			RaiseEvent HideScreenOk(LastSavedRssFeedID)
		End If

	End Sub

	''' <summary>
	''' Collects one message per failed rule and clears Result for each, so all problems are
	''' reported together. Focus ends on the last failing field; for example, an empty Name plus
	''' "abc" as the font size leaves focus on TxtFontSize. The message box appears only when
	''' options.Sound is False, and only then are the messages separated by CrLf.
	''' </summary>
	Public Function CheckInput() As Boolean
		CheckInput = True
		Dim Returnvalue As String = ""
		Dim Result As Boolean = True
		Dim CarriageReturn As String = ""

		If options.Sound = False Then CarriageReturn = ControlChars.CrLf

		If status = Mode.Addnew Then
		End If
		If (TxtName.Text = "") Then
			Returnvalue += "Name is a required field. " & CarriageReturn
			TxtName.Focus()
			TxtName.Tag = "1"
			TxtName.Tag = "2"
			Result = False
		End If

		If (TxtUrl.Text = "") Then
			Returnvalue += "Url is a required field. " & CarriageReturn
			TxtUrl.Focus()
			TxtUrl.Tag = "1"
			TxtUrl.Tag = "2"
			Result = False
		End If

		' Empty text passes here because save turns it into 0. IsNumeric also accepts text such as
		' "1.5", which CLng later rounds.
		If TxtFontSize.Text <> "" AndAlso Not IsNumeric(TxtFontSize.Text) Then
			Returnvalue += "Font size must be a number. " & CarriageReturn
			TxtFontSize.Focus()
			Result = False
		End If

		If Returnvalue <> "" Then
			If options.Sound = False Then
				NorviTia.clsMessageBox.MessageBoxOK(Returnvalue, "Input Error", Window.GetWindow(Me))
			End If
			' Runs whether or not the message box was shown.
			speaker.Speak("" & Returnvalue)
		End If

		CheckInput = Result
	End Function

	'Start of user interface modul

	Private Property MultipeAdd() As Boolean

	''' <summary>
	''' ID of the record most recently saved by BtnNew_Click; once MultipeAdd is True, Cancel
	''' reports this ID.
	''' </summary>
	Private LastSavedRssFeedID As Guid

	''' <summary>
	''' Saves the current record, then reopens the form blank in add mode through ShowForAddNew,
	''' even when the form was updating; DefaulValues are applied again to the new blank record.
	''' </summary>
	Private Sub BtnNew_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnNew.Click
		If Not save() Then Return
		MultipeAdd = True
		LastSavedRssFeedID = RssFeed.RssFeedID
		ShowForAddNew()
	End Sub

	Private Sub TxtName_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles TxtName.GotFocus
		ClossPopups()
	End Sub

	Private Sub TxtUrl_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles TxtUrl.GotFocus
		ClossPopups()
	End Sub
	''' <summary>
	''' Uses the current text of TxtUrl, not the stored Url.
	''' </summary>
	Private Sub HPUrl_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles HPUrl.Click
		CommonLib.CommonFunctions.NavigateTo(TxtUrl.Text)
	End Sub

	Private Sub TxtWebsite_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles TxtWebsite.GotFocus
		ClossPopups()
	End Sub
	Private Sub HPWebsite_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles HPWebsite.Click
		CommonLib.CommonFunctions.NavigateTo(TxtWebsite.Text)
	End Sub

	Private Sub TxtDescription_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles TxtDescription.GotFocus
		ClossPopups()
	End Sub

	Private Sub CmbGroupID_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles CmbGroupID.GotFocus
		ClossPopups()
	End Sub

	Private Sub ChkRefreshByOpen_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles ChkRefreshByOpen.GotFocus
		ClossPopups()
	End Sub

	Private Sub TxtEncoding_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles TxtEncoding.GotFocus
		ClossPopups()
	End Sub

	Private Sub Txtlogon_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Txtlogon.GotFocus
		ClossPopups()
	End Sub

	Private Sub TxtPassword_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles TxtPassword.GotFocus
		ClossPopups()
	End Sub

	Private Sub ChkAddToReaderButton_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles ChkAddToReaderButton.GotFocus
		ClossPopups()
	End Sub

	Private Sub ChkWebservice_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles ChkWebservice.GotFocus
		ClossPopups()
	End Sub

	Private Sub TxtChannel_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles TxtChannel.GotFocus
		ClossPopups()
	End Sub

	Private Sub ChkChannelFeed_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles ChkChannelFeed.GotFocus
		ClossPopups()
	End Sub

	Private Sub ChkHiddenMenu_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles ChkHiddenMenu.GotFocus
		ClossPopups()
	End Sub

	Private Sub ChkKeepItem_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles ChkKeepItem.GotFocus
		ClossPopups()
	End Sub

	Private Sub TxtPictureTop_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles TxtPictureTop.GotFocus
		ClossPopups()
	End Sub

	Private Sub TxtPictureBackGround_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles TxtPictureBackGround.GotFocus
		ClossPopups()
	End Sub

	Private Sub TxtSchemaColor_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles TxtSchemaColor.GotFocus
		ClossPopups()
	End Sub

	Private Sub TxtIconFeed_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles TxtIconFeed.GotFocus
		ClossPopups()
	End Sub

	Private Sub TxtFontSize_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles TxtFontSize.GotFocus
		ClossPopups()
	End Sub

	Private Sub ChkVisibleDate_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles ChkVisibleDate.GotFocus
		ClossPopups()
	End Sub

	Private Sub ChkVisibleAuthor_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles ChkVisibleAuthor.GotFocus
		ClossPopups()
	End Sub

	Private Sub TxtTargetLink_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles TxtTargetLink.GotFocus
		ClossPopups()
	End Sub

	Private Sub ChkSearchFeed_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles ChkSearchFeed.GotFocus
		ClossPopups()
	End Sub

	Private Sub CmbSearchFeedID_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles CmbSearchFeedID.GotFocus
		ClossPopups()
	End Sub


	''' <summary>
	''' Called from the GotFocus handler of each input control; the empty Catch ignores any
	''' exception raised while closing PopUrl or PopWebsite.
	''' </summary>
	Public Sub ClossPopups()
		Try
			PopUrl.IsOpen = False
			PopWebsite.IsOpen = False
		Catch
		End Try
	End Sub

	''' <summary>
	''' Only administrators get the groups dialog, and other users get a message instead. The
	''' GroupID to restore comes from the combo when it has a value, otherwise from RssFeed.GroupID.
	''' </summary>
	Public Sub CmbGroupIDButtonClick() Handles CmbGroupID.ButtonClicked
		If user.Administrator Then						'you need administrator rights
			Dim Dialog As New ScrGroupsGrid2
			Dim clsGroups As ClsGroups
			Dim GroupID As Guid = RssFeed.GroupID
			If CmbGroupID.SelectedValue <> "" Then GroupID = New Guid(CmbGroupID.SelectedValue)
			Dialog.Owner = Window.GetWindow(Me)
			Dialog.ShowDialog()
			' The groups are loaded again so categories added or changed in the dialog appear;
			' the selection made before the dialog opened is kept.
			clsGroups = New ClsGroups
			CmbGroupID.Init(clsGroups.DvwGroups, "GroupName", "GroupID", GroupID)
		Else
			NorviTia.clsMessageBox.MessageBoxOK("You don't have the user rights to add new categories", "No User Rights", Window.GetWindow(Me))
		End If
	End Sub

	''' <summary>
	''' Handles TxtChannel.Click, so clicking the channel field opens a group picker with grid
	''' editing hidden. The chosen group's GroupName, not its ID, goes into TxtChannel, and only
	''' when the dialog returned OK and the group could be fetched.
	''' </summary>
	Private Sub btnChannel_Click() Handles TxtChannel.Click
		Dim Dialog As New ScrGroupsSelection
		Dim clsGroups As New ClsGroups

		Dialog.Groups.GridEditInvisible()
		Dialog.Owner = Window.GetWindow(Me)
		Dialog.ShowDialog()
		If Dialog.ReturnOk AndAlso clsGroups.Fetch(Dialog.GroupID) Then
			TxtChannel.Text = clsGroups.GroupName
		End If
	End Sub

	'Search storage object
	Private _connectionstring As String
	''' <summary>
	''' The setter writes to RssFeed first, so RssFeed must be assigned before ConnectionString.
	''' </summary>
	Public Property ConnectionString() As String
		Get
			Return _connectionstring
		End Get
		Set(ByVal value As String)
			Me.RssFeed.ConnectionStringDatabase = value
			Me._connectionstring = value
		End Set
	End Property


	''' <summary>
	''' Value must be Guid text, because New Guid throws on anything else, including an empty
	''' string. When the fetch succeeds, SearchFeed and KeepItem are checked and Website is
	''' overwritten, while Url is filled only if it is still empty.
	''' </summary>
	Private Sub CmbSearchFeedID_InputChanged(ByVal Value As String) Handles CmbSearchFeedID.InputChanged
		Dim clsSearchFeed As New ClsSearchFeed
		If clsSearchFeed.Fetch(New Guid(Value)) Then
			If ChkSearchFeed.IsChecked = False Then ChkSearchFeed.IsChecked = True
			TxtWebsite.Text = clsSearchFeed.Website
			ChkKeepItem.IsChecked = True
			' InStr returns the 1-based position of "$SITE$", or 0 when UrlSearch lacks it. With
			' the marker present, an empty Url gets a fixed site name; without it, an empty Url
			' gets the search's NameSearch.
			If InStr(1, clsSearchFeed.UrlSearch, "$SITE$") <> 0 Then
				If TxtUrl.Text = "" Then TxtUrl.Text = "wikipedia.com"
			Else
				If TxtUrl.Text = "" Then TxtUrl.Text = clsSearchFeed.NameSearch
			End If
		End If
	End Sub

End Class
